' Stand-in for the CAD host's rule-table access (DSCODBCCOMLib). The host reads its rule tables
' over ODBC; here they are the tables of AstorRules.xml, a DataSet file found beside the running
' program. Table names come as "AstorRules.TABLE"; prompt and message texts come from its UPS
' table.

Namespace DSCODBCCOMLib

    Friend Module RuleData
        Private m_Tables As DataSet

        Public Function Table(name As String) As DataTable
            If m_Tables Is Nothing Then
                Dim tables As New DataSet
                tables.ReadXml(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AstorRules.xml"))
                m_Tables = tables
            End If
            Return m_Tables.Tables(name.Substring(name.IndexOf("."c) + 1))
        End Function
    End Module

    Public Interface IOdbcTable
        Sub SetCurrent(tableName As String)
        Sub AddSearchCriteria(column As Integer, value As Object)
        Function Search() As Integer
        Function GetAt(column As Integer) As Object
        Sub SetCurrentKey(key As Integer)
        Function GetNextFoundKey() As Integer
    End Interface

    ''' <summary>
    ''' One table of the rule data. Criteria add up; a row's key is its position in the table. An
    ''' unknown table finds nothing.
    ''' </summary>
    Public Class OdbcTable
        Implements IOdbcTable

        Private m_Table As DataTable
        Private ReadOnly m_Criteria As New List(Of KeyValuePair(Of Integer, Object))
        Private m_Found As New List(Of Integer)
        Private m_NextFound As Integer
        Private m_Current As DataRow

        Public Sub SetCurrent(tableName As String) Implements IOdbcTable.SetCurrent
            m_Table = RuleData.Table(tableName)
            m_Criteria.Clear()
        End Sub

        Public Sub AddSearchCriteria(column As Integer, value As Object) Implements IOdbcTable.AddSearchCriteria
            m_Criteria.Add(New KeyValuePair(Of Integer, Object)(column, value))
        End Sub

        ''' <summary>The key of the first row that meets every criterion, or -1.</summary>
        Public Function Search() As Integer Implements IOdbcTable.Search
            m_Found = New List(Of Integer)
            If m_Table IsNot Nothing Then
                For key As Integer = 0 To m_Table.Rows.Count - 1
                    Dim row As DataRow = m_Table.Rows(key)
                    If m_Criteria.All(Function(c) Matches(row, c.Key, c.Value)) Then m_Found.Add(key)
                Next
            End If
            m_NextFound = 0
            Return GetNextFoundKey()
        End Function

        ''' <summary>The value is compared after converting it to the column's type.</summary>
        Private Shared Function Matches(row As DataRow, column As Integer, value As Object) As Boolean
            Try
                Return row(column).Equals(Convert.ChangeType(value, row.Table.Columns(column).DataType, Globalization.CultureInfo.InvariantCulture))
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return False
            End Try
        End Function

        ''' <summary>The next found key, made current, or -1.</summary>
        Public Function GetNextFoundKey() As Integer Implements IOdbcTable.GetNextFoundKey
            If m_NextFound >= m_Found.Count Then Return -1
            SetCurrentKey(m_Found(m_NextFound))
            m_NextFound += 1
            Return m_Found(m_NextFound - 1)
        End Function

        Public Sub SetCurrentKey(key As Integer) Implements IOdbcTable.SetCurrentKey
            m_Current = m_Table.Rows(key)
        End Sub

        ''' <summary>A column of the current row; an empty cell gives Nothing.</summary>
        Public Function GetAt(column As Integer) As Object Implements IOdbcTable.GetAt
            Dim value As Object = m_Current(column)
            Return If(IsDBNull(value), Nothing, value)
        End Function
    End Class

    Public Class OdbcTableClass
        Inherits OdbcTable
    End Class

    Public Interface IOdbcUtils
        Function GetUPSString(id As Integer) As String
    End Interface

    Public Class OdbcUtils
        Implements IOdbcUtils

        ''' <summary>The text of prompt or message id from the UPS table.</summary>
        Public Function GetUPSString(id As Integer) As String Implements IOdbcUtils.GetUPSString
            Dim texts As New OdbcTable
            texts.SetCurrent("AstorRules.UPS")
            texts.AddSearchCriteria(0, id)
            Return If(texts.Search() = -1, "", CStr(texts.GetAt(1)))
        End Function
    End Class

    Public Class OdbcUtilsClass
        Inherits OdbcUtils
    End Class

End Namespace
