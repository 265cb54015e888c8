Namespace Passwordstate

	''' <summary>
	''' Reads and stores the email templates.
	''' </summary>
	Public Class EmailTemplate

		Public Shared Function QueryEmailTemplates() As DataTable
			Return Common.ReturnDataTable("SELECT EmailTemplateID, Category, EmailSubject FROM EmailTemplates ORDER BY Category")
		End Function

		''' <summary>
		''' The template's row, or no row for an unknown or non-numeric ID.
		''' </summary>
		Public Shared Function QueryEmailTemplate(ByVal strEmailTemplateID As String) As DataTable
			Return Common.ReturnDataTable("SELECT Category, EmailSubject, EmailBody, GenericMailboxes FROM EmailTemplates WHERE EmailTemplateID::text = @p0", strEmailTemplateID)
		End Function

		''' <summary>
		''' Stores the subject, body and mailboxes; a template's category is fixed.
		''' </summary>
		Public Shared Sub UpdateEmailTemplate(ByVal intEmailTemplateID As Integer, ByVal strCategory As String, ByVal strEmailSubject As String, ByVal strEmailBody As String, ByVal strGenericMailboxes As String)
			Common.ReturnDataTable("UPDATE EmailTemplates SET EmailSubject = @p1, EmailBody = @p2, GenericMailboxes = @p3 WHERE EmailTemplateID = @p0", intEmailTemplateID, strEmailSubject, strEmailBody, strGenericMailboxes)
		End Sub

	End Class

End Namespace
