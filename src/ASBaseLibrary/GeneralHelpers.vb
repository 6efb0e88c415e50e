Namespace Global.ASBaseLibrary
Public Class GeneralHelpers
    Private Const cAstorRulesDSN As String = "AstorRules."

    ''' <summary>
    ''' Puts the rule data's DSN in front of a table name, unless the name already has it:
    ''' "RULE_GaldaVan" gives "AstorRules.RULE_GaldaVan".
    ''' </summary>
    Public Shared Function AddAstorRulesDSNToTableName(TableName As String) As String
        If TableName.StartsWith(cAstorRulesDSN) Then Return TableName
        Return cAstorRulesDSN & TableName
    End Function
End Class
End Namespace
