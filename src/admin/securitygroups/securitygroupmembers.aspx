<%@ Page Language="VB" %>
<%@ Import Namespace="System.DirectoryServices.AccountManagement" %>
<%-- The members of the security group given by its ObjectSID and FQDN, read with the session's read credentials: addadsg.aspx's view button opens it. --%>
<%  If Session("PrivilegedAccountUserName") Is Nothing Then Response.Redirect("addadsg.aspx")%>
<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
    <title>Security Group Members</title>
</head>
<body>
    <div class="paddingContainer">
    <div class="title">Security Group Members</div>
    <div class="line"></div>
    <ul>
<%
    Dim ctx As New PrincipalContext(ContextType.Domain, Request("FQDN"), Session("PrivilegedAccountUserName").ToString(), Session("PrivilegedAccountPassword").ToString())
    Dim group As GroupPrincipal = GroupPrincipal.FindByIdentity(ctx, Request("ObjectSID"))
    If group IsNot Nothing Then
        For Each p As Principal In group.GetMembers
            Response.Write("<li>" & Server.HtmlEncode(p.Name) & "</li>")
        Next
    End If
%>
    </ul>
    </div>
</body>
</html>
