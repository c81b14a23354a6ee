Namespace Passwordstate

    Public Class ActiveDirectory
        ''' <summary>The domains; each empty argument filters nothing.</summary>
        Public Shared Function QueryADDomains(ByVal FQDN As String, ByVal ADDomainNetBIOS As String, ByVal Enabled As String) As DataTable
            ' Each value is bound twice because the ? marks are filled by position. The last value
            ' is the Boolean Enabled = "True". So "" leaves Enabled unfiltered, while any other
            ' text, "False" among them, matches rows whose Enabled is False.
            Return Query("SELECT * FROM [ADDomains] WHERE (? = '' OR FQDN = ?) AND (? = '' OR ADDomainNetBIOS = ?) AND (? = '' OR Enabled = ?)", FQDN, FQDN, ADDomainNetBIOS, ADDomainNetBIOS, Enabled, Enabled = "True")
        End Function

        Public Shared Function QueryAllDomainsSortedByFQDNLength() As DataTable
            ' Longest name first: child.corp.example.com comes before corp.example.com, so a loop
            ' that takes the first match meets a child domain before its parent.
            Return Query("SELECT * FROM [ADDomains] ORDER BY LENGTH(FQDN) DESC")
        End Function

        ''' <summary>
        ''' "netbios\sam" for the first domain, in the table's order, whose LDAP path the distinguished name
        ''' ends in; "" when none does.
        ''' </summary>
        Public Shared Function GetUsersDomainNetBIOSFromDistinguishedName(ByVal myDataTable As DataTable, ByVal strSamAccountName As String, ByVal strDistinguishedName As String, ByVal strUserName As String, ByVal strPassword As String) As String
            For Each myRow As DataRow In myDataTable.Rows
                ' The leading comma limits matches to whole components, case aside.
                ' CN=Bob,DC=child,DC=corp,DC=com ends in both DC=child,DC=corp,DC=com and
                ' DC=corp,DC=com, so row order decides which domain wins.
                If strDistinguishedName.EndsWith("," & myRow("ADDomainLDAP").ToString(), StringComparison.OrdinalIgnoreCase) Then
                    Return LCase(myRow("ADDomainNetBIOS").ToString() & "\" & strSamAccountName)
                End If
            Next
            Return ""
        End Function

        ''' <summary>CN=Ops,OU=Groups,DC=corp,DC=example,DC=com gives corp.example.com.</summary>
        Public Shared Function GetDomainFQDN(ByVal strDistinguishedName As String) As String
            Return String.Join(".", From part In strDistinguishedName.Split(","c) Where part.Trim().StartsWith("DC=", StringComparison.OrdinalIgnoreCase) Select part.Trim().Substring(3))
        End Function
    End Class

End Namespace
