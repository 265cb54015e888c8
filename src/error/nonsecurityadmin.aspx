<%@ Page Language="VB" %>
<!DOCTYPE html>
<html>
<head><title>Access denied</title></head>
<body><p>You do not hold the security administrator role needed for this page.</p></body>
</html>
