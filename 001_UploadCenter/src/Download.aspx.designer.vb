Partial Public Class Download

    '''<summary>
    '''lblMsg control.
    '''</summary>
    Protected WithEvents lblMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''f_Captcha control.
    '''</summary>
    Protected WithEvents f_Captcha As Global.GHDiamond.Web.UI.WebControls.Captcha

    '''<summary>
    '''f_CaptchaValue control.
    '''</summary>
    Protected WithEvents f_CaptchaValue As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RV1 control.
    '''</summary>
    Protected WithEvents RV1 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''btnOK control.
    '''</summary>
    Protected WithEvents btnOK As Global.System.Web.UI.WebControls.Button
End Class
