Imports GaldaVan.GaldaVan
Namespace Global.GaldaVan
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Page1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        SuspendLayout()
        ' 
        ' Page1
        ' 
        AutoScaleDimensions = New SizeF(8F, 16F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(816, 426)
        FormBorderStyle = FormBorderStyle.None
        Name = "Page1"
        Text = "Page1"
        ResumeLayout(False)
    End Sub
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Page2
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(Page2))
        AxAstOCXGrid1 = New AxASTCONTROLSLib.AxAstOCXGrid()
        CType(AxAstOCXGrid1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' AxAstOCXGrid1
        ' 
        AxAstOCXGrid1.Enabled = True
        AxAstOCXGrid1.Location = New Point(16, 60)
        AxAstOCXGrid1.Name = "AxAstOCXGrid1"
        AxAstOCXGrid1.OcxState = CType(resources.GetObject("AxAstOCXGrid1.OcxState"), AxHost.State)
        AxAstOCXGrid1.Size = New Size(206, 142)
        AxAstOCXGrid1.TabIndex = 0
        ' 
        ' Page2
        ' 
        AutoScaleDimensions = New SizeF(8F, 16F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(488, 255)
        Controls.Add(AxAstOCXGrid1)
        FormBorderStyle = FormBorderStyle.None
        Name = "Page2"
        ShowIcon = False
        ShowInTaskbar = False
        CType(AxAstOCXGrid1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub
    Friend WithEvents AxAstOCXGrid1 As AxASTCONTROLSLib.AxAstOCXGrid

End Class

End Namespace
