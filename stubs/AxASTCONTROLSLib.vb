' Stand-in for the CAD host's ActiveX page controls (AxASTCONTROLSLib): plain WinForms controls
' with the members the pages use. There is no ActiveX here, so OcxState is only kept.

Namespace AxASTCONTROLSLib

    ''' <summary>What every control shares: the designer's OcxState and its init calls.</summary>
    Public Class AxControl
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize

        Public Property OcxState As AxHost.State

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' A drop-down list of the rows of tableName: key column 0, text column 1. SelChange tells of
    ''' a row the user picks, not of one set through tableName or longKey.
    ''' </summary>
    Public Class AxAstComboTableControl
        Inherits AxControl

        Public Event SelChange As EventHandler
        Private ReadOnly m_List As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Fill}
        Private ReadOnly m_Keys As New List(Of Integer)
        Private m_TableName As String = ""
        Private m_Setting As Boolean

        Public Sub New()
            Controls.Add(m_List)
            AddHandler m_List.SelectedIndexChanged, Sub() If Not m_Setting Then RaiseEvent SelChange(Me, EventArgs.Empty)
        End Sub

        Public Property tableName As String
            Get
                Return m_TableName
            End Get
            Set(value As String)
                m_TableName = value
                m_Setting = True
                m_List.Items.Clear()
                m_Keys.Clear()
                Dim rows As New DSCODBCCOMLib.OdbcTable
                rows.SetCurrent(value)
                Dim key As Integer = rows.Search()
                While key <> -1
                    m_Keys.Add(CInt(rows.GetAt(0)))
                    m_List.Items.Add(CStr(rows.GetAt(1)))
                    key = rows.GetNextFoundKey()
                End While
                m_Setting = False
            End Set
        End Property

        ''' <summary>The key of the selected row, or -1.</summary>
        Public Property longKey As Integer
            Get
                Return If(m_List.SelectedIndex < 0, -1, m_Keys(m_List.SelectedIndex))
            End Get
            Set(value As Integer)
                m_Setting = True
                m_List.SelectedIndex = m_Keys.IndexOf(value)
                m_Setting = False
            End Set
        End Property
    End Class

    ''' <summary>A check box; ClickEvent comes when the user clicks, with Value already changed.</summary>
    Public Class AxAstCheckBoxControl
        Inherits AxControl

        Public Event ClickEvent As EventHandler
        Private ReadOnly m_Box As New CheckBox With {.Dock = DockStyle.Fill}

        Public Sub New()
            Controls.Add(m_Box)
            AddHandler m_Box.Click, Sub() RaiseEvent ClickEvent(Me, EventArgs.Empty)
        End Sub

        Public Property Value As Boolean
            Get
                Return m_Box.Checked
            End Get
            Set(value As Boolean)
                m_Box.Checked = value
            End Set
        End Property

        Public Property Caption As String
            Get
                Return m_Box.Text
            End Get
            Set(value As String)
                m_Box.Text = value
            End Set
        End Property
    End Class

    ''' <summary>A number field; ValueChanged comes when the user commits a new number (Enter or leaving the field).</summary>
    Public Class AxAstUnitControl
        Inherits AxControl

        Public Event ValueChanged As EventHandler
        Private ReadOnly m_Text As New TextBox With {.Dock = DockStyle.Fill, .Text = "0"}
        Private m_Value As Double

        Public Sub New()
            Controls.Add(m_Text)
            AddHandler m_Text.Leave, Sub() Commit()
            AddHandler m_Text.KeyDown, Sub(sender, e) If e.KeyCode = Keys.Enter Then Commit()
        End Sub

        Public Property DoubleValue As Double
            Get
                Return m_Value
            End Get
            Set(value As Double)
                m_Value = value
                m_Text.Text = value.ToString(Globalization.CultureInfo.InvariantCulture)
            End Set
        End Property

        Private Sub Commit()
            Dim typed As Double
            If Double.TryParse(m_Text.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, typed) AndAlso typed <> m_Value Then
                m_Value = typed
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End If
        End Sub
    End Class

    ''' <summary>The picture placeholder: blank.</summary>
    Public Class AxAstControls
        Inherits AxControl
    End Class

    ''' <summary>A text label.</summary>
    Public Class AxAstStaticDBTextControl
        Inherits AxControl
    End Class

    Public Class AxAstOCXGrid
        Inherits AxControl
    End Class

End Namespace
