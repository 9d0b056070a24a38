Namespace Passwordstate

    Public Class Common

        ' Sign-in is a separate service; this stand-in signs in the user that the web.config
        ' setting SignedInUser names, whenever the session has no user.
        Public Shared Sub QuerySessionStatus(ByVal path As String)
            Dim session = HttpContext.Current.Session
            If session("UserID") Is Nothing Then
                session("UserID") = ConfigurationManager.AppSettings("SignedInUser")
                session("PassiveNode") = CBool(ConfigurationManager.AppSettings("PassiveNode"))
            End If
        End Sub

        Public Shared Function ReturnCSSStyling() As String
            Return "<link href=""site.css"" rel=""stylesheet"" type=""text/css"" />"
        End Function

        ' Runs one SQL statement with its values as parameters @p0, @p1, ... and returns the rows.
        Friend Shared Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Using conn As New MySqlConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
                Dim cmd As New MySqlCommand(sql, conn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Dim dt As New DataTable
                conn.Open()
                dt.Load(cmd.ExecuteReader())
                Return dt
            End Using
        End Function

    End Class

End Namespace
