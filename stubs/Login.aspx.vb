' Stand-in for the program's sign-in service: issues the forms-authentication ticket for the typed staff ID;
' the page takes only that StaffID in its address.
Imports System.Web.Security
Imports System.Web.UI.WebControls

Public Class Stubs_Login
    Inherits System.Web.UI.Page
    Protected WithEvents txtStaffID As TextBox
    Protected WithEvents btnSignIn As Button

    Protected Sub btnSignIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSignIn.Click
        FormsAuthentication.SetAuthCookie(txtStaffID.Text, False)
        If Request.QueryString("ReturnUrl") <> "" Then
            Response.Redirect(Request.QueryString("ReturnUrl"))
        Else
            Response.Redirect("../src/AddReduceStock_New.aspx?LangID=1&StaffID=" & Server.UrlEncode(txtStaffID.Text) & "&StaffRoleID=1&InvenID=1")
        End If
    End Sub
End Class
