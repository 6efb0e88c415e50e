' Fills the rule's settings from the row named Default in the rule's own database table. When that
' row is missing, it uses fixed fallback values instead. In both cases it then looks up the
' spacing table name for the vendor.
Partial Public Class GaldaVan
    ''' <summary>
    ''' Query calls this last, after the girt foot answers are in, so the vendor setter below
    ''' rebuilds the bridge names with the final m_bIncGirtFoot.
    ''' </summary>
    Private Sub loadDefaultValues()
        Dim pTable As DSCODBCCOMLib.IOdbcTable = New DSCODBCCOMLib.OdbcTable

        'get the default row
        pTable.SetCurrent("AstorRules.RULE_GaldaVan")
        pTable.AddSearchCriteria(1, "Default")
        ' Search gives the matching row index, or -1 when no row is named Default.
        Dim _index As Integer = pTable.Search

        'if the row exists
        If -1 <> _index Then
            ' Depth type is assigned before IVendor because that setter rebuilds m_dsBridgeName
            ' from m_iPurlinDepthType.
            m_iPurlinDepthType = Convert.ToInt32(pTable.GetAt(6))
            m_iLayout = Convert.ToInt32(pTable.GetAt(7))
            IVendor = pTable.GetAt(4)
            m_sNameDisplay = DirectCast(pTable.GetAt(5), String)

            'get Spacing Table name based on vendor id
            Dim spacingname As Object = GetDatabaseTableValue("RULE_GaldaVan_Vendors", 0, m_iVendor, 2)
            ' When the vendor lookup returns Nothing, m_sSpacingTableName keeps its earlier value.
            If (spacingname <> Nothing) Then
                m_sSpacingTableName = DirectCast(spacingname, String)
            End If
            m_iSpacingIndex = Convert.ToInt32(pTable.GetAt(8))
            ' Flag columns hold integers: 0 gives False and any other value gives True.
            m_bFromLowPurlin = Convert.ToBoolean(Convert.ToInt32(pTable.GetAt(9)))
            m_bMirrorSpacing = Convert.ToBoolean(Convert.ToInt32(pTable.GetAt(10)))
            m_bUseAlternativeSpacing = Convert.ToBoolean(Convert.ToInt32(pTable.GetAt(11)))
            m_dLeftOffset = Convert.ToDouble(pTable.GetAt(12))
            m_dRightOffset = Convert.ToDouble(pTable.GetAt(13))
            ' The girt foot level that Query asked for stands. Neither branch changes m_bIncGirtFoot.
            If Not m_bIncGirtFoot Then m_dGirtFootZLevel = Convert.ToDouble(pTable.GetAt(14))
        Else
            m_iPurlinDepthType = 2
            m_iLayout = 0
            IVendor = 0
            m_sNameDisplay = "StartType[1]:StartSize[1]:BridgeType[1]:EndType[1]:EndSize[1]"

            'get Spacing Table name based on vendor id
            Dim spacingname As Object = GetDatabaseTableValue("RULE_GaldaVan_Vendors", 0, m_iVendor, 2)
            If (spacingname <> Nothing) Then
                m_sSpacingTableName = DirectCast(spacingname, String)

            End If
            m_iSpacingIndex = 0
            m_bFromLowPurlin = True
            m_bMirrorSpacing = False
            m_bUseAlternativeSpacing = False
            m_dLeftOffset = 0
            m_dRightOffset = 0

        End If
    End Sub

End Class
