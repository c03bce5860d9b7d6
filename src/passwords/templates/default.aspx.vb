''' <summary>
''' The templates overview, served at /passwords/templates/ and /admin/templates/. Choosing a
''' template puts it into the session and opens the Linked Password Lists page for it.
''' </summary>
Public Class passwords_templates_default
    Inherits System.Web.UI.Page

    Protected WithEvents TemplateList As Global.System.Web.UI.WebControls.BulletedList

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        For Each row As DataRow In Passwordstate.Database.Query("SELECT PasswordListTemplateID, PasswordListTemplateName FROM PasswordListTemplates ORDER BY PasswordListTemplateName").Rows
            If row("PasswordListTemplateID").ToString() = Request.QueryString("PasswordListTemplateID") Then
                Session("PasswordListTemplateID") = row("PasswordListTemplateID").ToString()
                Session("PasswordList") = row("PasswordListTemplateName")
                Session("NavigatedFromAdministration") = Request.Path.StartsWith("/admin/").ToString()
                Session("PassiveNode") = CBool(Configuration.ConfigurationManager.AppSettings("PassiveNode"))
                Response.Redirect("/passwords/templates/linkedpasswordlists.aspx")
            End If
            TemplateList.Items.Add(New ListItem(row("PasswordListTemplateName"), "?PasswordListTemplateID=" & row("PasswordListTemplateID")))
        Next

    End Sub

End Class
