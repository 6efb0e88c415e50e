' Shows the bridge names held in a DataSet as an editable grid. BridgeNameDataSet rebuilds the
' columns by hand: combo columns take their choices from lookup tables, and the grid rows bind to
' the "CreatedNames" table. A cell edit is committed as soon as it changes. Each committed value
' or binding pass then saves the rule through its Joint and rebuilds the driven construction.
' Moving the selection passes the row index to the rule's SetColor. mDisableUpdate silences these
' handlers while the grid is being rebound.
Imports AstSTEELAUTOMATIONLib
Imports ASBaseLibrary

Partial Public Class Page2
    Inherits Form ' System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True for the whole of BridgeNameDataSet, so the binding and selection events raised
    ''' by rebinding do not save or recolor. The flag is public, so callers can also set it.
    ''' </summary>
    Public mDisableUpdate As Boolean = False

    Private m_CurRule As GaldaVan = Nothing

    ''' <summary>
    ''' Replaced in BridgeNameDataSet. The combo columns, the grid rows and the commit handler all
    ''' read their tables from it by name.
    ''' </summary>
    Private m_BridgingVendorData As New DataSet("Data")
    Private m_bDataGridCreated As Boolean = False

    Private Const WS_CHILD As Integer = &H40000000
    Public Sub New(ByVal rule As GaldaVan)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_CurRule = rule
        ' With this off, the grid shows only the columns BridgeNameDataSet adds. Otherwise every
        ' column of "CreatedNames" would also get a generated column.
        dgvBridgeNames.AutoGenerateColumns = False
    End Sub
    Public Sub SuspendDataLayout()
        dgvBridgeNames.SuspendLayout()
    End Sub
    Public Sub ResumeDataLayout()
        dgvBridgeNames.ResumeLayout()
    End Sub
    ''' <summary>
    ''' The DataSet must contain the tables "StartType", "BridgeType", "EndType" and "CreatedNames".
    ''' Each combo column's ValueMember must match the values stored in its bound field.
    ''' </summary>
    Public Sub BridgeNameDataSet(ByRef Value As DataSet)

        mDisableUpdate = True
        m_BridgingVendorData = Value
        ' Detaches the grid from the old table before its columns are cleared and rebuilt against
        ' the new DataSet.
        dgvBridgeNames.DataSource = Nothing
        dgvBridgeNames.Columns.Clear()

        Dim colNameIndex As New DataGridViewTextBoxColumn()
        colNameIndex.DataPropertyName = "BName"
        colNameIndex.Visible = True
        colNameIndex.HeaderText = "No"
        colNameIndex.ReadOnly = True
        colNameIndex.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
        dgvBridgeNames.Columns.Add(colNameIndex)

        Dim colStartType As New DataGridViewComboBoxColumn()
        colStartType.DataPropertyName = "StartType"
        colStartType.DisplayMember = "StartConsDisplayname"
        colStartType.ValueMember = "StartCons"
        colStartType.HeaderText = "Start Type"
        colStartType.DataSource = Me.m_BridgingVendorData.Tables("StartType")
        ' Each column's visibility comes from its field name checked against the rule's
        ' m_sNameDisplay setting.
        colStartType.Visible = modCommon.GetNameDisplayStatus("StartType", m_CurRule.m_sNameDisplay)
        colStartType.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgvBridgeNames.Columns.Add(colStartType)

        Dim colStartSize As New DataGridViewTextBoxColumn()
        colStartSize.DataPropertyName = "StartSize"
        colStartSize.HeaderText = "Start Size"
        colStartSize.Visible = modCommon.GetNameDisplayStatus("StartSize", m_CurRule.m_sNameDisplay)
        colStartSize.ReadOnly = True
        colStartSize.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
        dgvBridgeNames.Columns.Add(colStartSize)

        Dim colBridgeType As New DataGridViewComboBoxColumn()
        colBridgeType.DataPropertyName = "BridgeType"
        colBridgeType.DisplayMember = "PTypeDisplayname"
        colBridgeType.ValueMember = "PType"
        colBridgeType.HeaderText = "Bridge"
        colBridgeType.DataSource = Me.m_BridgingVendorData.Tables("BridgeType")
        colBridgeType.Visible = modCommon.GetNameDisplayStatus("BridgeType", m_CurRule.m_sNameDisplay)
        colBridgeType.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgvBridgeNames.Columns.Add(colBridgeType)

        Dim colEndType As New DataGridViewComboBoxColumn()
        colEndType.DataPropertyName = "EndType"
        colEndType.DisplayMember = "EndConsDisplayname"
        colEndType.ValueMember = "EndCons"
        colEndType.HeaderText = "End Type"
        colEndType.DataSource = Me.m_BridgingVendorData.Tables("EndType")
        colEndType.Visible = modCommon.GetNameDisplayStatus("EndType", m_CurRule.m_sNameDisplay)
        colEndType.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgvBridgeNames.Columns.Add(colEndType)

        Dim colEndSize As New DataGridViewTextBoxColumn()
        colEndSize.DataPropertyName = "EndSize"
        colEndSize.HeaderText = "End Size"
        colEndSize.Visible = modCommon.GetNameDisplayStatus("EndSize", m_CurRule.m_sNameDisplay)
        colEndSize.ReadOnly = True
        colEndSize.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
        dgvBridgeNames.Columns.Add(colEndSize)

        ' Bound last, so the rows fill columns that already exist, matched through
        ' DataPropertyName. The binding pass this starts is ignored because mDisableUpdate is
        ' still True.
        dgvBridgeNames.DataSource = Me.m_BridgingVendorData.Tables("CreatedNames")

        mDisableUpdate = False

    End Sub

    ''' <summary>
    ''' Adds the WS_CHILD window style to the form's creation parameters, so its window is created
    ''' as a child window rather than a top-level one.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.Style = cp.Style Or WS_CHILD
            Return cp
        End Get
    End Property

    Private Sub dgvBridgeNames_DataBindingComplete(sender As Object, e As System.EventArgs) Handles dgvBridgeNames.DataBindingComplete, dgvBridgeNames.CellValueChanged
        If mDisableUpdate Then Exit Sub
        ' Outside a rebind, each binding pass saves the rule and rebuilds the driven
        ' construction. So does each committed cell value, for a grid (Mono's) that ends no
        ' binding pass after an edit.
        m_CurRule.Joint.SaveData(m_CurRule)
        m_CurRule.Joint.UpdateDrivenConstruction()
    End Sub
    Private Sub dgvBridgeNames_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvBridgeNames.SelectionChanged
        If mDisableUpdate Then Exit Sub
        ' A nonzero RowCount converts to True, so an empty grid skips the recolor.
        If dgvBridgeNames.RowCount Then
            ' Guards against a row index below zero before it is passed to SetColor.
            If dgvBridgeNames.CurrentRow.Index >= 0 Then
                m_CurRule.SetColor(dgvBridgeNames.CurrentRow.Index)
            End If
        End If
    End Sub


    Private Sub dgvBridgeNames_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvBridgeNames.CurrentCellDirtyStateChanged
        ' Runs as soon as a cell becomes dirty. A combo choice is therefore committed at once and
        ' raises CellValueChanged, instead of waiting until the user leaves the cell. This handler
        ' does not check mDisableUpdate.
        dgvBridgeNames.CommitEdit(DataGridViewDataErrorContexts.Commit)
        dgvBridgeNames.EndEdit()
        ' Ends the pending edit on the currency manager for "CreatedNames", so the edited row is
        ' written into the DataTable before SaveData reads it.
        BindingContext.Item(m_BridgingVendorData.Tables("CreatedNames")).EndCurrentEdit()
    End Sub
End Class
