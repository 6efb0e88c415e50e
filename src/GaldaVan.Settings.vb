' Write-only setters that store a value and then rebuild or adjust m_dsBridgeName, so the order in
' which vendor, depth type and girt foot flag are assigned changes the result.
Imports ASBaseLibrary
Partial Public Class GaldaVan
    Public WriteOnly Property IVendor As Integer
        Set(value As Integer)
            m_iVendor = value
            m_dsBridgeName = modCommon.GetBridgname_DS(m_Joint, m_iVendor, m_iPurlinDepthType, m_bIncGirtFoot, m_dsBridgeName)
        End Set
    End Property
    Public WriteOnly Property IPurlinDepthType As Integer
        Set(value As Integer)
            m_iPurlinDepthType = value
            m_dsBridgeName = modExtensions.AdjustNames(m_dsBridgeName, m_Joint, m_iPurlinDepthType)
        End Set
    End Property
End Class
