' Stand-in for the maker's captcha control: the code is made when its page first shows, kept over
' the postback, and shown to the visitor as plain text instead of being drawn as an image.
Imports System.Security.Cryptography
Imports System.Web.UI

Namespace Web.UI.WebControls

    Public Class Captcha
        Inherits Global.System.Web.UI.WebControls.WebControl

        Private Const Letters As String = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789"

        Public Property Text As String
            Get
                Return CStr(ViewState("Text"))
            End Get
            Set(ByVal value As String)
                ViewState("Text") = value
            End Set
        End Property

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If Text IsNot Nothing Then Return
            Dim bytes(4) As Byte
            Using rng = RandomNumberGenerator.Create()
                rng.GetBytes(bytes)
            End Using
            Text = String.Concat(bytes.Select(Function(b) Letters(b Mod Letters.Length)))
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            writer.WriteEncodedText(Text)
        End Sub
    End Class

End Namespace
