<%@ Page Language="C#" AutoEventWireup="false" Inherits="admin_powershellscripts_resets_add" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Add Password Reset Script</title>
    <asp:Literal ID="litHead" runat="server" />
</head>
<body>
    <form id="form1" runat="server">
        <telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
        <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
        <telerik:RadAjaxPanel ID="MainPanel" runat="server">
            <asp:Image ID="Image2" runat="server" AlternateText="Add Password Reset Script" />
            <telerik:RadTabStrip ID="RadTabStrip1" runat="server">Script Details</telerik:RadTabStrip>
            <telerik:RadMultiPage ID="RadMultiPage1" runat="server">
                <telerik:RadPageView ID="ScriptPage" runat="server">
                    <p><asp:Label ID="Label1" runat="server" AssociatedControlID="ScriptName" Text="Script Name:" />
                        <asp:TextBox ID="ScriptName" runat="server" MaxLength="255" /></p>
                    <p><asp:Label ID="Label3" runat="server" AssociatedControlID="ScriptDescription" Text="Description:" />
                        <asp:TextBox ID="ScriptDescription" runat="server" MaxLength="1000" /></p>
                    <p><asp:Label ID="Label2" runat="server" AssociatedControlID="Scripts" Text="Copy From:" />
                        <telerik:RadComboBox ID="Scripts" runat="server" AutoPostBack="true" /></p>
                    <div id="ChilkatAlert" runat="server" visible="false">This script connects over SSH with the Chilkat .NET component, which must be installed on the web server.</div>
                    <div id="TemplateAlert" runat="server" visible="false">This is a template: edit its commands for your host before you use it.</div>
                </telerik:RadPageView>
            </telerik:RadMultiPage>
            <asp:LinkButton ID="SaveButton" runat="server" CssClass="stLink2" Text="Save" />
            <asp:LinkButton ID="CancelButton" runat="server" CssClass="stLink2" Text="Cancel" CausesValidation="false" />
        </telerik:RadAjaxPanel>
        <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="ScriptName" ErrorMessage="Please enter a Script Name." Display="None" />
        <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="ScriptDescription" ErrorMessage="Please enter a Description." Display="None" />
        <asp:ValidationSummary ID="ValidationSummary1" runat="server" />
    </form>
</body>
</html>
