Namespace Global.GaldaVan
Public Class AttributeUtils
    ''' <summary>
    ''' How a purlin profile is aligned across the slope. The hole table's ShapeAlignment column
    ''' holds these values.
    ''' </summary>
    Public Enum enumPurlinAlignment
        eBeamNotAligned = 0
        eUBeamUp = 1
        eUBeamDown = 2
    End Enum
End Class
End Namespace
