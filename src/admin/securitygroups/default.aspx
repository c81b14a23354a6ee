<%@ Page Language="VB" %>
<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
    <title>Security Groups</title>
</head>
<body>
    <div class="paddingContainer">
    <div class="title">Security Groups</div>
    <div class="line"></div>
    <a href="addadsg.aspx">Add Active Directory Security Group</a>
    </div>
</body>
</html>
