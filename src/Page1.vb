' Binds a page of vendor, layout, spacing, offset and checkbox controls to a GaldaVan rule held in
' m_CurRule. The constructor scales control positions for DPI, copies the rule's fields into the
' controls and resolves the vendor's spacing table. Each change handler compares a control with
' its matching rule field. Only when they differ does it write the field, call SaveData on the
' rule's joint and then call UpdateDrivenConstruction. A vendor change also reads several columns
' of the vendor's database row, so the spacing control and some rule fields follow the chosen
' vendor.
Imports Autodesk.AdvanceSteel.DotNetRoots

Public Class Page1

#Region "Members"
    ''' <summary>
    ''' Set once in the constructor. Every handler exits early while it is Nothing.
    ''' </summary>
    Private m_CurRule As GaldaVan = Nothing
    ''' <summary>
    ''' The Win32 WS_CHILD window style bit, added in CreateParams so the page is created as a child
    ''' window.
    ''' </summary>
    Private Const WS_CHILD As Integer = &H40000000
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Scales the designer positions by AstDpi before any value is loaded, then fills the controls
    ''' from the rule. If assigning these values raises change events, the handlers find them equal
    ''' to the rule's fields and skip saving.
    ''' </summary>
    Public Sub New(rule As GaldaVan)
        InitializeComponent()
        'Location Part
        AxAstCTC_Vendor.Location = AstDpi.Scale(AxAstCTC_Vendor.Location)
        AxAstCTC_Layout.Location = AstDpi.Scale(AxAstCTC_Layout.Location)
        AxAstC_BMP.Location = AstDpi.Scale(AxAstC_BMP.Location)
        AxAstChkPurlinLow.Location = AstDpi.Scale(AxAstChkPurlinLow.Location)
        AxAstCTC_Spacing.Location = AstDpi.Scale(AxAstCTC_Spacing.Location)
        AxAstChkMirrorSpacing.Location = AstDpi.Scale(AxAstChkMirrorSpacing.Location)
        AxAstChkAllowAltHoles.Location = AstDpi.Scale(AxAstChkAllowAltHoles.Location)
        AxAstUC_LeftOffset.Location = AstDpi.Scale(AxAstUC_LeftOffset.Location)
        AxAstUC_RightOffset.Location = AstDpi.Scale(AxAstUC_RightOffset.Location)

        Me.m_CurRule = rule

        AxAstCTC_Vendor.longKey = m_CurRule.m_iVendor
        AxAstCTC_Layout.longKey = m_CurRule.m_iLayout

        AxAstChkPurlinLow.Value = m_CurRule.m_bFromLowPurlin
        AxAstChkMirrorSpacing.Value = m_CurRule.m_bMirrorSpacing
        AxAstUC_LeftOffset.DoubleValue = m_CurRule.m_dLeftOffset
        AxAstUC_RightOffset.DoubleValue = m_CurRule.m_dRightOffset
        AxAstChkAllowAltHoles.Value = m_CurRule.m_bUseAlternativeSpacing

        ' Column 2 of the vendor row, found by the vendor's longKey, names that vendor's spacing
        ' table.
        Dim vSpacingTable As Object = GetDatabaseTableValue(AxAstCTC_Vendor.tableName,
                                                            0, AxAstCTC_Vendor.longKey, 2)
        If vSpacingTable <> Nothing Then
            Dim sTable As String = CType(vSpacingTable, String)

            ' The spacing control gets the DSN-qualified name while the rule keeps the bare one.
            ' Unlike a vendor change, this keeps the rule's saved spacing index.
            AxAstCTC_Spacing.tableName = ASBaseLibrary.GeneralHelpers.AddAstorRulesDSNToTableName(sTable)
            m_CurRule.m_sSpacingTableName = sTable
            AxAstCTC_Spacing.longKey = m_CurRule.m_iSpacingIndex
        End If
    End Sub

