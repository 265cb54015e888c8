<%@ Page Language="VB" %>
<%-- Stand-in for the program's sign-in, which is not rebuilt: a user name and no password. It puts
     the user's row and the system settings row into the session under the names that the pages
     read, then returns to ReturnUrl. ./start serves it at /login.aspx. --%>
<script runat="server">
	Sub SignIn(ByVal sender As Object, ByVal e As EventArgs)
		Dim dt As System.Data.DataTable = Passwordstate.Common.ReturnDataTable("SELECT * FROM UserAccounts, SystemSettings WHERE UserName = @p0", UserName.Text)
		If dt.Rows.Count = 0 Then
			Message.Text = "Unknown user name."
		Else
			For Each c As System.Data.DataColumn In dt.Columns
				Session(c.ColumnName) = dt.Rows(0)(c)
			Next
			Response.Redirect(If(Request.QueryString("ReturnUrl"), "/admin/emailtemplates/default.aspx"))
		End If
	End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
	<form id="form1" runat="server">
		User name: <asp:TextBox ID="UserName" runat="server" />
		<asp:Button ID="SignInButton" Text="Sign in" OnClick="SignIn" runat="server" />
		<asp:Label ID="Message" runat="server" />
	</form>
</body>
</html>
