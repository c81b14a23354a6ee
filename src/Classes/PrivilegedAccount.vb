Namespace Passwordstate

    Public Class PrivilegedAccount
        ''' <summary>The account's UserName and Password; an empty UserName filters nothing.</summary>
        Public Shared Function QueryPrivilegedAccount(ByVal PrivilegedAccountID As String, ByVal UserName As String, ByVal Enabled As Boolean) As DataTable
            ' UserName fills two marks. The ID and Enabled always filter, so with Enabled True a
            ' disabled account yields an empty table.
            Return Query("SELECT * FROM [PrivilegedAccounts] WHERE (PrivilegedAccountID = ?) AND (? = '' OR UserName = ?) AND (Enabled = ?)", PrivilegedAccountID, UserName, UserName, Enabled)
        End Function
    End Class

End Namespace
