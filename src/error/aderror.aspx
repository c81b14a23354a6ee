<%@ Page Language="VB" %>
<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head><title>Active Directory Error</title></head>
<body>
    <h3>Active Directory Error</h3>
    <p>The Active Directory domain could not be queried. Check its read credentials and the LDAP query string.</p>
    <p>FQDN: <%= Server.HtmlEncode(Request.QueryString("FQDN")) %><br />
    NetBIOS Name: <%= Server.HtmlEncode(Request.QueryString("netbiosname")) %><br />
    LDAP Query String: <%= Server.HtmlEncode(Request.QueryString("LDAPQueryString")) %></p>
    <p><a href="/admin/securitygroups/addadsg.aspx">Back to Add Active Directory Security Group</a></p>
</body>
</html>
