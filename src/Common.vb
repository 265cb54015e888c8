Namespace Passwordstate

	''' <summary>
	''' Session, styling, data and debug log helpers shared by the pages.
	''' </summary>
	Public Class Common

		''' <summary>
		''' Sends a visitor with no signed-in user to the sign-in page, which returns to this page.
		''' </summary>
		Public Shared Sub QuerySessionStatus(ByVal strPage As String)
			If HttpContext.Current.Session("UserID") Is Nothing Then
				HttpContext.Current.Response.Redirect("/login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(strPage & HttpContext.Current.Request.Url.Query), True)
			End If
		End Sub

		Public Shared Function ReturnCSSStyling() As String
			Return "<style type=""text/css"">body { font-family: Arial, Helvetica, sans-serif; font-size: 12px; }</style>"
		End Function

		Public Shared Sub AddDebugInfoData(ByVal strCategory As String, ByVal strDetails As String, ByVal strSeverity As String)
			ReturnDataTable("INSERT INTO DebugInfo (Category, Details, Severity) VALUES (@p0, @p1, @p2)", strCategory, strDetails, strSeverity)
		End Sub

		''' <summary>
		''' Runs one SQL statement, its values passed as the parameters @p0, @p1, ..., and returns the rows it gives.
		''' </summary>
		Public Shared Function ReturnDataTable(ByVal strSQL As String, ByVal ParamArray values() As Object) As DataTable
			Dim dt As New DataTable
			Using da As New Npgsql.NpgsqlDataAdapter(strSQL, System.Configuration.ConfigurationManager.ConnectionStrings("Database").ConnectionString)
				For i As Integer = 0 To values.Length - 1
					da.SelectCommand.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
				Next
				da.Fill(dt)
			End Using
			Return dt
		End Function

	End Class

End Namespace
