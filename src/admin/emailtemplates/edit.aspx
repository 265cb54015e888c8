<%@ Page Language="VB" AutoEventWireup="false" Inherits="admin_emailtemplates_edit" ViewStateEncryptionMode="Always" CodeBehind="edit.aspx.vb" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
<script type="text/javascript" src="/App_JScript/jquery-1.9.1.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8000.min.js"></script>
    <title></title><asp:Literal ID="litHead" runat="server"></asp:Literal></head>
<body>
    <form id="form1" runat="server">
     <telerik:RadScriptManager ID="RadScriptManager1" runat="server" AsyncPostBackTimeout="3600">
    </telerik:RadScriptManager>
    <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" AsyncPostBackTimeout="3600">
        <AjaxSettings>
            <telerik:AjaxSetting AjaxControlID="TestButton">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="TestButton" UpdatePanelRenderMode="Inline" />
                </UpdatedControls>
            </telerik:AjaxSetting>
        </AjaxSettings>
    </telerik:RadAjaxManager>
    <div id="outerPageContainer" class="outerPageContainer">
        <telerik:RadAjaxPanel ID="MainPanel" runat="server" Width="100%" Height="100%" CssClass="mainPanel">
        <div id="innerPageContainer" class="innerPageContainer" style="overflow: visible;">
            <div id="paddingContainer" class="paddingContainer">
         <div class="title"><asp:Image ID="Image2" runat="server" ImageUrl="~/images/black-email-templates-16.png" ImageAlign="Baseline" />&nbsp;Edit Email Template</div> 
    <div class="line" style="width: 230px;"></div>  
    <div id="Div1" class="innerPageContainer" style="overflow: hidden;">
        <table cellpadding="0" cellspacing="0">
             <tr>
                <td>To edit the selected Email Template, please fill in the details below.<br /><br />
                </td>
            </tr>
            <tr>
                <td>
                <table>
                <tr><td>
                <table cellpadding="0" cellspacing="0">
                         <tr>
                            <td style="height: 25px; width: 140px;"><asp:Label ID="Label1" runat="server" Text="Category :" Font-Bold="true"></asp:Label>
                            </td>
                            <td style="height: 25px;"><asp:Label ID="CategoryLabel" runat="server"></asp:Label>
                            </td>
                        </tr>
                        <tr>
                            <td style="height: 25px; width: 140px;"><asp:Label ID="Label3" runat="server" Text="Subject :" Font-Bold="true"></asp:Label><span class="requiredField">*</span>
                            </td>
                            <td style="height: 25px;"><asp:TextBox ID="EmailSubject" Width="605px" MaxLength="100" runat="server"></asp:TextBox>
                            </td>
                        </tr>
                        <tr>
                            <td style="height: 25px; width: 140px;"><asp:Label ID="Label2" runat="server" Text="Also Send Emails To :" Font-Bold="true"></asp:Label>
                            </td>
                            <td style="height: 25px;">
                                <asp:TextBox ID="GenericMailboxes" Width="605px" runat="server"></asp:TextBox>
                            </td>
                        </tr>
                        <tr>
                            <td style="height: 25px; width: 140px;">
                            </td>
                            <td style="height: 25px;">
                                Emails can also be sent to generic email addresses by specifying them here, separated by semicolons.
                            </td>
                        </tr>
                    </table>
                </td>
                    <td>
                        &nbsp;</td>
                    <td>
                        &nbsp;</td>
                </tr>
                </table>
                </td>
            </tr>
        </table>

        <telerik:RadEditor ID="RadEditor1" runat="server" 
            Skin="Metro" Width="750px" Height="400px" ToolbarMode="RibbonBar" 
            NewLineMode="Br" ToolsFile="~/App_Data/RadEditorToolbar.xml" 
            OnClientCommandExecuting="OnClientCommandExecuting" 
            StripFormattingOptions="MSWordRemoveAll">
            <CssFiles>
                <telerik:EditorCssFile Value="~/App_Themes/EditorContentArea.css"></telerik:EditorCssFile>
            </CssFiles>
        </telerik:RadEditor>

        <div style="width: 752px; text-align: right; padding-top: 7px;">
            <asp:LinkButton ID="TestButton" CssClass="stLink2" ToolTip="Send a test email to yourself" OnClientClick="displayPopupMessage('Test email successfully sent.');" runat="server">Test Email</asp:LinkButton>
            <asp:LinkButton ID="SaveButton" CssClass="stLink2" ToolTip="Save and return to the previous page" runat="server">Save</asp:LinkButton>
            <asp:LinkButton ID="CancelButton" CssClass="stLink2" CausesValidation="false" runat="server">Cancel</asp:LinkButton>
        </div>
         <br />
        </div>
        </div>
            </div>
        </telerik:RadAjaxPanel>
        
        <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="EmailSubject" Display="None" ErrorMessage="Subject is a required field"></asp:RequiredFieldValidator>
        <asp:ValidationSummary ID="ValidationSummary1" runat="server" Height="67px" ShowMessageBox="True"
            ShowSummary="False" />

         
        </div>

         <script type="text/javascript">
            //<![CDATA[


             function OnClientCommandExecuting(editor, args) {
                 var name = args.get_name(); //The command name
                 var val = args.get_value(); //The tool that initiated the command

                 if (name == "Insert Variable") {
                     editor.pasteHtml(val);
                     //Cancel the further execution of the command
                     args.set_cancel(true);
                 }
             }
            //]]>
    </script>
    </form>
</body>
</html>
