' Registration page. After page validation and a captcha match, it inserts the trimmed username,
' the password and the e-mail through UsersAdapter, then sends the user to Login.aspx. A failure
' shows a resource message in lblMsg and leaves the user on the page.
Imports UploadCenter.DAL

Public Class Register
    Inherits System.Web.UI.Page

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Not IsValid Then Return
        ' The comparison ignores case, so the entries aB3 and AB3 match.
        If Not String.Compare(f_CaptchaValue.Text, f_Captcha.Text, StringComparison.OrdinalIgnoreCase) = 0 Then
            Me.lblMsg.Visible = True
            Me.lblMsg.Text = My.Resources.Msg_Error_Captcha
            Return
        End If

        Dim username = f_Username.Text
        If username Is Nothing Then Return
        username = username.Trim
        If String.IsNullOrEmpty(username) Then Return

        Dim userID As Integer
        Using da As New UsersAdapter
            userID = da.Insert(username, f_Password.Text, f_EMail.Text)
        End Using

        ' A returned ID of zero or less is treated as a failed insert.
        If userID <= 0 Then
            Me.lblMsg.Visible = True
            Me.lblMsg.Text = My.Resources.Msg_Error_UserInsert
            Return
        End If

        Me.Response.Redirect("Login.aspx")
    End Sub
End Class
