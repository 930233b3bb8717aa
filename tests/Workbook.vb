Imports System.Windows.Forms
Imports Microsoft.Office.Tools.Ribbon

' The workbook is shared state (Globals), so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program as it is joined: the template read into Sheet1, ThisWorkbook and the ribbon.
''' </summary>
Friend Class Workbook
    Public ReadOnly Application As New Excel.Application()
    Public ReadOnly Sheet As Excel.Worksheet = Application.Worksheets(1)
    Private ReadOnly Ribbon As Ribbon1

    Public Sub New(ParamArray cells As (Row As Integer, Column As Integer, Value As String)())
        Sheet.ReadCsv(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bradaZo.csv"))
        For Each cell In cells
            Sheet.Cells(cell.Row, cell.Column).Value = cell.Value
        Next cell
        Dim opened As New ThisWorkbook(Application)
        Ribbon = New Ribbon1()
    End Sub

    ''' <summary>Clicks the ribbon button with this label and closes each MessageBox it opens.</summary>
    Public Function Click(ByVal label As String) As Integer
        Dim button As RibbonButton = (From tab In Ribbon.Tabs From grp In tab.Groups From item In grp.Items
                                      Where item.Label = label Select item).OfType(Of RibbonButton)().Single()
        Dim closed As Integer = 0
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each form As Form In Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                                           form.Close()
                                           closed += 1
                                       Next form
                                   End Sub
            timer.Start()
            button.PerformClick()
        End Using
        Return closed
    End Function

    Public Function Number(ByVal row As Integer, ByVal column As Integer) As Double
        Return CDbl(Sheet.Cells(row, column).Value)
    End Function

    Public Function Text(ByVal row As Integer, ByVal column As Integer) As String
        Return CStr(Sheet.Cells(row, column).Value)
    End Function

    ''' <summary>Whether any cell where OutSimpleBeam writes (rows 60–119, columns D–J) holds a value.</summary>
    Public Function HasResults() As Boolean
        Return Enumerable.Range(60, 60).Any(Function(row) Enumerable.Range(4, 7).Any(Function(column) Text(row, column) <> ""))
    End Function

    ''' <summary>The input cells, rows 1–58, columns A–I.</summary>
    Public Function Inputs() As String()
        Return (From row In Enumerable.Range(1, 58) From column In Enumerable.Range(1, 9) Select Text(row, column)).ToArray()
    End Function
End Class
