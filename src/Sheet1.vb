''' <summary>
''' Host item of the workbook's first worksheet: the beam's input and the results.
''' </summary>
Public Class Sheet1
    Inherits Microsoft.Office.Tools.Excel.WorksheetBase

    Friend Sub New(ByVal application As Microsoft.Office.Interop.Excel.Application)
        MyBase.New(application, application.Worksheets(1))
    End Sub
End Class
