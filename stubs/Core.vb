' Stand-in for Microsoft.Office.Core (office.dll), which no registry serves here: only the
' enumerations and members that bradaZo and its example use.
Namespace Microsoft.Office.Core

    Public Enum MsoAutoShapeType
        msoShapeRectangle
        msoShapeIsoscelesTriangle
        msoShapeOval
        msoShapeArc
    End Enum

    Public Enum MsoTriState
        msoFalse = 0
        msoTrue = -1
    End Enum

    Public Enum MsoTextOrientation
        msoTextOrientationHorizontal
        msoTextOrientationUpward
    End Enum

    Public Enum RibbonControlSize
        RibbonControlSizeRegular
        RibbonControlSizeLarge
    End Enum

End Namespace
