<%@ Page Language="VB" %>
<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head><title>No Active Directory Domain</title></head>
<body>
    <h3>No Active Directory Domain</h3>
    <p>No Active Directory domain has been added yet. Add a domain before importing Security Groups.</p>
    <p><a href="/admin/securitygroups/default.aspx">Back to Security Groups</a></p>
</body>
</html>
