' Builds the rule's two property pages and hands each page window's handle to the host as a
' RulePage.
Imports AstSTEELAUTOMATIONLib
Imports DSCODBCCOMLib
Partial Public Class GaldaVan

    Public Sub GetUserPages(pagesRet As AstSTEELAUTOMATIONLib.RulePageArray, pPropSheetData As AstSTEELAUTOMATIONLib.PropertySheetData) Implements IRulePages.GetUserPages
        pPropSheetData.SheetPrompt = 190020
        pPropSheetData.FirstPageBitmapIndex = 68345
        pPropSheetData.ResizeOption = eGUIDimension.eNone

        Dim Page1Holder As RulePage = m_Joint.CreateRulePage
        Page1Holder.title = 190002
        ' The pages are kept in fields so that FreeUserPages can later close and dispose them.
        m_Page1 = New Page1(Me)
        Page1Holder.hWnd = m_Page1.Handle.ToInt64
        pagesRet.Add(Page1Holder)

        Dim Page2Holder As RulePage = m_Joint.CreateRulePage
        Page2Holder.title = 190003
        m_Page2 = New Page2(Me)
        ' Page2 works on the same data set that CreateObjects later passes on.
        m_Page2.BridgeNameDataSet(m_dsBridgeName)
        Page2Holder.hWnd = m_Page2.Handle.ToInt64
        pagesRet.Add(Page2Holder)

    End Sub
End Class
