<%@ Page Language="VB" %>
<!DOCTYPE html>
<html>
<head><title>Record not found</title></head>
<body><p>The record you asked for could not be found.</p></body>
</html>
