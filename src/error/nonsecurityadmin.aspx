<%@ Page Language="VB" %>
<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head><title>Access Denied</title></head>
<body>
    <h3>Access Denied</h3>
    <p>You do not hold the security administrator role that this page needs.</p>
</body>
</html>
