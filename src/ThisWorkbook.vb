''' <summary>
''' The workbook's host item. Creating it sets up Globals, as the VSTO runtime does when the
''' workbook opens: Sheet1 and Sheet2 are the host items of its first two worksheets.
''' </summary>
Public Class ThisWorkbook
    Inherits Microsoft.Office.Tools.Excel.WorkbookBase

    Public Sub New(ByVal application As Microsoft.Office.Interop.Excel.Application)
        MyBase.New(application)
        Globals.Factory = New Microsoft.Office.Tools.Excel.ApplicationFactory()
        Globals.ThisWorkbook = Me
        Globals.Sheet1 = New Sheet1(application)
        Globals.Sheet2 = New Sheet2(application)
    End Sub
End Class
