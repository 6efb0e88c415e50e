' Holds the rule's shared state: the joint and pages, the settings saved by OutField and filled by
' Query, the defaults or InField, and the bridge-name data set they all work on.
Imports AstSTEELAUTOMATIONLib

Partial Public Class GaldaVan

    Private m_Joint As Joint = Nothing
    Private m_Page1 As Page1 = Nothing
    Private m_Page2 As Page2 = Nothing
    Private mOrginalColor As IAstColor = Nothing

    Public m_iVendor As Integer = 0
    Public m_sNameDisplay As String = ""
    Public m_iPurlinDepthType As Integer = 0
    Public m_iLayout As Integer = 0
    Public m_iSpacingIndex As Integer = 0
    Public m_bMirrorSpacing As Boolean = False
    Public m_bFromLowPurlin As Boolean = True
    Public m_bUseAlternativeSpacing As Boolean = False
    Public m_dLeftOffset As Double = 0
    Public m_dRightOffset As Double = 0

    Public m_bIncGirtFoot As Boolean = False
    Public m_dGirtFootZLevel As Double = 0

    Public m_iPurlinCount As Integer = 0
    Public m_sSpacingTableName As String = ""

    Public m_bColorsSet As Boolean = False

    ''' <summary>
    ''' This field has no initializer, so it stays Nothing until the IVendor setter assigns it.
    ''' </summary>
    Public m_dsBridgeName As DataSet

End Class
