Partial Class Page1
    Inherits System.Windows.Forms.Form

    Friend WithEvents AxAstCTC_Vendor As AxASTCONTROLSLib.AxAstComboTableControl
    Friend WithEvents AxAstCTC_Layout As AxASTCONTROLSLib.AxAstComboTableControl
    Friend WithEvents AxAstC_BMP As AxASTCONTROLSLib.AxAstControls
    Friend WithEvents AxAstChkPurlinLow As AxASTCONTROLSLib.AxAstCheckBoxControl
    Friend WithEvents AxAstCTC_Spacing As AxASTCONTROLSLib.AxAstComboTableControl
    Friend WithEvents AxAstChkMirrorSpacing As AxASTCONTROLSLib.AxAstCheckBoxControl
    Friend WithEvents AxAstChkAllowAltHoles As AxASTCONTROLSLib.AxAstCheckBoxControl
    Friend WithEvents AxAstUC_LeftOffset As AxASTCONTROLSLib.AxAstUnitControl
    Friend WithEvents AxAstUC_RightOffset As AxASTCONTROLSLib.AxAstUnitControl
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Page1))
        Me.AxAstCTC_Vendor = New AxASTCONTROLSLib.AxAstComboTableControl()
        Me.AxAstCTC_Layout = New AxASTCONTROLSLib.AxAstComboTableControl()
        Me.AxAstC_BMP = New AxASTCONTROLSLib.AxAstControls()
        Me.AxAstChkPurlinLow = New AxASTCONTROLSLib.AxAstCheckBoxControl()
        Me.AxAstCTC_Spacing = New AxASTCONTROLSLib.AxAstComboTableControl()
        Me.AxAstChkMirrorSpacing = New AxASTCONTROLSLib.AxAstCheckBoxControl()
        Me.AxAstChkAllowAltHoles = New AxASTCONTROLSLib.AxAstCheckBoxControl()
        Me.AxAstUC_LeftOffset = New AxASTCONTROLSLib.AxAstUnitControl()
        Me.AxAstUC_RightOffset = New AxASTCONTROLSLib.AxAstUnitControl()
        CType(Me.AxAstCTC_Vendor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxAstCTC_Layout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxAstC_BMP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxAstChkPurlinLow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxAstCTC_Spacing, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxAstChkMirrorSpacing, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxAstChkAllowAltHoles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxAstUC_LeftOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AxAstUC_RightOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AxAstCTC_Vendor
        '
        Me.AxAstCTC_Vendor.Location = New System.Drawing.Point(12, 12)
        Me.AxAstCTC_Vendor.Name = "AxAstCTC_Vendor"
        Me.AxAstCTC_Vendor.OcxState = CType(resources.GetObject("AxAstCTC_Vendor.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxAstCTC_Vendor.tableName = "AstorRules.RULE_GaldaVan_Vendors"
        Me.AxAstCTC_Vendor.Size = New System.Drawing.Size(346, 35)
        Me.AxAstCTC_Vendor.TabIndex = 0
        '
        'AxAstCTC_Layout
        '
        Me.AxAstCTC_Layout.Location = New System.Drawing.Point(12, 90)
        Me.AxAstCTC_Layout.Name = "AxAstCTC_Layout"
        Me.AxAstCTC_Layout.OcxState = CType(resources.GetObject("AxAstCTC_Layout.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxAstCTC_Layout.tableName = "AstorRules.RULE_GaldaVan_Layout"
        Me.AxAstCTC_Layout.Size = New System.Drawing.Size(346, 31)
        Me.AxAstCTC_Layout.TabIndex = 2
        '
        'AxAstC_BMP
        '
        Me.AxAstC_BMP.Location = New System.Drawing.Point(370, 12)
        Me.AxAstC_BMP.Name = "AxAstC_BMP"
        Me.AxAstC_BMP.OcxState = CType(resources.GetObject("AxAstC_BMP.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxAstC_BMP.Size = New System.Drawing.Size(310, 267)
        Me.AxAstC_BMP.TabIndex = 2
        '
        'AxAstChkPurlinLow
        '
        Me.AxAstChkPurlinLow.Location = New System.Drawing.Point(12, 127)
        Me.AxAstChkPurlinLow.Name = "AxAstChkPurlinLow"
        Me.AxAstChkPurlinLow.OcxState = CType(resources.GetObject("AxAstChkPurlinLow.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxAstChkPurlinLow.Caption = "Spacing from the low purlin"
        Me.AxAstChkPurlinLow.Size = New System.Drawing.Size(346, 28)
        Me.AxAstChkPurlinLow.TabIndex = 3
        '
        'AxAstCTC_Spacing
        '
        Me.AxAstCTC_Spacing.Location = New System.Drawing.Point(12, 53)
        Me.AxAstCTC_Spacing.Name = "AxAstCTC_Spacing"
        Me.AxAstCTC_Spacing.OcxState = CType(resources.GetObject("AxAstCTC_Spacing.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxAstCTC_Spacing.Size = New System.Drawing.Size(346, 31)
        Me.AxAstCTC_Spacing.TabIndex = 1
        '
        'AxAstChkMirrorSpacing
        '
        Me.AxAstChkMirrorSpacing.Location = New System.Drawing.Point(12, 161)
        Me.AxAstChkMirrorSpacing.Name = "AxAstChkMirrorSpacing"
        Me.AxAstChkMirrorSpacing.OcxState = CType(resources.GetObject("AxAstChkMirrorSpacing.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxAstChkMirrorSpacing.Caption = "Mirror spacing"
        Me.AxAstChkMirrorSpacing.Size = New System.Drawing.Size(346, 30)
        Me.AxAstChkMirrorSpacing.TabIndex = 4
        '
        'AxAstChkAllowAltHoles
        '
        Me.AxAstChkAllowAltHoles.Location = New System.Drawing.Point(12, 197)
        Me.AxAstChkAllowAltHoles.Name = "AxAstChkAllowAltHoles"
        Me.AxAstChkAllowAltHoles.OcxState = CType(resources.GetObject("AxAstChkAllowAltHoles.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxAstChkAllowAltHoles.Caption = "Alternative hole spacing"
        Me.AxAstChkAllowAltHoles.Size = New System.Drawing.Size(346, 25)
        Me.AxAstChkAllowAltHoles.TabIndex = 5
        '
        'AxAstUC_LeftOffset
        '
        Me.AxAstUC_LeftOffset.Location = New System.Drawing.Point(112, 225)
        Me.AxAstUC_LeftOffset.Name = "AxAstUC_LeftOffset"
        Me.AxAstUC_LeftOffset.OcxState = CType(resources.GetObject("AxAstUC_LeftOffset.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxAstUC_LeftOffset.Size = New System.Drawing.Size(246, 22)
        Me.AxAstUC_LeftOffset.TabIndex = 6
        '
        'AxAstUC_RightOffset
        '
        Me.AxAstUC_RightOffset.Location = New System.Drawing.Point(112, 260)
        Me.AxAstUC_RightOffset.Name = "AxAstUC_RightOffset"
        Me.AxAstUC_RightOffset.OcxState = CType(resources.GetObject("AxAstUC_RightOffset.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxAstUC_RightOffset.Size = New System.Drawing.Size(246, 22)
        Me.AxAstUC_RightOffset.TabIndex = 7
        '
        'Page1
        '
        Me.ClientSize = New System.Drawing.Size(759, 291)
        Me.Controls.Add(Me.AxAstUC_RightOffset)
        Me.Controls.Add(Me.AxAstUC_LeftOffset)
        Me.Controls.Add(Me.AxAstChkAllowAltHoles)
        Me.Controls.Add(Me.AxAstChkMirrorSpacing)
        Me.Controls.Add(Me.AxAstCTC_Vendor)
        Me.Controls.Add(Me.AxAstCTC_Spacing)
        Me.Controls.Add(Me.AxAstCTC_Layout)
        Me.Controls.Add(Me.AxAstChkPurlinLow)
        Me.Controls.Add(Me.AxAstC_BMP)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Page1"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        CType(Me.AxAstCTC_Vendor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxAstCTC_Layout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxAstC_BMP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxAstChkPurlinLow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxAstCTC_Spacing, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxAstChkMirrorSpacing, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxAstChkAllowAltHoles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxAstUC_LeftOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AxAstUC_RightOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
