' Builds an admin page for adding a password reset script. On first load, Page_Load checks the
' session and the security admin role, then QueryScripts fills the Scripts combo box with the
' stored scripts plus three fixed entries. Those entries carry the values 0, -1 and -2, which mark
' the blank choice and the two SSH templates. Scripts_SelectedIndexChanged shows or hides two
' alerts based on the selected item's text. SaveButton_Click uses the selected value to choose
' between the template call and the regular add call, then returns to the list page.
Imports System.Data
Imports Telerik.Web.UI
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Passwordstate

Partial Class admin_powershellscripts_resets_add
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' All setup runs only on the first request; postbacks keep the control state, so the combo
        ' box is filled once.
        If Not Page.IsPostBack Then

            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            If Not (SecurityAdmin.QueryIfSecurityAdminRole("PS PowerShell Scripts")) Then
                ' Passing True ends the response, so a user without the role never reaches the
                ' script list.
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            QueryScripts()

            ScriptName.Focus()

            ' On a passive node the save button is disabled and its client-side handler removed,
            ' so nothing can be added from here.
            If Session("PassiveNode") = True Then
                SaveButton.Enabled = False
                SaveButton.OnClientClick = Nothing
                SaveButton.CssClass = "stLink2_Disabled"
            End If

        End If

    End Sub
#End Region

#Region "Methods"
    Sub QueryScripts()

        Dim dt As DataTable
        dt = Script.QueryScripts("", True, False, True)

        Dim i As Integer
        i = 0

        For Each dr As DataRow In dt.Rows

            Dim rcbi As RadComboBoxItem
            rcbi = New RadComboBoxItem
            rcbi.Text = dr("ScriptName").ToString
            rcbi.Value = dr("ScriptID")
            rcbi.ToolTip = dr("ScriptDescription").ToString
            ' Inserting at the running counter keeps rows in query order; with three rows they
            ' land at indexes 0, 1 and 2.
            Scripts.Items.Insert(i, rcbi)

            i = i + 1
        Next

        Dim rcbiBlank As RadComboBoxItem
        rcbiBlank = New RadComboBoxItem
        rcbiBlank.Text = "-- Create Blank Script --"
        rcbiBlank.Value = "0"
        rcbiBlank.Selected = True
        ' The values 0, -1 and -2 are the markers that SaveButton_Click tests against.
        Scripts.Items.Insert(0, rcbiBlank)

        ' adds ability to include the ssh template for running remote commands
        Dim rcbiSshScript As RadComboBoxItem
        rcbiSshScript = New RadComboBoxItem
        rcbiSshScript.Text = "SSH Template - Remote Commands"
        rcbiSshScript.Value = "-1"
        rcbiSshScript.ToolTip = "A 'templated' SSH script which executes remote commands to the host."
        rcbiSshScript.Selected = True
        ' The blank item already sits at 0, so with three rows i is 3 and this lands before the
        ' last row; the sort below makes these positions irrelevant.
        Scripts.Items.Insert(i, rcbiSshScript)

        ' adds ability to include the ssh template for running commands to open a psuedo terminal connection to the host
        Dim rcbiSshShell As RadComboBoxItem
        rcbiSshShell = New RadComboBoxItem
        rcbiSshShell.Text = "SSH Template - Remote Shell"
        rcbiSshShell.Value = "-2"
        rcbiSshShell.ToolTip = "A 'templated' SSH script which opens a psuedo terminal connection to the host."
        rcbiSshShell.Selected = True
        Scripts.Items.Insert(i, rcbiSshShell)

        Scripts.DataBind()
        Scripts.Sort = RadComboBoxSort.Ascending
        Scripts.SortItems()

    End Sub
#End Region

    Protected Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click
        Response.Redirect("default.aspx")
    End Sub

    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click

        If Scripts.SelectedValue = "-1" Or Scripts.SelectedValue = "-2" Then
            ' Only the template entries pass the item text, alongside the sentinel value.
            Script.AddPasswordResetScriptTemplate(ScriptName.Text, ScriptDescription.Text, Scripts.SelectedValue, Scripts.SelectedItem.Text)
        Else
            ' Any other value, including 0 for the blank entry, goes to the regular add call.
            Script.AddPasswordResetScript(ScriptName.Text, ScriptDescription.Text, Scripts.SelectedValue)
        End If

        Response.Redirect("default.aspx")

    End Sub

    Private Sub Scripts_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles Scripts.SelectedIndexChanged

        ' Matching is on display text, so renaming any of these scripts, or the two template items
        ' in QueryScripts, stops the matching alert from showing.
        If Scripts.SelectedItem.Text = "Reset Cisco Host Password" Or _
            Scripts.SelectedItem.Text = "Reset Dell iDRAC Account Password" Or _
            Scripts.SelectedItem.Text = "Reset F5 BIG-IP Account Password - AS" Or _
            Scripts.SelectedItem.Text = "Reset F5 BIG-IP Account Password - TMSH" Or _
            Scripts.SelectedItem.Text = "Reset Fortigate Password" Or _
            Scripts.SelectedItem.Text = "Reset IBM IMM Account Password" Or _
            Scripts.SelectedItem.Text = "Reset Juniper Junos Password" Or _
            Scripts.SelectedItem.Text = "Reset Linux Password" Then

            ChilkatAlert.Visible = True

        Else

            ChilkatAlert.Visible = False

        End If

        If Scripts.SelectedItem.Text = "SSH Template - Remote Commands" Or _
            Scripts.SelectedItem.Text = "SSH Template - Remote Shell" Then

            TemplateAlert.Visible = True

        Else

            TemplateAlert.Visible = False

        End If

    End Sub

End Class
