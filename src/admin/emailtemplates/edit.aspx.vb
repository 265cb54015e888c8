Imports System.Web
Imports Passwordstate
Imports Passwordstate.Common
Imports Passwordstate.EmailTemplate

''' <summary>
''' Admin page that loads one email template by the EmailTemplateID query value and lets the user
''' edit its subject, generic mailboxes and HTML body. The user can send a test copy of the current
''' edits to their own address, or save the edits back.
''' </summary>
Public Class admin_emailtemplates_edit
    Inherits System.Web.UI.Page

    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents CategoryLabel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents EmailSubject As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents GenericMailboxes As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents RadEditor1 As Global.Telerik.Web.UI.RadEditor
    Protected WithEvents TestButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents CancelButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents MainPanel As Global.Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents RequiredFieldValidator2 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

	''' <summary>
	''' Everything here runs only on the first request, so on postbacks the values the user typed
	''' into the controls are kept rather than reloaded. It checks the session status, adds CSS,
	''' applies the role check, fills the form, and then disables controls that can't be used.
	''' </summary>
	Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

		If Not Page.IsPostBack Then

			Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

			litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

			' Check to ensure this user is trying to access this site illegally. If so, just redirect them back to the main index screen
			If Not SecurityAdmin.QueryIfSecurityAdminRole("PS Email Templates") Then Response.Redirect("/error/nonsecurityadmin.aspx", True)

			' This must run before the checks below, because they read CategoryLabel.Text, which
			' PopulateFields sets.
			PopulateFields()


			' When no mail server is in the session, the test link is disabled, and clearing
			' OnClientClick also drops any client-side handler.
			If HttpContext.Current.Session("MailServer") = "" Then
				TestButton.Enabled = False
				TestButton.OnClientClick = Nothing
				TestButton.CssClass = "stLink2_Disabled"
				TestButton.ToolTip = "No email server details have been specified on the screen Administration -> Passwordstate Administration -> System Settings"
			End If

			' For these four categories the generic mailbox box is locked, but the text loaded
			' into it is still shown and still passed on save.
			If CategoryLabel.Text = "Self Destruct Message Content" Or CategoryLabel.Text = "Self Destruct Message Email" Or CategoryLabel.Text = "Permalink - Password" Or CategoryLabel.Text = "Permalink - Password List" Then
				GenericMailboxes.Enabled = False
			End If

			' When the session marks this node as passive, saving is blocked the same way as the
			' test link.
			If Session("PassiveNode") = True Then
				SaveButton.Enabled = False
				SaveButton.OnClientClick = Nothing
				SaveButton.CssClass = "stLink2_Disabled"
			End If

		End If

	End Sub

	''' <summary>
	''' Copies the template row into the controls. If several rows come back, the last row's values
	''' win. With zero rows, the page and method name are stored in FunctionCall for the error page,
	''' and the user is redirected.
	''' </summary>
	Sub PopulateFields()

		' The ID is lowercased for the lookup, while SaveButton_Click converts the same query
		' value with CInt.
		Dim dt As DataTable = QueryEmailTemplate(LCase(Request.QueryString("EmailTemplateID")))

		If dt.Rows.Count = 0 Then
			HttpContext.Current.Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & System.Reflection.MethodBase.GetCurrentMethod().Name
			' Passing False lets the method continue, so dt is still disposed below.
			Response.Redirect("/error/recordnotfound.aspx", False)
		Else
			For Each row As DataRow In dt.Rows
				CategoryLabel.Text = row("Category").ToString()
				EmailSubject.Text = row("EmailSubject").ToString()
				GenericMailboxes.Text = row("GenericMailboxes").ToString()

				' Need to sanitise the input, even though it's from the DB!
				Dim sanitiser As Ganss.XSS.HtmlSanitizer = New Ganss.XSS.HtmlSanitizer()
				' Markup the sanitizer removes never reaches the editor, so a later save stores
				' the sanitized body.
				RadEditor1.Content = sanitiser.Sanitize(row("EmailBody").ToString())

			Next
		End If

		dt.Dispose()

	End Sub


	''' <summary>
	''' Builds the test message from the editor's current, unsaved content. Placeholders are filled
	''' from the signed-in user's session values or fixed Test_ strings, and the message is sent
	''' from and to that user. Replace is case-sensitive here, so "[siteurl]" would stay as typed.
	''' </summary>
	Protected Sub TestButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TestButton.Click

		Dim body As String = RadEditor1.Content
		Dim strFromAddress As String
		Dim SiteURL As String = ""

		' The sender comes out as "First Last <user@host>".
		strFromAddress = Session("FirstName") & " " & Session("Surname") & " <" & Session("EmailAddress") & ">"
		' [SiteURL] becomes a link whose href and visible text are both the session SiteURL.
		SiteURL = "<a href='" & HttpContext.Current.Session("SiteURL") & "'>" & HttpContext.Current.Session("SiteURL") & "</a>"

		body = Replace(body, "[ToFirstName]", Session("FirstName"))
		body = Replace(body, "[FromFirstName]", Session("FirstName"))
		body = Replace(body, "[FromSurname]", Session("Surname"))
		body = Replace(body, "[SiteURL]", SiteURL)

		' Sample values show where ownership and sharing details will appear in a real message.
		body = Replace(body, "[FirstNameOwnership]", "Test_FirstName")
		body = Replace(body, "[SurnameOwnership]", "Test_Surname")
		body = Replace(body, "[SharedPasswordList]", "Test_Shared Password List")
		body = Replace(body, "[SharedPassword]", "Test_Shared Password")

		body = Replace(body, "[FirstNameOwnership]", "Test_FirstName")

		SendEmail(EmailSubject.Text, strFromAddress, Session("EmailAddress"), body)

	End Sub


	''' <summary>
	''' Configures an SmtpClient from the session (host, port, TLS and optional credentials) and
	''' sends one HTML message. Every exception is caught here, so callers never see a failed send;
	''' the error and stack trace go to the session and to AddDebugInfoData.
	''' </summary>
	Shared Sub SendEmail(ByVal strSubject As String, ByVal strFromAddress As String, ByVal strToAddress As String, ByVal strBody As String)

		Dim RedirectURL As String = ""
		Dim mailClient As System.Net.Mail.SmtpClient = Nothing
		Dim mailMsg As System.Net.Mail.MailMessage = Nothing

		Try
			mailClient = New System.Net.Mail.SmtpClient
			' The timeout is in milliseconds, so 300000 is five minutes.
			mailClient.Timeout = 300000
			mailClient.Host = HttpContext.Current.Session("MailServer")
			mailClient.Port = HttpContext.Current.Session("MailServerPort")

			If HttpContext.Current.Session("MailTLS") = "True" Then
				mailClient.EnableSsl = True
			End If

			' Explicit credentials are used only when MB_SendViaMB is exactly the string "True".
			If HttpContext.Current.Session("MB_SendViaMB") = "True" Then
				mailClient.UseDefaultCredentials = False
				If HttpContext.Current.Session("MB_DomainName").ToString() <> "" Then
					mailClient.Credentials = New System.Net.NetworkCredential((HttpContext.Current.Session("MB_DomainName").ToString() & "\" & HttpContext.Current.Session("MB_UserName").ToString()), HttpContext.Current.Session("MB_Password").ToString())
				Else
					mailClient.Credentials = New System.Net.NetworkCredential(HttpContext.Current.Session("MB_UserName").ToString(), HttpContext.Current.Session("MB_Password").ToString())
				End If
			End If

			mailClient.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network

			' Build the MailMessage
			mailMsg = New System.Net.Mail.MailMessage
			mailMsg.To.Clear()

			mailMsg.IsBodyHtml = True
			mailMsg.To.Add(New System.Net.Mail.MailAddress(strToAddress))
			mailMsg.From = New System.Net.Mail.MailAddress(strFromAddress)
			mailMsg.Subject = strSubject
			mailMsg.Body = strBody

			' Send it...
			mailClient.Send(mailMsg)

		Catch ex As Exception
			' Only an exception whose message is exactly "RedirectException" triggers a redirect;
			' any other error is recorded.
			If ex.Message = "RedirectException" Then
				HttpContext.Current.Response.Redirect(RedirectURL, True)
			Else
				HttpContext.Current.Session("ErrorCode") = ex.Message
				HttpContext.Current.Session("stacktrace") = ex.StackTrace
				AddDebugInfoData("General Error", "Error Code = " & ex.Message & ", StackTrace = " & ex.StackTrace, "Error")
			End If
		Finally
			' Clean up, also when the send fails
			If mailMsg IsNot Nothing Then mailMsg.Dispose()
			If mailClient IsNot Nothing Then mailClient.Dispose()
		End Try

	End Sub

	''' <summary>
	''' Returns to the template list without saving.
	''' </summary>
	Protected Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click
		Response.Redirect("default.aspx")
	End Sub


	Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click

		' Content of 8000 characters or fewer is saved. Anything longer sends the user to the
		' length error page with the field name and limit, and nothing is stored.
		If RadEditor1.Content.Length > 8000 Then
			Response.Redirect("/error/fieldlengtherror.aspx?fieldname=Email Body&length=8000")
		Else
			' The category is passed back unchanged from the label. CInt throws if the query ID is
			' not numeric.
			UpdateEmailTemplate(CInt(Request.QueryString("EmailTemplateID")), CategoryLabel.Text, EmailSubject.Text, RadEditor1.Content, GenericMailboxes.Text)
			Response.Redirect("default.aspx")
		End If

	End Sub

End Class
