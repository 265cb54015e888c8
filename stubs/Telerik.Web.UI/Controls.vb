' Stand-in for the commercial Telerik.Web.UI control suite: only what the project's pages use.
' Postbacks are whole-page; RadEditor is a textarea of HTML source whose body is posted
' URI-encoded, as the real editor encodes it, so that it passes request validation.

Public Class RadScriptManager
    Inherits Control
    Public Property AsyncPostBackTimeout As Integer
End Class

<ParseChildren(True)>
Public Class RadAjaxManager
    Inherits Control
    Public Property AsyncPostBackTimeout As Integer
    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)
End Class

Public Class AjaxSetting
    Public Property AjaxControlID As String
    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
End Class

Public Class AjaxUpdatedControl
    Public Property ControlID As String
    Public Property UpdatePanelRenderMode As String
End Class

Public Class RadAjaxPanel
    Inherits Panel
End Class

Public Class EditorCssFile
    Public Property Value As String
End Class

Public Class RadEditor
    Inherits WebControl
    Implements IPostBackDataHandler

    Public Property Content As String = ""
    ''' <summary>
    ''' Skin, ToolbarMode, NewLineMode, StripFormattingOptions and CssFiles are stored but never
    ''' read in this stub. Telerik's editor applies them as its skin, toolbar layout, Enter-key line
    ''' breaks, paste filtering and content stylesheets.
    ''' </summary>
    Public Property Skin As String
    Public Property ToolbarMode As String
    Public Property NewLineMode As String
    Public Property StripFormattingOptions As String
    Public Property ToolsFile As String
    Public Property OnClientCommandExecuting As String
    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property CssFiles As New List(Of EditorCssFile)

    ' A choice from a dropdown tool goes to the page's OnClientCommandExecuting handler with an
    ' editor whose pasteHtml writes at the caret, and the command's name and value.
    Protected Overrides Sub OnPreRender(e As EventArgs)
        Page.ClientScript.RegisterClientScriptBlock(GetType(RadEditor), "command",
            "function RadEditorCommand(t, handler, select) {" &
            " var editor = { pasteHtml: function (h) { t.setRangeText(h, t.selectionStart, t.selectionEnd, 'end'); t.oninput(); } };" &
            " var args = { get_name: function () { return select.options[0].text; }, get_value: function () { return select.value; }, set_cancel: function () { } };" &
            " if (handler) window[handler](editor, args); select.selectedIndex = 0; }", True)
    End Sub

    Protected Overrides Sub Render(w As HtmlTextWriter)
        Dim enc = Function(s As String) HttpUtility.HtmlAttributeEncode(s)
        If ToolsFile <> "" Then
            Dim tools As New XmlDocument
            tools.Load(Page.MapPath(ToolsFile))
            ' Only dropdown tools from the tools file are drawn, whereas Telerik's editor also
            ' draws the file's other tools as toolbar buttons.
            For Each tool As XmlElement In tools.SelectNodes("//tool[@type='dropdown']")
                w.Write("<select onchange=""RadEditorCommand(document.getElementById('{0}'), '{1}', this)""><option>{2}</option>", ClientID, enc(OnClientCommandExecuting), enc(tool.GetAttribute("name")))
                For Each item As XmlElement In tool.SelectNodes("item")
                    w.Write("<option value=""{0}"">{1}</option>", enc(item.GetAttribute("value")), enc(item.GetAttribute("name")))
                Next
                w.Write("</select><br />")
            Next
        End If
        w.Write("<textarea id=""{0}"" style=""width:{1};height:{2}"" oninput=""this.nextSibling.value = encodeURIComponent(this.value)"">{3}</textarea>", ClientID, Width, Height, HttpUtility.HtmlEncode(Content))
        w.Write("<input type=""hidden"" name=""{0}"" value=""{1}"" />", UniqueID, Uri.EscapeDataString(Content))
    End Sub

    Public Function LoadPostData(key As String, values As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        Content = Uri.UnescapeDataString(values(key))
        Return False
    End Function

    Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub
End Class
