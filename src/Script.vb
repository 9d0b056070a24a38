Namespace Passwordstate

    Public Class Script

        ' Lists the PowerShell scripts of the chosen kinds; an empty name lists them all.
        Public Shared Function QueryScripts(ByVal name As String, ByVal resets As Boolean, ByVal discoveries As Boolean, ByVal validations As Boolean) As DataTable
            ' An empty name makes "@p0 = ''" true for every row; a row passes only when a True
            ' flag matches its ScriptType, so with all three flags False no rows come back.
            Return Common.Query("SELECT ScriptID, ScriptName, ScriptDescription FROM PowerShellScripts " &
                                "WHERE (@p0 = '' OR ScriptName = @p0) AND ((@p1 AND ScriptType = 'Password Reset') " &
                                "OR (@p2 AND ScriptType = 'Account Discovery') OR (@p3 AND ScriptType = 'Password Validation'))",
                                name, resets, discoveries, validations)
        End Function

        ' The new script's body is a copy of the chosen script's body; 0, the blank script, has none.
        Public Shared Sub AddPasswordResetScript(ByVal name As String, ByVal description As String, ByVal scriptID As Integer)
            ' Any ID without a row gets an empty body; the source may be of any type, but the copy
            ' is always stored as Password Reset.
            Common.Query("INSERT INTO PowerShellScripts (ScriptName, ScriptDescription, ScriptType, Script) " &
                         "SELECT @p0, @p1, 'Password Reset', COALESCE((SELECT Script FROM PowerShellScripts WHERE ScriptID = @p2), '')",
                         name, description, scriptID)
        End Sub

        Public Shared Sub AddPasswordResetScriptTemplate(ByVal name As String, ByVal description As String, ByVal templateID As Integer, ByVal templateName As String)
            ' If no SSHTemplates row has the ID, the SELECT yields no row and nothing is inserted,
            ' with no error.
            Common.Query("INSERT INTO PowerShellScripts (ScriptName, ScriptDescription, ScriptType, Script) " &
                         "SELECT @p0, @p1, 'Password Reset', Script FROM SSHTemplates WHERE TemplateID = @p2",
                         name, description, templateID)
        End Sub

    End Class

End Namespace
