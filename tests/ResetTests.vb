''' <summary>
''' シートのリセット through the ribbon: the sheet as before a calculation, the input kept.
''' </summary>
Public Class ResetTests

    <Fact>
    Public Sub ResetAfterCalculationLeavesNoShapeOrResult()
        Dim book As New Workbook()
        ' These are captured before calculating, to show that neither 計算開始 nor the reset changes
        ' rows 1–58, columns A–I.
        Dim inputs As String() = book.Inputs()
        book.Click("計算開始")
        Assert.True(book.HasResults())
        Assert.True(book.Sheet.Shapes.Count > 0)

        book.Click("シートのリセット")

        Assert.False(book.HasResults())
        Assert.Equal(0, book.Sheet.Shapes.Count)
        Assert.Equal(inputs, book.Inputs())
    End Sub

    <Fact>
    Public Sub ResetAfterBadInputClearsTheMarks()
        Dim book As New Workbook((11, 4, "abc"))
        Dim inputs As String() = book.Inputs()
        book.Click("計算開始")
        Assert.Equal("NG ", book.Text(11, 10))

        book.Click("シートのリセット")

        Assert.Equal("", book.Text(11, 10))
        Assert.Equal("", book.Text(11, 11))
        ' The reset restores black on every column D–K of the marked row, not only on the bad
        ' cell.
        For column As Integer = 4 To 11
            Assert.Equal(RGB(0, 0, 0), book.Sheet.Cells(11, column).Font.Color)
        Next column
        Assert.Equal(inputs, book.Inputs())
    End Sub

    <Fact>
    Public Sub SecondCalculationReplacesTheFirst()
        Dim book As New Workbook()
        book.Click("計算開始")
        Dim shapes As Integer = book.Sheet.Shapes.Count
        Dim shear As Double = book.Number(81, 10)

        ' Running again on the same workbook must replace the first run's shapes and results, not
        ' add to them.
        book.Click("計算開始")

        Assert.Equal(shapes, book.Sheet.Shapes.Count)
        Assert.Equal(shear, book.Number(81, 10))
    End Sub
End Class
