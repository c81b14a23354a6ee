Namespace Passwordstate

    Public Class SecurityGroup
        Public Shared Function QueryIfSecurityGroupExists(ByVal SecurityGroupName As String, ByVal ADDomainNetBIOS As String) As Boolean
            ' Name and domain match together: one group name in two domains counts as two groups.
            Return Query("SELECT * FROM [SecurityGroups] WHERE (SecurityGroupName = ?) AND (ADDomainNetBIOS = ?)", SecurityGroupName, ADDomainNetBIOS).Rows.Count > 0
        End Function

        Public Shared Sub AddSecurityGroup(ByVal SecurityGroupName As String, ByVal ObjectSID As String, ByVal Description As String, ByVal ADIntegrated As Boolean, ByVal ADDomainNetBIOS As String, ByVal DateAdded As DateTime, ByVal SiteID As String)
            ' DateAdded comes from the caller, not the database. The generated SecurityGroupID is
            ' read back with QueryNewADSecurityGroupID.
            Execute("INSERT INTO [SecurityGroups] (SecurityGroupName, ObjectSID, Description, ADIntegrated, ADDomainNetBIOS, DateAdded, SiteID) VALUES (?, ?, ?, ?, ?, ?, ?)", SecurityGroupName, ObjectSID, Description, ADIntegrated, ADDomainNetBIOS, DateAdded, SiteID)
        End Sub

        Public Shared Function QueryNewADSecurityGroupID(ByVal SecurityGroupName As String, ByVal ADDomainNetBIOS As String) As Integer
            ' MAX takes the highest ID when the same name and domain were added more than once.
            ' With no such row MAX gives NULL, which CInt cannot convert, so the group must be
            ' added first.
            Return CInt(Query("SELECT MAX(SecurityGroupID) FROM [SecurityGroups] WHERE (SecurityGroupName = ?) AND (ADDomainNetBIOS = ?)", SecurityGroupName, ADDomainNetBIOS).Rows(0)(0))
        End Function

        Public Shared Sub AddUserToSecurityGroup(ByVal SecurityGroupID As Integer, ByVal SecurityGroupName As String, ByVal DisplayName As String, ByVal UserID As String)
            Execute("INSERT INTO [SecurityGroupMembers] (SecurityGroupID, SecurityGroupName, DisplayName, UserID) VALUES (?, ?, ?, ?)", SecurityGroupID, SecurityGroupName, DisplayName, UserID)
        End Sub
    End Class

End Namespace
