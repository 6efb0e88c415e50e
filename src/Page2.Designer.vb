Partial Public Class Page2
    Inherits Form

    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(Page2))
        AxAstStaticDBTextControl1 = New AxASTCONTROLSLib.AxAstStaticDBTextControl()
        dgvBridgeNames = New DataGridView()
        dgvColBridgIndex = New DataGridViewTextBoxColumn()
        dgvColStartType = New DataGridViewComboBoxColumn()
        dgvColStartSize = New DataGridViewTextBoxColumn()
        dgvColBridgeType = New DataGridViewComboBoxColumn()
        dgvColEndType = New DataGridViewComboBoxColumn()
        dgvColEndSize = New DataGridViewTextBoxColumn()
        CType(AxAstStaticDBTextControl1, ComponentModel.ISupportInitialize).BeginInit()
        CType(dgvBridgeNames, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' AxAstStaticDBTextControl1
        ' 
        AxAstStaticDBTextControl1.Dock = DockStyle.Top
        AxAstStaticDBTextControl1.Location = New Point(0, 0)
        AxAstStaticDBTextControl1.Name = "AxAstStaticDBTextControl1"
        AxAstStaticDBTextControl1.OcxState = CType(resources.GetObject("AxAstStaticDBTextControl1.OcxState"), AxHost.State)
        AxAstStaticDBTextControl1.Padding = New Padding(0, 12, 0, 0)
        AxAstStaticDBTextControl1.Size = New Size(763, 25)
        AxAstStaticDBTextControl1.TabIndex = 1
        ' 
        ' dgvBridgeNames
        ' 
        dgvBridgeNames.AllowUserToAddRows = False
        dgvBridgeNames.AllowUserToDeleteRows = False
        dgvBridgeNames.AllowUserToResizeRows = False
        dgvBridgeNames.BackgroundColor = SystemColors.Control
        dgvBridgeNames.BorderStyle = BorderStyle.None
        dgvBridgeNames.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvBridgeNames.Columns.AddRange(New DataGridViewColumn() {dgvColBridgIndex, dgvColStartType, dgvColStartSize, dgvColBridgeType, dgvColEndType, dgvColEndSize})
        dgvBridgeNames.Dock = DockStyle.Fill
        dgvBridgeNames.Location = New Point(0, 25)
        dgvBridgeNames.Name = "dgvBridgeNames"
        dgvBridgeNames.RowTemplate.Height = 24
        dgvBridgeNames.Size = New Size(763, 411)
        dgvBridgeNames.TabIndex = 10
        ' 
        ' dgvColBridgIndex
        ' 
        dgvColBridgIndex.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvColBridgIndex.DataPropertyName = "BName"
        dgvColBridgIndex.HeaderText = "Bridge"
        dgvColBridgIndex.Name = "dgvColBridgIndex"
        dgvColBridgIndex.ReadOnly = True
        dgvColBridgIndex.Width = 62
        ' 
        ' dgvColStartType
        ' 
        dgvColStartType.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvColStartType.DataPropertyName = "StartType"
        dgvColStartType.HeaderText = "Start Type"
        dgvColStartType.Name = "dgvColStartType"
        dgvColStartType.Width = 62
        ' 
        ' dgvColStartSize
        ' 
        dgvColStartSize.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvColStartSize.DataPropertyName = "StartSize"
        dgvColStartSize.HeaderText = "Start Size"
        dgvColStartSize.Name = "dgvColStartSize"
        dgvColStartSize.ReadOnly = True
        dgvColStartSize.Width = 77
        ' 
        ' dgvColBridgeType
        ' 
        dgvColBridgeType.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvColBridgeType.DataPropertyName = "BridgeType"
        dgvColBridgeType.HeaderText = "Bridge Type"
        dgvColBridgeType.Name = "dgvColBridgeType"
        dgvColBridgeType.Width = 70
        ' 
        ' dgvColEndType
        ' 
        dgvColEndType.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvColEndType.DataPropertyName = "EndType"
        dgvColEndType.HeaderText = "End Type"
        dgvColEndType.Name = "dgvColEndType"
        dgvColEndType.Width = 59
        ' 
        ' dgvColEndSize
        ' 
        dgvColEndSize.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dgvColEndSize.DataPropertyName = "EndSize"
        dgvColEndSize.HeaderText = "End Size"
        dgvColEndSize.Name = "dgvColEndSize"
        dgvColEndSize.ReadOnly = True
        dgvColEndSize.Width = 74
        ' 
        ' Page2
        ' 
        ClientSize = New Size(763, 436)
        Controls.Add(dgvBridgeNames)
        Controls.Add(AxAstStaticDBTextControl1)
        FormBorderStyle = FormBorderStyle.None
        Name = "Page2"
        ShowIcon = False
        ShowInTaskbar = False
        CType(AxAstStaticDBTextControl1, ComponentModel.ISupportInitialize).EndInit()
        CType(dgvBridgeNames, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents AxAstStaticDBTextControl1 As AxASTCONTROLSLib.AxAstStaticDBTextControl
    Friend WithEvents dgvBridgeNames As DataGridView
    Friend WithEvents dgvColBridgIndex As DataGridViewTextBoxColumn
    Friend WithEvents dgvColStartType As DataGridViewComboBoxColumn
    Friend WithEvents dgvColStartSize As DataGridViewTextBoxColumn
    Friend WithEvents dgvColBridgeType As DataGridViewComboBoxColumn
    Friend WithEvents dgvColEndType As DataGridViewComboBoxColumn
    Friend WithEvents dgvColEndSize As DataGridViewTextBoxColumn
End Class
