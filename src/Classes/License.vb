Namespace Passwordstate

    Public Class License
        ''' <summary>The user accounts that the registered licences allow in all; 0 when none is registered.</summary>
        Public Shared Function QueryNumberOfLicenses() As Integer
            Return CInt(Query("SELECT IFNULL(SUM(NumberOfUsers), 0) FROM [Licenses]").Rows(0)(0))
        End Function

        ''' <summary>Whether that many more enabled users fit within the licences.</summary>
        Public Shared Function CheckLicenseCountForCSVImport(ByVal intNumberOfAccountsToAdd As Integer) As Boolean
            Return User.QueryNumberOfUsers() + intNumberOfAccountsToAdd <= QueryNumberOfLicenses()
        End Function
    End Class

End Namespace
