<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" Inherits="UploadCenter.Download" Title="Download" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="lblMsg" runat="server" Visible="false" /><br />
    Code: <gh:Captcha ID="f_Captcha" runat="server" />
    <asp:TextBox ID="f_CaptchaValue" runat="server" />
    <asp:RequiredFieldValidator ID="RV1" runat="server" ControlToValidate="f_CaptchaValue" ErrorMessage="Type the code." /><br />
    <asp:Button ID="btnOK" runat="server" Text="Download" />
</asp:Content>
