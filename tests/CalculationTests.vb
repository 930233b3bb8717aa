''' <summary>
''' 計算開始 through the ribbon, on the template with a few cells changed. Units on the sheet: mm,
''' kN, kN.m, kN/m (= N/mm), N/mm²; the template's span is 3000 + 3000 = 6000 and E = 205000.
''' </summary>
Public Class CalculationTests
    Const L As Double = 6000
    Const E As Double = 205000
    ''' <summary>
    ''' Iz matches the 100000000 that NoLoads writes into both sections in D18 and E18, so the
    ''' formulas below treat the member as uniform.
    ''' </summary>
    Const Iz As Double = 100000000.0

    ' The template's point load, moment and distributed load cleared, both sections Iz.
    Private Shared ReadOnly NoLoads As (Integer, Integer, String)() = {
        (18, 4, "100000000"), (18, 5, "100000000"), (34, 4, ""), (35, 4, ""), (34, 6, ""), (35, 6, ""),
        (34, 8, ""), (35, 8, ""), (36, 8, ""), (37, 8, "")}

    <Fact>
    Public Sub SimpleBeamPointLoadAtMidSpan()
        ' P = 10 kN at 3000 on the 6000 span gives reactions of ±5 kN and a peak moment of 10 × 6
        ' / 4 = 15 kN.m at mid-span. The deflection there is 10000 N × 6000³ / (48 × 205000 × 1e8)
        ' ≈ 2.195 mm, with the load taken in N to match N/mm².
        Dim book As New Workbook(NoLoads.Concat({(34, 4, "3000"), (35, 4, "10")}).ToArray())
        book.Click("計算開始")

        Assert.Equal(5, book.Number(81, 10), 9)
        Assert.Equal(-5, book.Number(82, 10), 9)
        Assert.Equal(L / 2, book.Number(96, 9), 6)
        Assert.Equal(10 * L / 1000 / 4, book.Number(96, 10), 9)
        Assert.Equal(L / 2, book.Number(111, 9), 6)
        Assert.Equal(10000 * L ^ 3 / (48 * E * Iz), book.Number(111, 10), 9)
        Assert.True(book.Sheet.Shapes.Count > 0)
    End Sub

    <Fact>
    Public Sub CantileverPointLoadAtFreeEnd()
        ' 片持 in D6 makes the beam a cantilever. The 10 kN load at 0 gives a moment of -10 × 6 =
        ' -60 kN.m at 6000 and a deflection of 10000 × 6000³ / (3 × 205000 × 1e8) ≈ 35.12 mm at 0.
        Dim book As New Workbook(NoLoads.Concat({(6, 4, "片持"), (34, 4, "0"), (35, 4, "10")}).ToArray())
        book.Click("計算開始")

        Assert.Equal(-10, book.Number(81, 10), 9)
        Assert.Equal(L, book.Number(97, 9), 6)
        Assert.Equal(-10 * L / 1000, book.Number(97, 10), 9)
        Assert.Equal(0, book.Number(111, 9), 6)
        Assert.Equal(10000 * L ^ 3 / (3 * E * Iz), book.Number(111, 10), 9)
    End Sub

    <Fact>
    Public Sub SimpleBeamUniformLoad()
        ' w = 2 kN/m from 0 to 6000 gives a peak moment of 2 × 6² / 8 = 9 kN.m at mid-span, and
        ' rows 71 and 72 both come to 2 × 6 = 12.
        Dim book As New Workbook(NoLoads.Concat({(34, 8, "0"), (35, 8, "2"), (36, 8, "6000"), (37, 8, "2")}).ToArray())
        book.Click("計算開始")

        Assert.Equal(L / 2, book.Number(96, 9), 6)
        Assert.Equal(2 * (L / 1000) ^ 2 / 8, book.Number(96, 10), 9)
        Assert.Equal(2 * L / 1000, book.Number(71, 10), 9)
        Assert.Equal(2 * L / 1000, book.Number(72, 10), 9)
    End Sub

    <Fact>
    Public Sub MomentPlacedByRatio()
        ' 比率 in D22 reads F34 as a fraction of the span, so 0.5 puts the moment at 3000.
        Dim book As New Workbook(NoLoads.Concat({(22, 4, "比率"), (34, 6, "0.5"), (35, 6, "6")}).ToArray())
        book.Click("計算開始")

        ' M = 6 kN.m at mid-span: reactions M / L, the moment jumps from -M/2 to +M/2 there.
        Assert.Equal(-6000 / L, book.Number(81, 10), 9)
        Assert.Equal(L / 2, book.Number(96, 9), 6)
        Assert.Equal(3, book.Number(96, 10), 6)
        Assert.Equal(L / 2, book.Number(97, 9), 6)
        Assert.Equal(-3, book.Number(97, 10), 6)
    End Sub

    <Fact>
    Public Sub BadInputIsMarkedAndNothingIsWritten()
        ' Only D11 is emptied, and the check must stop the run before anything is written to rows
        ' 60–119 or drawn.
        Dim book As New Workbook((11, 4, ""))
        book.Click("計算開始")

        Assert.Equal("NG ", book.Text(11, 10))
        Assert.NotEqual("", book.Text(11, 11))
        Assert.Equal(RGB(192, 0, 0), book.Sheet.Cells(11, 4).Font.Color)
        Assert.False(book.HasResults())
        Assert.Equal(0, book.Sheet.Shapes.Count)
    End Sub

    <Theory>
    <InlineData(6, "固定")>
    <InlineData(7, "5")>
    <InlineData(8, "2")>
    Public Sub BadControlInputIsMarked(ByVal row As Integer, ByVal value As String)
        ' Each case puts one rejected value into D6, D7 or D8 of the template.
        Dim book As New Workbook((row, 4, value))
        book.Click("計算開始")

        Assert.Equal("NG ", book.Text(row, 10))
        Assert.False(book.HasResults())
        Assert.Equal(0, book.Sheet.Shapes.Count)
    End Sub

    <Fact>
    Public Sub LoadOutsideTheMemberShowsAMessage()
        Dim book As New Workbook((34, 4, "7000"))

        ' The load at 7000 lies past the 6000 span. Click counts the windows its timer closed, so
        ' 1 means exactly one MessageBox was shown.
        Assert.Equal(1, book.Click("計算開始"))
        Assert.False(book.HasResults())
        Assert.Equal(0, book.Sheet.Shapes.Count)
    End Sub
End Class
