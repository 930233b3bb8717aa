' Stand-in for the VSTO runtime's Microsoft.Office.Tools.Excel, which no registry serves here:
' the host items' base classes and the factory that hands out the ribbon factory.
Imports Microsoft.Office.Tools.Ribbon

Namespace Microsoft.Office.Tools.Excel

    Public Class ApplicationFactory
        Private ReadOnly RibbonFactory As New RibbonFactory()

        Public Function GetRibbonFactory() As RibbonFactory
            Return RibbonFactory
        End Function
    End Class

    Public Class WorkbookBase
        Protected Sub New(ByVal application As Interop.Excel.Application)
            Me.Application = application
        End Sub

        Public ReadOnly Property Application As Interop.Excel.Application
    End Class

    Public Class WorksheetBase
        Private ReadOnly Application As Interop.Excel.Application
        Private ReadOnly Worksheet As Interop.Excel.Worksheet

        Protected Sub New(ByVal application As Interop.Excel.Application, ByVal worksheet As Interop.Excel.Worksheet)
            Me.Application = application
            Me.Worksheet = worksheet
        End Sub

        ''' <summary>Makes this worksheet the Application's ActiveSheet.</summary>
        Public Sub [Select]()
            Application.ActiveSheet = Worksheet
        End Sub
    End Class

End Namespace