#End Region

    Protected Overrides ReadOnly Property CreateParams As System.Windows.Forms.CreateParams
        Get
            Dim cp As System.Windows.Forms.CreateParams
            cp = MyBase.CreateParams
            ' Keeps every style from the base class and only adds the child bit.
            cp.Style = cp.Style Or WS_CHILD
            Return cp
        End Get
    End Property


    Private Sub AxAstCTC_Vendor_SelChange(sender As Object, e As EventArgs) Handles AxAstCTC_Vendor.SelChange
        If m_CurRule Is Nothing Then Exit Sub
        Dim curJoint As AstSTEELAUTOMATIONLib.IJoint = m_CurRule.Joint

        ' Selecting the already stored vendor does nothing.
        If AxAstCTC_Vendor.longKey <> m_CurRule.m_iVendor Then
            ' The grid stays suspended while the depth type, vendor, spacing table and display
            ' name change. It is resumed only before saving.
            m_CurRule.SuspendDataGridView()

            ' Column 4 holds the purlin depth type. If the lookup gives nothing, the previous
            ' depth type stays.
            Dim vDepth As Object = GetDatabaseTableValue(AxAstCTC_Vendor.tableName,
                                                         0, AxAstCTC_Vendor.longKey, 4)
            If vDepth <> Nothing Then
                m_CurRule.m_iPurlinDepthType = CInt(vDepth)
            End If
            vDepth = Nothing
            ' The vendor setter rebuilds the bridge names with the depth type, so it comes after it.
            m_CurRule.IVendor = AxAstCTC_Vendor.longKey
            Dim vSpacingTable As Object = GetDatabaseTableValue(AxAstCTC_Vendor.tableName,
                                                         0, AxAstCTC_Vendor.longKey, 2)
            If vSpacingTable <> Nothing Then
                Dim sTable As String = CType(vSpacingTable, String)

                AxAstCTC_Spacing.tableName = ASBaseLibrary.GeneralHelpers.AddAstorRulesDSNToTableName(sTable)
                m_CurRule.m_sSpacingTableName = sTable
                ' The old index pointed at rows of the previous vendor's table, so the control and
                ' the rule both restart at 0. If the new vendor gives no table name, both keep the
                ' old table and index.
                AxAstCTC_Spacing.longKey = 0
                m_CurRule.m_iSpacingIndex = 0
            End If
            vSpacingTable = Nothing

            ' Column 3 gives the display name stored on the rule.
            Dim vNameDisplay As Object = GetDatabaseTableValue(AxAstCTC_Vendor.tableName,
                                                         0, AxAstCTC_Vendor.longKey, 3)
            If vNameDisplay <> Nothing Then
                m_CurRule.m_sNameDisplay = CType(vNameDisplay, String)
            End If
            m_CurRule.ResumeDataGridView()
            ' Each handler uses the same order: save the rule on the joint first, then update the
            ' driven construction.
            curJoint.SaveData(m_CurRule)
            curJoint.UpdateDrivenConstruction()
        End If


    End Sub

    Private Sub AxAstCTC_Layout_SelChange(sender As Object, e As EventArgs) Handles AxAstCTC_Layout.SelChange
        If m_CurRule Is Nothing Then Exit Sub
        Dim curJoint As AstSTEELAUTOMATIONLib.IJoint = m_CurRule.Joint

        ' Only a different layout key is written and saved.
        If AxAstCTC_Layout.longKey <> m_CurRule.m_iLayout Then
            m_CurRule.m_iLayout = AxAstCTC_Layout.longKey
            curJoint.SaveData(m_CurRule)
            curJoint.UpdateDrivenConstruction()
        End If
    End Sub

    Private Sub AxAstCTC_Spacing_SelChange(sender As Object, e As EventArgs) Handles AxAstCTC_Spacing.SelChange
        If m_CurRule Is Nothing Then Exit Sub
        Dim curJoint As AstSTEELAUTOMATIONLib.IJoint = m_CurRule.Joint

        ' Only a different row of the current spacing table causes a save.
        If AxAstCTC_Spacing.longKey <> m_CurRule.m_iSpacingIndex Then
            m_CurRule.m_iSpacingIndex = AxAstCTC_Spacing.longKey
            ' The control holds the DSN-qualified name; the rule stores the bare name.
            m_CurRule.m_sSpacingTableName = AxAstCTC_Spacing.tableName.Substring(AxAstCTC_Spacing.tableName.IndexOf("."c) + 1)
            curJoint.SaveData(m_CurRule)
            curJoint.UpdateDrivenConstruction()
        End If
    End Sub
    Private Sub AxAstChkAllowAltHoles_ClickEvent(sender As Object, e As EventArgs) Handles AxAstChkAllowAltHoles.ClickEvent
        If m_CurRule Is Nothing Then Exit Sub
        Dim curJoint As AstSTEELAUTOMATIONLib.IJoint = m_CurRule.Joint

        ' Each checkbox handler copies its Value into its own rule flag and saves only when the
        ' two differ.
        If AxAstChkAllowAltHoles.Value <> m_CurRule.m_bUseAlternativeSpacing Then
            m_CurRule.m_bUseAlternativeSpacing = AxAstChkAllowAltHoles.Value
            curJoint.SaveData(m_CurRule)
            curJoint.UpdateDrivenConstruction()
        End If
    End Sub

    Private Sub AxAstChkPurlinLow_ClickEvent(sender As Object, e As EventArgs) Handles AxAstChkPurlinLow.ClickEvent
        If m_CurRule Is Nothing Then Exit Sub
        Dim curJoint As AstSTEELAUTOMATIONLib.IJoint = m_CurRule.Joint

        If AxAstChkPurlinLow.Value <> m_CurRule.m_bFromLowPurlin Then
            m_CurRule.m_bFromLowPurlin = AxAstChkPurlinLow.Value
            curJoint.SaveData(m_CurRule)
            curJoint.UpdateDrivenConstruction()
        End If

    End Sub

    Private Sub AxAstChkMirrorSpacing_ClickEvent(sender As Object, e As EventArgs) Handles AxAstChkMirrorSpacing.ClickEvent
        If m_CurRule Is Nothing Then Exit Sub
        Dim curJoint As AstSTEELAUTOMATIONLib.IJoint = m_CurRule.Joint

        If AxAstChkMirrorSpacing.Value <> m_CurRule.m_bMirrorSpacing Then
            m_CurRule.m_bMirrorSpacing = AxAstChkMirrorSpacing.Value
            curJoint.SaveData(m_CurRule)
            curJoint.UpdateDrivenConstruction()
        End If
    End Sub

    Private Sub AxAstCTC_Vendor_Enter(sender As Object, e As EventArgs) Handles AxAstCTC_Vendor.Enter

    End Sub

    Private Sub AxAstUC_LeftOffset_ValueChanged(sender As Object, e As EventArgs) Handles AxAstUC_LeftOffset.ValueChanged
        If m_CurRule Is Nothing Then Exit Sub
        Dim curJoint As AstSTEELAUTOMATIONLib.IJoint = m_CurRule.Joint
        ' This is an exact Double comparison, so any difference, however small, saves and
        ' rebuilds.
        If AxAstUC_LeftOffset.DoubleValue <> m_CurRule.m_dLeftOffset Then
            m_CurRule.m_dLeftOffset = AxAstUC_LeftOffset.DoubleValue
            curJoint.SaveData(m_CurRule)
            curJoint.UpdateDrivenConstruction()
        End If
    End Sub

    Private Sub AxAstUC_RightOffset_ValueChanged(sender As Object, e As EventArgs) Handles AxAstUC_RightOffset.ValueChanged
        If m_CurRule Is Nothing Then Exit Sub
        Dim curJoint As AstSTEELAUTOMATIONLib.IJoint = m_CurRule.Joint
        ' Works like the left-offset handler, but on the right-offset field.
        If AxAstUC_RightOffset.DoubleValue <> m_CurRule.m_dRightOffset Then
            m_CurRule.m_dRightOffset = AxAstUC_RightOffset.DoubleValue
            curJoint.SaveData(m_CurRule)
            curJoint.UpdateDrivenConstruction()
        End If
    End Sub

    Private Sub AxAstCTC_Layout_Enter(sender As Object, e As EventArgs) Handles AxAstCTC_Layout.Enter

    End Sub
End Class
