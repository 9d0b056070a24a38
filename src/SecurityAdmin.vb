Namespace Passwordstate

    Public Class SecurityAdmin

        Public Shared Function QueryIfSecurityAdminRole(ByVal role As String) As Boolean
            ' True when at least one SecurityAdminRoles row pairs the session's UserID with the
            ' role; duplicate rows still give True.
            Return Common.Query("SELECT 1 FROM SecurityAdminRoles WHERE UserID = @p0 AND RoleName = @p1",
                                HttpContext.Current.Session("UserID"), role).Rows.Count > 0
        End Function

    End Class

End Namespace
