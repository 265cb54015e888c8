''' <summary>
''' The Edit Email Template page through the started site, signed in through the sign-in stand-in.
''' Templates 1 (with a stored script), 2 (a locked category) and 3 (changed by the tests) are seeded.
''' </summary>
Public Class EditPageTests
    ''' <summary>
    ''' The template ID is appended to this. The value "x" gives no row, because QueryEmailTemplate
    ''' compares the ID as text.
    ''' </summary>
    Const EditPage As String = "/admin/emailtemplates/edit.aspx?EmailTemplateID="
    ''' <summary>
    ''' Browser.Sql returns only the first value, so the three columns are joined into one string,
    ''' such as "S|&lt;p&gt;b&lt;/p&gt;|m", and compared at once.
    ''' </summary>
    Const Template3 As String = "SELECT EmailSubject || '|' || EmailBody || '|' || GenericMailboxes FROM EmailTemplates WHERE EmailTemplateID = 3"

    ''' <summary>
    ''' The returned Browser keeps the session cookie, so its later requests are signed in. The
    ''' sign-in response is not checked.
    ''' </summary>
    Private Shared Function SignedIn(userName As String) As Browser
        Dim browser As New Browser
        browser.SignIn(userName)
        Return browser
    End Function

    <Fact>
    Public Sub OpenTemplate_SignsInAndShowsTheTemplateWithItsBodySanitised()
        Dim browser As New Browser
        Dim toSignIn = browser.GetPage(EditPage & "1")
        ' Common.QuerySessionStatus appends the query to the path, and HttpUtility.UrlEncode
        ' writes lowercase hex, giving "%2f" and "%3f" here.
        Assert.Equal("/login.aspx?ReturnUrl=%2fadmin%2femailtemplates%2fedit.aspx%3fEmailTemplateID%3d1", toSignIn.Headers.Location.OriginalString)
        ' Signing in on the page the redirect named sends the browser back to the decoded
        ' ReturnUrl.
        Assert.Equal(EditPage & "1", browser.SignIn("admin", toSignIn.Headers.Location.OriginalString).Headers.Location.OriginalString)

        Dim page = Browser.Text(browser.GetPage(EditPage & "1"))
        Assert.Contains("<span id=""CategoryLabel"">Password Shared</span>", page)
        Assert.Contains("value=""A password has been shared with you""", page)
        Assert.Contains("value=""security@example.com"" name=""GenericMailboxes""", page)
        Assert.Contains("has shared the password [SharedPassword] with you.", page)
        ' Template 1 is seeded with a script, so the script's absence shows it was removed before
        ' display.
        Assert.DoesNotContain("alert(1)", page)
        ' With the seeded mail server and active node nothing is disabled, and Browser.PostBack
        ' would otherwise drop disabled inputs.
        Assert.DoesNotContain("disabled", page)
        ' Insert Variable: the editor's dropdown hands the placeholders to the page's own handler.
        Assert.Matches("<select onchange=""RadEditorCommand\([^""]*'OnClientCommandExecuting', this\)""><option>Insert Variable</option><option value=""\[ToFirstName\]"">", page)
    End Sub

    <Fact>
    Public Sub OpenTemplate_WithoutTheRoleOrForAnUnknownTemplate_GoesToTheErrorPage()
        Assert.Equal("/error/nonsecurityadmin.aspx", SignedIn("user").GetPage(EditPage & "1").Headers.Location.OriginalString)
        Assert.Equal("/error/recordnotfound.aspx", SignedIn("admin").GetPage(EditPage & "x").Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub OpenTemplate_OnAPassiveNodeWithNoMailServerAndALockedCategory_DisablesSaveTestAndMailboxes()
        ' The Finally block restores the shared SystemSettings row even when an assertion fails,
        ' because the other tests need a mail server and an active node.
        Browser.Sql("UPDATE SystemSettings SET MailServer = '', PassiveNode = true")
        Try
            Dim page = Browser.Text(SignedIn("admin").GetPage(EditPage & "2"))
            Assert.Contains("name=""GenericMailboxes"" disabled=""disabled""", page)
            Assert.Matches("<a id=""TestButton"" title=""No email server details [^""]*"" class=""[^""]*stLink2_Disabled"">Test Email</a>", page)
            Assert.Matches("<a id=""SaveButton"" [^>]*class=""[^""]*stLink2_Disabled"">Save</a>", page)
        Finally
            Browser.Sql("UPDATE SystemSettings SET MailServer = '127.0.0.1', PassiveNode = false")
        End Try
    End Sub

    <Fact>
    Public Sub Save_StoresTheTemplateAndReturnsToTheListShowingIt()
        Dim browser = SignedIn("admin")
        ' The GUID keeps the subject unique, so the list check cannot pass on an earlier run's
        ' subject.
        Dim subject = "Saved " & Guid.NewGuid().ToString("N")
        ' The fields are name and value pairs. The body is posted URI-encoded because the editor
        ' decodes it on load, so "<p>Hi [ToFirstName]</p>" is stored.
        Dim saved = browser.PostBack(EditPage & "3", "SaveButton", "EmailSubject", subject, "GenericMailboxes", "team@example.com", "RadEditor1", Uri.EscapeDataString("<p>Hi [ToFirstName]</p>"))
        Assert.Equal("/admin/emailtemplates/default.aspx", saved.Headers.Location.OriginalString)
        Assert.Equal(subject & "|<p>Hi [ToFirstName]</p>|team@example.com", Browser.Sql(Template3))
        Assert.Contains(subject, Browser.Text(browser.GetPage("/admin/emailtemplates/default.aspx")))
    End Sub

    <Fact>
    Public Sub SaveAnOverlongBodyOrCancel_StoresNothing()
        Dim browser = SignedIn("admin")
        Dim before = Browser.Sql(Template3)
        ' "x" needs no escaping, so 8001 characters arrive, one over the limit. The Location keeps
        ' the field name's space unencoded.
        Dim tooLong = browser.PostBack(EditPage & "3", "SaveButton", "EmailSubject", "Too long", "RadEditor1", New String("x"c, 8001)).Headers.Location.OriginalString
        Assert.Equal("/error/fieldlengtherror.aspx?fieldname=Email Body&length=8000", tooLong)
        Assert.Contains("The field Email Body is longer than its limit of 8000 characters", Browser.Text(browser.GetPage(tooLong)))
        ' Cancel posts a changed subject, and 320 shows that neither this post nor the overlong
        ' one changed template 3.
        Assert.Equal("/admin/emailtemplates/default.aspx", browser.PostBack(EditPage & "3", "CancelButton", "EmailSubject", "Cancelled").Headers.Location.OriginalString)
        Assert.Equal(before, Browser.Sql(Template3))
    End Sub

    <Fact>
    Public Sub TestEmail_SendsTheBodyWithItsPlaceholdersReplacedToTheSignedInUser()
        Dim mailbox = Path.Combine(AppContext.BaseDirectory, "../../../../.run/mail/new")
        ' Subtracting the files that existed before lets Single find the one message this test
        ' sends. Single throws if there are none or several.
        Dim before = Directory.GetFiles(mailbox)
        ' %20 and %2C decode to a space and a comma, so "Hi [ToFirstName], [SharedPassword]"
        ' becomes "Hi Alice, Test_Shared Password". OK means the page was returned, not
        ' redirected.
        Assert.Equal(HttpStatusCode.OK, SignedIn("admin").PostBack(EditPage & "1", "TestButton", "RadEditor1", "Hi%20[ToFirstName]%2C%20[SharedPassword]").StatusCode)
        Dim message = File.ReadAllText(Directory.GetFiles(mailbox).Except(before).Single())
        Assert.Contains("To: alice@example.com", message)
        Assert.Contains("Hi Alice, Test_Shared Password", message)
    End Sub

    <Fact>
    Public Sub TestEmail_WhenTheMailServerCannotBeReached_ReturnsThePageAndLogsTheError()
        Const Logged As String = "SELECT count(*) FROM DebugInfo WHERE Severity = 'Error'"
        ' Port 1 makes the send fail. The Finally block puts back 2525, the port the mail test
        ' uses.
        Browser.Sql("UPDATE SystemSettings SET MailServerPort = 1")
        Try
            Dim before = Browser.Sql(Logged)
            Assert.Equal(HttpStatusCode.OK, SignedIn("admin").PostBack(EditPage & "1", "TestButton").StatusCode)
            ' Exactly one new Error row is expected for the failed send.
            Assert.Equal(before + 1, Browser.Sql(Logged))
        Finally
            Browser.Sql("UPDATE SystemSettings SET MailServerPort = 2525")
        End Try
    End Sub
End Class
