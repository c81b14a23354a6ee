Namespace Passwordstate

    Public Class User
        ''' <summary>The users, in the column order that the import adds its new rows in.</summary>
        Public Shared Function QueryUsersForExporting() As DataTable
            ' The explicit column list fixes the column order and leaves out Department, Office
            ' and SiteID.
            Return Query("SELECT UserID, FirstName, Surname, EmailAddress, DateAdded, LastUpdated, Enabled, LastLoginDate, ExpiryDate FROM [Users]")
        End Function

        ''' <summary>The enabled users: only they count against the licences.</summary>
        Public Shared Function QueryNumberOfUsers() As Integer
            ' Enabled binds as the Boolean True. CheckLicenseCountForCSVImport adds the number of
            ' accounts to import to this count.
            Return CInt(Query("SELECT COUNT(*) FROM [Users] WHERE (Enabled = ?)", True).Rows(0)(0))
        End Function

        Public Shared Sub AddNewUserViaManualADSync(ByVal UserID As String, ByVal FirstName As String, ByVal Surname As String, ByVal EmailAddress As String, ByVal Enabled As Boolean, ByVal Department As String, ByVal Office As String, ByVal SiteID As String)
            ' GetCurrentDateTime is called once per column, so DateAdded and LastUpdated can
            ' differ slightly. LastLoginDate and ExpiryDate are not set here.
            Execute("INSERT INTO [Users] (UserID, FirstName, Surname, EmailAddress, Enabled, Department, Office, SiteID, DateAdded, LastUpdated) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", UserID, FirstName, Surname, EmailAddress, Enabled, Department, Office, SiteID, Common.GetCurrentDateTime(), Common.GetCurrentDateTime())
        End Sub
    End Class

End Namespace
