Imports Passwordstate
Imports Passwordstate.EmailTemplate

''' <summary>
''' The list of email templates, each linked to its edit page, for users holding the PS Email
''' Templates security admin role.
''' </summary>
Public Class admin_emailtemplates_default
    Inherits System.Web.UI.Page

    Protected WithEvents TemplatesRepeater As Global.System.Web.UI.WebControls.Repeater

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

		Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

		If Not SecurityAdmin.QueryIfSecurityAdminRole("PS Email Templates") Then Response.Redirect("/error/nonsecurityadmin.aspx", True)

		TemplatesRepeater.DataSource = QueryEmailTemplates()
		TemplatesRepeater.DataBind()

	End Sub

End Class
