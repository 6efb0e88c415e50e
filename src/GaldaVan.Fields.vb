' Saves the rule's settings to a filer and reads them back under the same key names. Each Boolean
' is stored as an Int32 0 or 1, and the bridge-name data set is stored as an XML string. On
' reading, the stored bridge names replace whatever the vendor setter built. Each created-name row
' then gets its section class and size copied from the bridge-type row with the matching type.
Imports System.IO
Imports AstSTEELAUTOMATIONLib
Imports ASBaseLibrary
Partial Public Class GaldaVan

    Public Sub OutField(pFiler As AstSTEELAUTOMATIONLib.IFiler) Implements IRuleField.OutField
        ' Version 1 is the only layout written, and InField reads the version but does not branch
        ' on it.
        pFiler.writeVersion(1)
        pFiler.writeItem(m_iVendor, "Vendor")

        pFiler.writeItem(m_sNameDisplay, "NameDisplay")

        pFiler.writeItem(m_iPurlinDepthType, "PurlinDepthType")

        pFiler.writeItem(m_iLayout, "Layout")

        pFiler.writeItem(m_iSpacingIndex, "Spacing")

        pFiler.writeItem(Convert.ToInt32(m_bMirrorSpacing), "MirrorSpacing")

        pFiler.writeItem(Convert.ToInt32(m_bUseAlternativeSpacing), "AltSpacing")

        pFiler.writeItem(Convert.ToInt32(m_bFromLowPurlin), "FromLowPurlin")

        pFiler.writeItem(m_dLeftOffset, "LeftOffset")

        pFiler.writeItem(m_dRightOffset, "RightOffset")
        pFiler.writeItem(m_dGirtFootZLevel, "GirtFootDistance")
        pFiler.writeItem(Convert.ToInt32(m_bIncGirtFoot), "GirtFoot")


        pFiler.writeItem(m_iPurlinCount, "PurlinCount")

        pFiler.writeItem(m_sSpacingTableName, "SpacingTable")

        ' The data set goes out as XML text, which InField parses back through a StringReader.
        pFiler.writeItem(modExtensions.GetXmlWithNull(m_dsBridgeName), "BridgeNames")
    End Sub
    Public Sub InvalidFeature(reserved As Integer) Implements IRuleField.InvalidFeature

    End Sub
    Public Sub InField(pFiler As AstSTEELAUTOMATIONLib.IFiler) Implements IRuleField.InField
        pFiler.readVersion()
        ' IVendor runs its setter, which rebuilds m_dsBridgeName using the depth type and girt
        ' foot flag still in memory; those rows are then cleared a few lines below.
        IVendor = Convert.ToInt32(pFiler.readItem("Vendor"))
        m_sNameDisplay = DirectCast(pFiler.readItem("NameDisplay"), String)
        m_iPurlinDepthType = Convert.ToInt32(pFiler.readItem("PurlinDepthType"))
        m_iLayout = Convert.ToInt32(pFiler.readItem("Layout"))
        m_iSpacingIndex = Convert.ToInt32(pFiler.readItem("Spacing"))

        m_bMirrorSpacing = Convert.ToBoolean(CType(pFiler.readItem("MirrorSpacing"), Integer))

        m_bUseAlternativeSpacing = Convert.ToBoolean(CType(pFiler.readItem("AltSpacing"), Integer))

        m_bFromLowPurlin = Convert.ToBoolean(CType(pFiler.readItem("FromLowPurlin"), Integer))

        m_dLeftOffset = Convert.ToDouble(pFiler.readItem("LeftOffset"))
        m_dRightOffset = Convert.ToDouble(pFiler.readItem("RightOffset"))
        m_dGirtFootZLevel = Convert.ToDouble(pFiler.readItem("GirtFootDistance"))
        m_bIncGirtFoot = Convert.ToBoolean(CType(pFiler.readItem("GirtFoot"), Integer))

        m_iPurlinCount = Convert.ToInt32(pFiler.readItem("PurlinCount"))
        m_sSpacingTableName = DirectCast(pFiler.readItem("SpacingTable"), String)


        Dim sr1 As StringReader = New StringReader(DirectCast(pFiler.readItem("BridgeNames"), String))
        m_dsBridgeName.Clear()
        m_dsBridgeName.ReadXml(sr1)

        'go through the table to get BridgeType values and assign section class and section size based on BridgeType values
        For Each row As System.Data.DataRow In m_dsBridgeName.Tables("CreatedNames").Rows

            ' A created name whose BridgeType matches no bridge-type row gets an empty class and
            ' size, and the first match wins. For example, a row with BridgeType 3 takes
            ' PSectionClass and PSectionSize from the first BridgeType row whose PType is 3.
            Dim mySecClass As String = ""
            Dim mySecSize As String = ""
            For Each r As System.Data.DataRow In m_dsBridgeName.Tables("BridgeType").Rows

                If r("PType") = row("BridgeType") Then
                    mySecClass = r("PSectionClass")
                    mySecSize = r("PSectionSize")
                    Exit For
                End If

            Next


            row("CrSectionClass") = mySecClass
            row("CrSectionSize") = mySecSize

        Next

    End Sub

End Class
