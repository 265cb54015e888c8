<%@ Page Language="VB" %>
<!DOCTYPE html>
<html>
<head><title>Field too long</title></head>
<body><p>The field <%: Request.QueryString("fieldname") %> is longer than its limit of <%: Request.QueryString("length") %> characters, so nothing was saved.</p></body>
</html>
