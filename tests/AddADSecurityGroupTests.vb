<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What an administrator does on admin/securitygroups/addadsg.aspx, through the started site, each on a new database.</summary>
Public Class AddADSecurityGroupTests
    Private Const Page As String = "/admin/securitygroups/addadsg.aspx"
    Private Const CorpSid As String = "S-1-5-21-1000-2000-3000-"
    Private ReadOnly browser As New Browser()

    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so this runs before every test. Each
    ''' test starts from the schema and seed alone, and the browser starts with no session. Tests
    ''' share one site and one database file, which is why the assembly turns parallel test runs
    ''' off.
    ''' </summary>
    Public Sub New()
        Database.Reset()
    End Sub

    ''' <summary>Searches the name, selects the group with that SID and presses the button.</summary>
    Private Function Saved(ByVal name As String, ByVal sid As String, Optional ByVal button As String = "SaveButton") As String
        ' Open leaves the page's form in the browser. Search posts it back, and the search result
        ' holds the list box options. The last PostBack reuses that result, with the list box set
        ' to just this SID and the button named as the event target.
        browser.Open(Page)
        browser.Search(name)
        Return browser.PostBack("__EVENTTARGET", button, "SecurityGroupListBox", sid)
    End Function

    Private Shared Function Members(ByVal group As String) As List(Of String)
        ' Rows are ordered by UserID so that assertions can compare them with a sorted array.
        Return Database.Column("SELECT UserID FROM SecurityGroupMembers WHERE SecurityGroupName = '" & group & "' ORDER BY UserID")
    End Function

    <Fact>
    Public Sub OpeningThePageShowsTheDomainsWithTheDefaultSelected()
        Dim html As String = browser.Open(Page)
        Assert.Contains("<option value=""CORP"" selected=""selected""", html)
        Assert.Contains("<option value=""LAB""", html)
        ' The default domain's LDAP text is prefilled into the ADDomainLDAP field.
        Assert.Equal("dc=corp,dc=example,dc=com", Browser.Attribute(Regex.Match(html, "<input[^>]*name=""ADDomainLDAP""[^>]*>").Value, "value"))
    End Sub

    <Fact>
    Public Sub OpeningThePageIsRefusedWithoutTheRoleOrADomain()
        Dim auditor As New Browser("corp\auditor", "auditor-pw")
        auditor.Open(Page)
        ' Browser follows the 302, so Url is the error page and not the requested one.
        Assert.Equal("/error/nonsecurityadmin.aspx", auditor.Url.AbsolutePath)

        Database.Execute("DELETE FROM ADDomains")
        browser.Open(Page)
        Assert.Equal("/error/noaddomainfound.aspx", browser.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub SearchingListsTheGroupsWithTheirDescriptionsAndSids()
        browser.Open(Page)
        Dim html As String = browser.Search("OPS")
        Assert.Contains("Status: Records found", html)
        ' A group without a description is still written with an empty Description attribute.
        Assert.Contains("<option value=""" & CorpSid & "1202"" Description=""Operations A"">Ops A</option>", html)
        Assert.Contains("<option value=""" & CorpSid & "1203"" Description="""">Ops B</option>", html)

        ' The LDAP text scopes the search: no group stands under the Users OU.
        browser.PostBack("ADDomainLDAP", "ou=Users,dc=corp,dc=example,dc=com")
        ' Search posts the form from the previous response, which already carries the changed LDAP
        ' field, so the search runs under that OU.
        Assert.Contains("Status: Security Group not found", browser.Search("ops"))
    End Sub

    <Fact>
    Public Sub SearchingReportsNoMatchRefusesAWildcardAndSendsDirectoryErrorsOn()
        browser.Open(Page)
        Assert.Contains("Status: Security Group not found", browser.Search("nothing-like-this"))
        Assert.Matches("<span id=""StatusLabel"" style=""color:Red;"">Status: Wildcard queries are not possible", browser.Search("*"))

        ' Once privileged account 1 has the wrong password, the directory search fails. The site
        ' then redirects to aderror.aspx and shows the FQDN and the LDAP text it used.
        Database.Execute("UPDATE PrivilegedAccounts SET Password = 'wrong' WHERE PrivilegedAccountID = 1")
        Dim wrongPassword As New Browser()
        wrongPassword.Open(Page)
        wrongPassword.Search("ops")
        Assert.Equal("/error/aderror.aspx", wrongPassword.Url.AbsolutePath)
        Assert.Contains("FQDN: corp.example.com", wrongPassword.Html)
        Assert.Contains("LDAP Query String: dc=corp,dc=example,dc=com", wrongPassword.Html)
    End Sub

    <Fact>
    Public Sub ChangingTheDomainShowsItsLdapText()
        browser.Open(Page)
        ' Naming the combo box as the event target posts back as the auto-postback of the dropdown
        ' does.
        Dim html As String = browser.PostBack("__EVENTTARGET", "ADDomainComboBox", "ADDomainComboBox", "LAB")
        Assert.Contains("<option value=""LAB"" selected=""selected""", html)
        Assert.Equal("dc=lab,dc=example,dc=com", Browser.Attribute(Regex.Match(html, "<input[^>]*name=""ADDomainLDAP""[^>]*>").Value, "value"))
        ' The next search runs against the LAB domain selected by that postback.
        Assert.Contains(">Lab Admins</option>", browser.Search("lab"))
    End Sub

    <Fact>
    Public Sub CancelReturnsToTheSecurityGroups()
        browser.Open(Page)
        browser.PostBack("__EVENTTARGET", "CancelButton")
        Assert.Equal("/admin/securitygroups/default.aspx", browser.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub SavingImportsTheGroupWithTheMembersOfItsNestedGroups()
        Saved("engineering", CorpSid & "1200")
        Assert.Equal("/admin/securitygroups/default.aspx", browser.Url.AbsolutePath)
        Assert.Equal({"Engineering Engineering staff CORP"}, Database.Column("SELECT SecurityGroupName || ' ' || Description || ' ' || ADDomainNetBIOS FROM SecurityGroups"))
        ' The member list includes users of nested groups, such as lab\ggrant from another domain.
        Assert.Equal({"corp\aarcher", "corp\bbaker", "corp\ccole", "corp\ddale", "lab\ggrant"}, Members("Engineering"))
        ' New users are created, the disabled one disabled; the existing one is only added to the group.
        Assert.Equal({"corp\aarcher 1", "corp\auditor 1", "corp\bbaker 1", "corp\ccole 0", "corp\ddale 1", "corp\secadmin 1", "lab\ggrant 1"}, Database.Column("SELECT UserID || ' ' || Enabled FROM Users ORDER BY UserID"))
        ' The created user gets two password lists, one with PrivatePasswordList 0 and one with 1.
        Assert.Equal({"Alice Archer corp\aarcher 0", "Alice Archer corp\aarcher 1"}, Database.Column("SELECT PasswordList || ' ' || UserID || ' ' || PrivatePasswordList FROM PasswordLists WHERE UserID = 'corp\aarcher' ORDER BY PrivatePasswordList"))
        Assert.Equal("8", Database.Column("SELECT COUNT(*) FROM PasswordLists")(0))

        ' A group that is already imported is skipped.
        Saved("engineering", CorpSid & "1200")
        ' Saving the same SID again adds no second group row and no duplicate members.
        Assert.Equal("1", Database.Column("SELECT COUNT(*) FROM SecurityGroups")(0))
        Assert.Equal(5, Members("Engineering").Count)
    End Sub

    <Fact>
    Public Sub SaveAndAddAnotherReturnsToThePage()
        Saved("platform", CorpSid & "1201", "SaveAddButton")
        ' SaveAddButton stays on the page, while SaveButton returns to default.aspx.
        Assert.Equal(Page, browser.Url.AbsolutePath)
        Assert.Equal({"corp\bbaker"}, Members("Platform"))
    End Sub

    <Fact>
    Public Sub UsersPastTheLicencesAreNotCreatedAndDisabledOnesDoNotCount()
        ' Three enabled users stand in the seed: the licence leaves room for one more enabled user.
        Database.Execute("INSERT INTO Licenses VALUES ('test', 4)")
        Saved("engineering", CorpSid & "1200")
        ' The limit is 4 and the seed holds 3 enabled users, so one enabled user can be created
        ' (corp\aarcher). corp\ccole is disabled, so it is created without using up the limit.
        ' corp\bbaker and lab\ggrant are left out.
        Assert.Equal({"corp\aarcher", "corp\auditor", "corp\ccole", "corp\ddale", "corp\secadmin"}, Database.Column("SELECT UserID FROM Users ORDER BY UserID"))
    End Sub

    <Fact>
    Public Sub GroupsThatHoldEachOtherAreImportedOnce()
        ' Saved together, each group follows the other in full.
        browser.Open(Page)
        browser.Search("ops")
        ' Both SIDs are posted under the one field name, as a multi-select list box sends them.
        browser.PostBack("__EVENTTARGET", "SaveButton", "SecurityGroupListBox", CorpSid & "1202", "SecurityGroupListBox", CorpSid & "1203")

        ' Ops A and Ops B each contain the other. The import ends, and each group gets the full
        ' members of both.
        Assert.Equal({"corp\eeve", "corp\ffox"}, Members("Ops A"))
        Assert.Equal({"corp\eeve", "corp\ffox"}, Members("Ops B"))
    End Sub

    <Fact>
    Public Sub ViewingMembershipListsTheMembersOfTheGroup()
        browser.Open(Page)
        ' The membership page is opened directly, with the group's SID and its domain FQDN in the
        ' query string.
        Dim html As String = browser.Open("/admin/securitygroups/securitygroupmembers.aspx?ObjectSID=" & CorpSid & "1200&FQDN=corp.example.com")
        ' Order matters: the user display names come first, then the nested groups by name.
        Assert.Equal({"Alice Archer", "Carol Cole", "Dan Dale", "Platform", "Lab Admins"}, Regex.Matches(html, "<li>(.*?)</li>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
    End Sub
End Class
