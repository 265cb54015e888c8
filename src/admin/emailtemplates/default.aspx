<%@ Page Language="VB" AutoEventWireup="false" Inherits="admin_emailtemplates_default" CodeBehind="default.aspx.vb" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head>
    <link href="/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
    <title>Email Templates</title>
</head>
<body>
    <div class="paddingContainer">
        <div class="title">Email Templates</div>
        <div class="line" style="width: 230px;"></div>
        <asp:Repeater ID="TemplatesRepeater" runat="server">
            <ItemTemplate><p><%# HttpUtility.HtmlEncode(Eval("Category")) %> : <a href="edit.aspx?EmailTemplateID=<%# Eval("EmailTemplateID") %>"><%# HttpUtility.HtmlEncode(Eval("EmailSubject")) %></a></p></ItemTemplate>
        </asp:Repeater>
    </div>
</body>
</html>
