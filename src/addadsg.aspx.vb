' Lets a security administrator search an Active Directory domain for groups by partial name, then
' import the chosen groups and their user members into the application's security groups.
' Page_Load fills the domain combo and stores the privileged account credentials in session.
' QueryADGroup, CountNumberOfRequiredLicenses and QuerySecurityGroupMembership all bind to the
' directory with those credentials. On save, each selected group is walked once to count enabled
' users who would be new, then stored, then walked again to attach existing users and create
' missing ones within the license limit. Both walks recurse into nested groups, and the DataTable
' fields hold the visited groups and known users for the current request.
Imports System.IO.Path
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports System.Timers
Imports System.Threading
Imports System.Reflection
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports Passwordstate

Partial Class admin_securitygroups_addadsg
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Users already in the application, reloaded on every request. QueryIfUserExists searches it,
    ''' and QuerySecurityGroupMembership appends to it so users it has just created are found on
    ''' later lookups.
    ''' </summary>
    Private userAccounts As New DataTable
    ''' <summary>
    ''' SIDs of groups whose nested members QuerySecurityGroupMembership has already expanded. This
    ''' lets the recursion stop on cycles.
    ''' </summary>
    Public SecurityGroupProcessed As New DataTable
    ''' <summary>
    ''' The same visited set, but for the counting pass in CountNumberOfRequiredLicenses. It is kept
    ''' apart so the counting pass does not stop the import pass from expanding a group.
    ''' </summary>
    Public SecurityGroupLicenseCountDataTable As New DataTable

    ''' <summary>
    ''' A page instance is created for every request, so the DataTable fields start without columns
    ''' each time. That is why both branches add the ObjectSID column and reload userAccounts.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Page.IsPostBack = False Then
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            ' Redirect with True ends the request here, so users without the role never reach the
            ' domain query.
            If SecurityAdmin.QueryIfSecurityAdminRole("PS Security Groups") = False Then
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            SecurityGroupProcessed.Columns.Add("ObjectSID")
            SecurityGroupLicenseCountDataTable.Columns.Add("ObjectSID")

            ' Need to increase session timeout, as sometimes it takes a while to sort out all the users in the Security Group 
            ' Will reset to Inactivity Timeout once operation has completed
            Current.Session.Timeout = 60

            ' Must run before any search, because it loads the default domain's credentials into
            ' session and sets the LDAP path.
            QueryADDomains()

            userAccounts = Passwordstate.User.QueryUsersForExporting()
        Else
            userAccounts = Passwordstate.User.QueryUsersForExporting()

            SecurityGroupProcessed.Columns.Add("ObjectSID")
            SecurityGroupLicenseCountDataTable.Columns.Add("ObjectSID")
        End If

    End Sub

    ''' <summary>
    ''' Copies the user name and password of the privileged account into session for later directory
    ''' binds. With several rows the last row wins. With none, the earlier session values are left
    ''' as they were.
    ''' </summary>
    Sub QueryPrivilegedAccountCredentials(ByVal PrivilegedAccountID As String)
        Dim PrivilegedAccounts As DataTable = PrivilegedAccount.QueryPrivilegedAccount(PrivilegedAccountID, "", True)

        For Each myRow As DataRow In PrivilegedAccounts.Rows
            Session("PrivilegedAccountUserName") = myRow("UserName").ToString()
            Session("PrivilegedAccountPassword") = myRow("Password").ToString()
        Next

        PrivilegedAccounts.Dispose()
    End Sub

    ''' <summary>
    ''' Fills ADDomainComboBox with one item per domain row. The text is the FQDN and the value is
    ''' the NetBIOS name. Each item also carries PAReadID, ADDomainLDAP and SiteID as attributes,
    ''' which later handlers read back.
    ''' </summary>
    Sub QueryADDomains()
        Dim strDefaultNetBIOSDomain As String = ""
        Dim intCount As Integer = 0
        Dim myDataTable As DataTable = Passwordstate.ActiveDirectory.QueryADDomains("", "", "True")

        If myDataTable.Rows.Count = 0 Then
            Current.Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & MethodBase.GetCurrentMethod.Name
            ' Redirect is called with False, so the page keeps running and still reaches the
            ' selection line below with an empty default.
            Response.Redirect("/error/noaddomainfound.aspx", False)
        Else
            Dim item As RadComboBoxItem
            For Each myRow As DataRow In myDataTable.Rows
                item = New RadComboBoxItem

                item.Text = myRow("FQDN")
                item.Value = myRow("ADDomainNetBIOS")

                item.Attributes.Add("PAReadID", myRow("PAReadID"))
                item.Attributes.Add("ADDomainLDAP", myRow("ADDomainLDAP"))
                item.Attributes.Add("SiteID", myRow("SiteID"))

                ADDomainComboBox.Items.Insert(intCount, item)
                intCount = intCount + 1

                ' For the domain flagged as default, this also loads its credentials and LDAP
                ' path, so a search works without the user touching the combo.
                If myRow("DefaultDomain") = "True" Then
                    strDefaultNetBIOSDomain = CStr(myRow("ADDomainNetBIOS"))

                    QueryPrivilegedAccountCredentials(myRow("PAReadID"))

                    ADDomainLDAP.Text = CStr(myRow("ADDomainLDAP"))
                End If
            Next
        End If

        myDataTable.Dispose()

        ' Selects the default domain's item by NetBIOS value. When no row is flagged default, the
        ' lookup is for an empty value.
        ADDomainComboBox.SelectedIndex = ADDomainComboBox.Items.IndexOf(ADDomainComboBox.Items.FindItemByValue(strDefaultNetBIOSDomain))

    End Sub


    ''' <summary>
    ''' Searches the chosen domain for groups whose cn contains the typed text, and adds each one to
    ''' SecurityGroupListBox. The item's value is the group's SID in string form, which the save
    ''' path later uses as the group identity.
    ''' </summary>
    Public Sub QueryADGroup()
        If SecurityGroupName.Text = "" Then
            Exit Sub
        End If

        Try
            Dim blnRecordsFound As Boolean = False

            ' If the ADDomainLDAP has a value in it, add it to the DirectoryEntry
            Dim strLDAPObject As String = ""
            If ADDomainLDAP.Text <> "" Then
                strLDAPObject = "/" & ADDomainLDAP.Text
            End If

            Dim ADDomainFQDN As String = ADDomainComboBox.SelectedItem.Text

            ' The credentials must already be in session, placed there by QueryADDomains or
            ' ADDomainComboBox_SelectedIndexChanged.
            Dim entry As New DirectoryEntry("LDAP://" & ADDomainFQDN & strLDAPObject, Session("PrivilegedAccountUserName").ToString(), Session("PrivilegedAccountPassword").ToString(), AuthenticationTypes.Secure)

            Dim src As New DirectorySearcher(entry)
            ' A non-zero PageSize turns on paged results, so more groups than the server's
            ' per-query size limit can still be returned.
            src.PageSize = 1000
            src.SearchScope = SearchScope.Subtree

            ' Need to set this to make the search complete, as sometimes it can take up to 3 minutes for the timeout to be reached.
            Dim tspan As TimeSpan = src.ServerTimeLimit  'Returns the SearchServerTimeLimit TimeSpan
            src.ServerTimeLimit = tspan

            ' Lowercased, then escaped, and wrapped in asterisks for a contains match. For
            ' example, "Sales (EU)" becomes the filter (&(objectClass=group)(cn=*sales
            ' \28eu\29*)).
            Dim SecurityGroupToSearchFor As String = EscapeLdapFilterValue(LCase(SecurityGroupName.Text))
            src.Filter = "(&(objectClass=group)(cn=*" & SecurityGroupToSearchFor & "*))"

            Dim resultados As SearchResultCollection

            Dim result As SearchResult
            resultados = src.FindAll()

            For Each result In resultados
                blnRecordsFound = True

                Dim objSID As SecurityIdentifier
                ' objectSID is stored as binary. It is read from offset 0 and turned into its
                ' S-1-5-... string form, which GroupPrincipal.FindByIdentity accepts later.
                objSID = New SecurityIdentifier(CType(result.Properties.Item("objectSID")(0), Byte()), 0)
                Dim tmpObjectSID As String = objSID.ToString()

                Dim item As New RadListBoxItem(result.GetDirectoryEntry().Properties("name").Value.ToString(), tmpObjectSID)

                ' Groups without a description get an empty attribute, so SaveSecurityGroup can
                ' always read Description from the item.
                If result.GetDirectoryEntry().Properties.Contains("description") = True Then
                    item.Attributes.Add("Description", result.GetDirectoryEntry().Properties("description").Value.ToString())
                Else
                    item.Attributes.Add("Description", "")
                End If

                item.ImageUrl = "~/images/securitygroups_12x12.png"

                SecurityGroupListBox.Items.Add(item)
            Next

            resultados.Dispose()
            src.Dispose()
            entry.Dispose()

            If blnRecordsFound = False Then
                StatusLabel.Text = "Status: Security Group not found"
            Else
                StatusLabel.Text = "Status: Records found"
            End If

        Catch ex As Exception
            ' Any bind or search failure sends the user to the AD error page with the domain FQDN,
            ' NetBIOS name and LDAP path, all URL-encoded.
            Current.Response.Redirect("/error/aderror.aspx?FQDN=" & Current.Server.UrlEncode(ADDomainComboBox.SelectedItem.Text) & "&netbiosname=" & Current.Server.UrlEncode(ADDomainComboBox.SelectedValue) & "&LDAPQueryString=" & Current.Server.UrlEncode(ADDomainLDAP.Text))
        End Try

    End Sub


    ''' <summary>
    ''' Escapes backslash, parentheses and NUL as hex escapes, so typed text cannot close or nest
    ''' filter clauses. A typed "*" still acts as a wildcard.
    ''' </summary>
    Private Shared Function EscapeLdapFilterValue(ByVal value As String) As String
        ' Escapes filter syntax characters; "*" is kept as a substring wildcard
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In value
            Select Case c
                Case "\"c
                    sb.Append("\5c")
                Case "("c
                    sb.Append("\28")
                Case ")"c
                    sb.Append("\29")
                Case ChrW(0)
                    sb.Append("\00")
                Case Else
                    sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function


    ''' <summary>
    ''' The list is cleared first so results from earlier searches do not pile up. A lone "*" is
    ''' refused because it would list every group. Partial wildcards such as "a*b" still reach
    ''' QueryADGroup.
    ''' </summary>
    Protected Sub SearchButton_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles SearchButton.Click
        ' Clear the Results from the ListBox
        SecurityGroupListBox.Items.Clear()

        If SecurityGroupName.Text <> "*" Then
            QueryADGroup()
            StatusLabel.ForeColor = Nothing
        Else
            StatusLabel.Text = "Status: Wildcard queries are not possible when searching your domain."
            StatusLabel.ForeColor = Drawing.Color.Red
        End If

    End Sub

    Protected Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ' Undoes the 60 minute timeout set in Page_Load, using the inactivity value kept in
        ' session.
        Current.Session.Timeout = CInt(Current.Session("InactivityTimeout"))
        Response.Redirect("default.aspx")
    End Sub

    ''' <summary>
    ''' Walks a group's members recursively and adds to Session("TotalNumberOfAccountsToAdd") one
    ''' for each enabled user not already in userAccounts. It counts only when ADSyncAutoAddUsers is
    ''' "True". It never resets the total, so the caller must zero it first.
    ''' </summary>
    Sub CountNumberOfRequiredLicenses(ByVal strSecurityGroup As String, ByVal DomainName As String, ByVal FQDN As String, ByVal ObjectSID As String)

        Dim ctx As PrincipalContext = New PrincipalContext(ContextType.Domain, FQDN, Session("PrivilegedAccountUserName").ToString(), Session("PrivilegedAccountPassword").ToString())
        Dim group As GroupPrincipal = GroupPrincipal.FindByIdentity(ctx, ObjectSID)

        If (group IsNot Nothing) Then
            Dim members As PrincipalSearchResult(Of Principal) = group.GetMembers
            For Each p As Principal In members
                If p.StructuralObjectClass <> "group" Then
                    Dim adUser As UserPrincipal = UserPrincipal.FindByIdentity(p.Context, IdentityType.DistinguishedName, p.DistinguishedName)
                    If (adUser IsNot Nothing) Then
                        ' Users are matched by the lowercase form "netbios\samaccountname", the
                        ' same form QueryIfUserExists compares case-insensitively.
                        Dim strUserID As String = LCase(DomainName & "\" & adUser.SamAccountName)

                        If QueryIfUserExists(strUserID) Then
                            ' Skip, as we've already processed this user
                        Else
                            If Session("ADSyncAutoAddUsers") = "True" Then
                                If LCase(adUser.Enabled.ToString()) = "true" Then
                                    Session("TotalNumberOfAccountsToAdd") = Session("TotalNumberOfAccountsToAdd") + 1
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Marks the group being expanded before descending. In a cycle A to B to A,
                    ' expanding B finds A already marked and stops.
                    SecurityGroupLicenseCountDataTable.Rows.Add(ObjectSID)

                    Dim strQueryLDAP As String = ""

                    ' Next split the DistinguishedName out by the , charachter
                    Dim arrDistName As String() = p.DistinguishedName.Split(","c)
                    Dim strFQDN As String = ""

                    For Each DC As String In arrDistName
                        Dim arrData As String() = DC.Split("="c)
                        If arrData(0) = "DC" Then
                            strFQDN = strFQDN & "dc=" & arrData(1) & ","
                        End If
                    Next
                    strFQDN = Left(strFQDN, strFQDN.Length - 1)

                    ' Connect to the DB and find out if there is a record there for the FQDN
                    Dim myAccessConnection As New OleDbConnection("Provider=SQLNCLI11;" & System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                    myAccessConnection.Open()

                    ' Write our beginning select string. 
                    strQueryLDAP = "SELECT * FROM [ADDomains] WHERE (ADDomainLDAP = ?)"

                    Dim myCommand As OleDbCommand
                    myCommand = New OleDbCommand(strQueryLDAP, myAccessConnection)
                    myCommand.Parameters.AddWithValue("@ADDomainLDAP", strFQDN)
                    Dim reader As OleDbDataReader = myCommand.ExecuteReader()

                    ' Read all relevant details to variables
                    If reader.HasRows Then
                        While reader.Read()
                            DomainName = reader("ADDomainNetBIOS").ToString
                            FQDN = reader("FQDN").ToString
                        End While
                    End If

                    reader.Dispose()
                    myCommand.Dispose()
                    myAccessConnection.Dispose()

                    If Common.QueryValueExistsInDataTable(SecurityGroupLicenseCountDataTable, "ObjectSID", p.Sid.Value) Then
                        ' We have already processed this particular group, so skip processing
                    Else
                        CountNumberOfRequiredLicenses(p.Name, DomainName, FQDN, p.Sid.Value)
                    End If

                End If

            Next
            members.Dispose()
            group.Dispose()
        End If

        ctx.Dispose()
    End Sub


    ''' <summary>
    ''' Imports a group's members into the security group given by intSecurityGroupID. Users already
    ''' known are only attached. Unknown ones are created, attached and given password lists, but
    ''' only when ADSyncAutoAddUsers is "True" and a license is free. Nested groups are followed
    ''' through recursion.
    ''' </summary>
    Sub QuerySecurityGroupMembership(ByVal intSecurityGroupID As Integer, ByVal strSecurityGroup As String, ByVal FQDN As String, ByVal ObjectSID As String, ByVal SiteID As String)
        Dim intNumberOfExistingUsers As Integer = Passwordstate.User.QueryNumberOfUsers()
        Dim intNumberOfLicensedUserAccounts As Integer
        ' Only site "0" is held to the license count. For any other site the limit is left at 0,
        ' and the check below treats 0 as unlimited.
        If SiteID = "0" Then
            intNumberOfLicensedUserAccounts = License.QueryNumberOfLicenses()
        Else
            intNumberOfLicensedUserAccounts = 0
        End If

        ' All domains, sorted by FQDN length, are passed to the NetBIOS resolver so it can match
        ' each user's DN against them.
        Dim myDataTable As DataTable = Passwordstate.ActiveDirectory.QueryAllDomainsSortedByFQDNLength()

        Dim ctx As PrincipalContext = New PrincipalContext(ContextType.Domain, FQDN, Session("PrivilegedAccountUserName").ToString(), Session("PrivilegedAccountPassword").ToString())
        Dim group As GroupPrincipal = GroupPrincipal.FindByIdentity(ctx, ObjectSID)

        If (group IsNot Nothing) Then
            Dim members As PrincipalSearchResult(Of Principal) = group.GetMembers
            For Each p As Principal In members

                If p.StructuralObjectClass <> "group" Then
                    Dim adUser As UserPrincipal = UserPrincipal.FindByIdentity(p.Context, IdentityType.DistinguishedName, p.DistinguishedName)

                    If (adUser IsNot Nothing) Then
                        Dim strDisplayName As String = adUser.DisplayName
                        Dim strFirstName As String = adUser.GivenName
                        Dim strSurname As String = adUser.Surname
                        Dim strEmailAddress As String = adUser.EmailAddress

                        Dim strUserID As String = Passwordstate.ActiveDirectory.GetUsersDomainNetBIOSFromDistinguishedName(myDataTable, adUser.SamAccountName, p.DistinguishedName, Session("PrivilegedAccountUserName").ToString(), Session("PrivilegedAccountPassword").ToString())

                        ' Falls back to looking up the NetBIOS name of the group's own domain by
                        ' FQDN. If that also finds nothing, the ID becomes "\samaccountname".
                        If strUserID = "" Then
                            strUserID = LCase(GetUsersNetBIOSDomain(FQDN) & "\" & adUser.SamAccountName)
                        End If

                        Dim strDepartment As String = ""
                        Dim strOffice As String = ""

                        ' Department and office are read from the raw directory entry because
                        ' UserPrincipal does not expose them.
                        Dim PrincipalRef As DirectoryEntry = TryCast(adUser.GetUnderlyingObject(), DirectoryEntry)
                        If PrincipalRef.Properties.Contains("department") Then
                            strDepartment = PrincipalRef.Properties("department").Value.ToString()
                        End If
                        If PrincipalRef.Properties.Contains("physicalDeliveryOfficeName") Then
                            strOffice = PrincipalRef.Properties("physicalDeliveryOfficeName").Value.ToString()
                        End If

                        ' Enabled is a nullable Boolean. When it has no value, ToString gives an
                        ' empty string, so such accounts are treated as disabled.
                        Dim blnEnabled As Boolean = True
                        If LCase(adUser.Enabled.ToString()) = "true" Then
                            blnEnabled = True
                        Else
                            blnEnabled = False
                        End If

                        If strUserID <> "" Then
                            If QueryIfUserExists(strUserID) Then
                                ' Just Add the exsting User to the Security Group
                                SecurityGroup.AddUserToSecurityGroup(intSecurityGroupID, CStr(Session("SecurityGroupName")), strDisplayName, strUserID)
                            Else
                                If Session("ADSyncAutoAddUsers") = "True" Then
                                    If blnEnabled = True Then
                                        ' Only enabled users use up a license, so disabled
                                        ' accounts are still created as long as the running count
                                        ' is within the limit.
                                        intNumberOfExistingUsers = intNumberOfExistingUsers + 1
                                    End If

                                    ' Only Add users to the database if we have enough licenses left
                                    If intNumberOfLicensedUserAccounts = 0 Or intNumberOfLicensedUserAccounts = -1 Or intNumberOfExistingUsers <= intNumberOfLicensedUserAccounts Then
                                        Passwordstate.User.AddNewUserViaManualADSync(strUserID, strFirstName, strSurname, strEmailAddress, blnEnabled, strDepartment, strOffice, SiteID)

                                        ' Need to add newly created user account to the userAccounts datatable - so subsequent account lookups will find it
                                        userAccounts.Rows.Add(strUserID, strFirstName, strSurname, strEmailAddress, Common.GetCurrentDateTime(), Common.GetCurrentDateTime(), blnEnabled, Nothing, Nothing)
                                        ' Marks the appended row as unchanged. The table is only
                                        ' read from here on, never saved back.
                                        userAccounts.AcceptChanges()

                                        ' Update Security Group
                                        SecurityGroup.AddUserToSecurityGroup(intSecurityGroupID, CStr(Session("SecurityGroupName")), strDisplayName, strUserID)

                                        ' Add if necessary
                                        If Current.Session("AddPrivatePasswordList") = True Then
                                            PasswordList.AddPasswordListNewUser(True, strFirstName, strSurname, LCase(strUserID))
                                        End If

                                        ' Add if necessary
                                        If Current.Session("AddSharedPasswordList") = True Then
                                            PasswordList.AddPasswordListNewUser(False, strFirstName, strSurname, LCase(strUserID))
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Same cycle guard as in CountNumberOfRequiredLicenses. SaveSecurityGroup
                    ' empties this table before each group it imports.
                    SecurityGroupProcessed.Rows.Add(ObjectSID)


                    ' The child's SID is checked against the visited set. This stops the cycle
                    ' where a nested group contains an ancestor already being expanded.
                    If Common.QueryValueExistsInDataTable(SecurityGroupProcessed, "ObjectSID", p.Sid.Value) Then
                        ' We have already processed this particular group, so skip processing
                    Else
                        ' The nested group may live in another domain, so its FQDN is taken from
                        ' its DN before recursing.
                        FQDN = Passwordstate.ActiveDirectory.GetDomainFQDN(p.DistinguishedName)
                        QuerySecurityGroupMembership(intSecurityGroupID, p.Name, FQDN, p.Sid.Value, SiteID)
                    End If

                End If
            Next
            members.Dispose()
            group.Dispose()
        End If

        ctx.Dispose()
        myDataTable.Dispose()

    End Sub


    ''' <summary>
    ''' Returns the NetBIOS name stored for an FQDN in ADDomains, or an empty string when there is
    ''' no row. If several rows match, the last one read wins.
    ''' </summary>
    Function GetUsersNetBIOSDomain(ByVal FQDN As String) As String
        Dim strNetBIOSDomain As String = ""
        Dim strQueryString As String = ""
        Try
            ' Connect to the DB and find out if there is a record there for the FQDN
            Dim myAccessConnection As New OleDbConnection("Provider=SQLNCLI11;" & System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
            myAccessConnection.Open()

            strQueryString = "SELECT * FROM [ADDomains] WHERE (FQDN = ?)"

            Dim myCommand As OleDbCommand
            myCommand = New OleDbCommand(strQueryString, myAccessConnection)
            myCommand.Parameters.AddWithValue("@FQDN", FQDN)
            Dim reader As OleDbDataReader = myCommand.ExecuteReader()

            ' Read all relevant details to variables
            If reader.HasRows Then
                While reader.Read()
                    strNetBIOSDomain = reader("ADDomainNetBIOS").ToString
                End While
            End If

            reader.Dispose()
            myCommand.Dispose()
            myAccessConnection.Dispose()

        Catch ex As Exception
            ' Database failures go to the same AD error page as search failures, using the values
            ' from the currently selected domain.
            Current.Response.Redirect("/error/aderror.aspx?FQDN=" & Current.Server.UrlEncode(ADDomainComboBox.SelectedItem.Text) & "&netbiosname=" & Current.Server.UrlEncode(ADDomainComboBox.SelectedValue) & "&LDAPQueryString=" & Current.Server.UrlEncode(ADDomainLDAP.Text))
        End Try

        'Return Results
        Return strNetBIOSDomain
    End Function


    ''' <summary>
    ''' Case-insensitive linear scan of userAccounts. Users created earlier in the same request
    ''' count, because they are appended to the table as they are made.
    ''' </summary>
    Function QueryIfUserExists(ByVal UserID As String) As Boolean
        Dim bFound As Boolean = False

        ' Get rows with UserID that matches the one passed in.
        Dim matches = From myRow In userAccounts.AsEnumerable _
                      Where myRow.Field(Of String)("UserID").ToLower = UserID.ToLower

        ' If any matched rows are found then return true
        For Each row In matches
            bFound = True
        Next

        Return bFound
    End Function


    ''' <summary>
    ''' Looks up the ID of a group just added by SaveSecurityGroup, by name and NetBIOS domain.
    ''' </summary>
    Function QueryNewADSecurityGroupID(ByVal strSecurityGroupName As String, ByVal strADDomainNetBIOS As String) As Integer
        Return SecurityGroup.QueryNewADSecurityGroupID(strSecurityGroupName, strADDomainNetBIOS)
    End Function


    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        SaveSecurityGroup("Save")
    End Sub


    Protected Sub SaveAddButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveAddButton.Click
        SaveSecurityGroup("SaveAdd")
    End Sub


    ''' <summary>
    ''' Imports each selected group in turn. It skips groups already stored, counts the licenses
    ''' needed for site "0", stores the group, fetches its new ID, then imports its members. Button
    ''' decides where to go once all groups are done.
    ''' </summary>
    Sub SaveSecurityGroup(ByVal Button As String)
        Dim strSiteID As String = ADDomainComboBox.SelectedItem.Attributes("SiteID")
        Dim blnSufficientLicenses As Boolean = False

        For i As Integer = 0 To SecurityGroupListBox.SelectedItems.Count - 1
            blnSufficientLicenses = False

            ' Check to see if Security Group already exists, if it does, skip importing it.
            If SecurityGroup.QueryIfSecurityGroupExists(SecurityGroupListBox.SelectedItems(i).Text, ADDomainComboBox.SelectedValue) Then
                Continue For
            End If

            ' CountNumberOfRequiredLicenses only adds to this total, so it must start at 0 for
            ' each group. The cycle guards start empty for each group too, so a nested group that an
            ' earlier group also holds is followed again for this one.
            Session("TotalNumberOfAccountsToAdd") = 0
            SecurityGroupLicenseCountDataTable.Rows.Clear()
            SecurityGroupProcessed.Rows.Clear()
            Session("SecurityGroupName") = SecurityGroupListBox.SelectedItems(i).Text

            ' Don't want to do this process if site is external
            If strSiteID = "0" Then
                ' Need to call this functions first, so we can populate this session variable
                CountNumberOfRequiredLicenses(Session("SecurityGroupName"), ADDomainComboBox.SelectedValue, ADDomainComboBox.SelectedItem.Text, SecurityGroupListBox.SelectedItems(i).Value)

                ' Check to see if we have enough licenses to import Users into the Security Group
                blnSufficientLicenses = License.CheckLicenseCountForCSVImport(Session("TotalNumberOfAccountsToAdd"))
            Else
                ' site is a remote site, so no need to test if we have enough licenses or not.
                blnSufficientLicenses = True
            End If

            ' A description typed by the user applies to every selected group. Otherwise each
            ' group keeps the description it had in the directory.
            Dim tmpDescription As String = ""
            If Description.Text = "" Then
                tmpDescription = SecurityGroupListBox.SelectedItems(i).Attributes("Description")
            Else
                tmpDescription = Description.Text
            End If

            ' First add the details to the Security Database
            SecurityGroup.AddSecurityGroup(Session("SecurityGroupName"), SecurityGroupListBox.SelectedItems(i).Value, tmpDescription, True, ADDomainComboBox.SelectedValue, Common.GetCurrentDateTime, strSiteID)

            ' Query new Security Group ID
            Session("SecurityGroupID") = QueryNewADSecurityGroupID(Session("SecurityGroupName"), ADDomainComboBox.SelectedValue)

            ' Next Query for all the Users that need to be added to the Database
            QuerySecurityGroupMembership(Session("SecurityGroupID"), Session("SecurityGroupName"), ADDomainComboBox.SelectedItem.Text, SecurityGroupListBox.SelectedItems(i).Value, strSiteID)

            Session("TotalNumberOfAccountsToAdd") = 0
            Session("SecurityGroupName") = ""

            ' Need to reset the session timeout here, as it Sometimes can take a while to do the processing above and the session might time out
            Current.Session.Timeout = CInt(Current.Session("InactivityTimeout"))

            ' Display javascript message to inform users that we did not have enough license
            If blnSufficientLicenses = False Then
                Dim strScriptOutput As String = "insufficientLicenses('" & Session("SecurityGroupName") & "');"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "RunJavascript", strScriptOutput, True)
            End If

        Next


        ' "Save" returns to the group list. "SaveAdd" reloads a fresh copy of this page for
        ' another import.
        If Button = "Save" Then
            Response.Redirect("default.aspx")
        Else
            Response.Redirect("addadsg.aspx")
        End If

    End Sub


    ''' <summary>
    ''' Switching domains reloads the privileged credentials for that domain and replaces the LDAP
    ''' path, so the next search binds to the new domain.
    ''' </summary>
    Protected Sub ADDomainComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As RadComboBoxSelectedIndexChangedEventArgs) Handles ADDomainComboBox.SelectedIndexChanged
        QueryPrivilegedAccountCredentials(ADDomainComboBox.SelectedItem.Attributes("PAReadID"))
        ADDomainLDAP.Text = ADDomainComboBox.SelectedItem.Attributes("ADDomainLDAP")
    End Sub

End Class
