Namespace Passwordstate

	''' <summary>
	''' The security administrator roles that users hold.
	''' </summary>
	Public Class SecurityAdmin

		''' <summary>
		''' Does the signed-in user hold the named security administrator role?
		''' </summary>
		Public Shared Function QueryIfSecurityAdminRole(ByVal strRole As String) As Boolean
			Return Common.ReturnDataTable("SELECT 1 FROM SecurityAdminRoles WHERE UserID = @p0 AND Role = @p1", HttpContext.Current.Session("UserID"), strRole).Rows.Count > 0
		End Function

	End Class

End Namespace
