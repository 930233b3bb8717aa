''' <summary>
''' The workbook's host items and the factory, set up when ThisWorkbook is created.
''' </summary>
Friend NotInheritable Class Globals
    Friend Shared Property ThisWorkbook As ThisWorkbook
    Friend Shared Property Sheet1 As Sheet1
    Friend Shared Property Sheet2 As Sheet2
    Friend Shared Property Factory As Microsoft.Office.Tools.Excel.ApplicationFactory
End Class

Partial Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
