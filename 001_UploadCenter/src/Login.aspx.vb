''' <summary>
''' Login page that signs a user in through the users-online library and sends anyone already signed
''' in to Default.aspx. LoginRedirect runs on every load and after each login attempt, and it treats
''' only a current user with a positive ID_User as signed in. If the login does not produce such a
''' user, the page stays in place.
''' </summary>
Public Class Login
    Inherits System.Web.UI.Page

    Private Sub Login_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        LoginRedirect()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim username = Me.f_Username.Text
        Dim password = Me.f_Password.Text
        Dim save = Me.f_Save.Checked
        If username Is Nothing Then Return
        username = username.Trim
        ' The username is trimmed but the password is not, and either being empty makes the click
        ' a silent no-op.
        If String.IsNullOrEmpty(username) OrElse String.IsNullOrEmpty(password) Then Return
        GHDiamond.Web.UsersOnline.Manager.Login(username, password, save)
        LoginRedirect()
    End Sub

    Private Sub LoginRedirect()
        Dim user = GHDiamond.Web.UsersOnline.IUser.Current
        If user IsNot Nothing AndAlso user.ID_User > 0 Then
            Response.Redirect("Default.aspx")
        End If
    End Sub
End Class
