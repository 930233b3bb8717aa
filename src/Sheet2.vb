''' <summary>
''' Host item of the workbook's second worksheet, where the debug dumps go.
''' </summary>
Public Class Sheet2
    Inherits Microsoft.Office.Tools.Excel.WorksheetBase

    Friend Sub New(ByVal application As Microsoft.Office.Interop.Excel.Application)
        MyBase.New(application, application.Worksheets(2))
    End Sub
End Class
