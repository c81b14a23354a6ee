Namespace Passwordstate

    Public Class SecurityAdmin
        ''' <summary>Whether the signed-in user holds that security-administrator role.</summary>
        Public Shared Function QueryIfSecurityAdminRole(ByVal strRole As String) As Boolean
            ' The user is read from the session's UserID, which QuerySessionStatus sets, so that
            ' must have run for this session first.
            Return Query("SELECT * FROM [SecurityAdministrators] WHERE (UserID = ?) AND (Role = ?)", HttpContext.Current.Session("UserID"), strRole).Rows.Count > 0
        End Function
    End Class

End Namespace
