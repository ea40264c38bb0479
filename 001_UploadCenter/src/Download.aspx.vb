Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports UploadCenter.DAL
Imports GHDiamond.Text

Partial Public Class Download
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filled from the query string in OnLoad on every request, postbacks included, so btnOK_Click
    ''' sees the same values.
    ''' </summary>
    Dim m_ID_File As Int64 = 0
    Dim m_Password As Int16 = 0

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        Dim params As System.Collections.Specialized.NameValueCollection = Context.Request.QueryString
        ' Values above Int64.MaxValue leave the ID at 0, which triggers the redirect below and
        ' avoids an overflow in CLng.
        Dim value As UInt64 = StringHelper.TryParseUInt64(params("id"))
        If (value <= Int64.MaxValue) Then
            m_ID_File = CLng(value)
        End If
        value = StringHelper.TryParseUInt64(params("p1"))
        ' Out-of-range "p1" values leave the password at 0. Generated passwords are never 0, so
        ' such a value cannot match.
        If (value <= Int16.MaxValue) Then
            m_Password = CShort(value)
        End If

        If (m_ID_File <= 0) Then
            Response.Redirect("~\")
            Return
        End If

        Using ua As FilesAdapter = New FilesAdapter()
            Using r As IDataReader = ua.Select(m_ID_File)
                ' The page is shown only when the file exists and "p1" equals its stored password.
                ' Otherwise it redirects home.
                If Not (r IsNot Nothing AndAlso (m_Password = CShort(r("Password")))) Then
                    Response.Redirect("~\")
                    Return
                End If
            End Using
        End Using
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If (Not IsValid) Then
            Return
        End If

        ' The captcha answer is compared case-insensitively.
        If (Not (String.Compare(f_CaptchaValue.Text, f_Captcha.Text, StringComparison.OrdinalIgnoreCase) = 0)) Then
            lblMsg.Visible = True
            lblMsg.Text = My.Resources.Msg_Error_Captcha
            Return
        End If

        If (m_ID_File <= 0) Then
            Response.Redirect("~\")
            Return
        End If

        Dim ID As Int64 = 0
        Using ua As FileOnlinePasswordsAdapter = New FileOnlinePasswordsAdapter()
            ID = ua.Insert(m_ID_File)
        End Using
        ' Values are written as hex with a "0x" prefix, the same form the handler uses in its own
        ' redirect. If Insert failed, "p2" is 0x0; the handler then rejects it and redirects back
        ' here.
        Response.Redirect(String.Format("Download.ashx?id=0x{0:X}&p1=0x{1:X}&p2=0x{2:X}", m_ID_File, m_Password, ID))
    End Sub

End Class
