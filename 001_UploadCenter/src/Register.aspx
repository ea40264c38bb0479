<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" Inherits="UploadCenter.Register" Title="Register" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:Label ID="lblMsg" runat="server" Visible="false" /><br />
    Username: <asp:TextBox ID="f_Username" runat="server" />
    <asp:RequiredFieldValidator ID="RV1" runat="server" ControlToValidate="f_Username" ErrorMessage="A username is needed." /><br />
    Password: <asp:TextBox ID="f_Password" runat="server" TextMode="Password" />
    <asp:RequiredFieldValidator ID="RV2" runat="server" ControlToValidate="f_Password" ErrorMessage="A password is needed." /><br />
    Password again: <asp:TextBox ID="f_Password2" runat="server" TextMode="Password" />
    <asp:RequiredFieldValidator ID="RV3" runat="server" ControlToValidate="f_Password2" ErrorMessage="Type the password again." />
    <asp:CompareValidator ID="RV4" runat="server" ControlToValidate="f_Password2" ControlToCompare="f_Password" ErrorMessage="The passwords differ." /><br />
    E-mail: <asp:TextBox ID="f_EMail" runat="server" />
    <asp:RegularExpressionValidator ID="RV5" runat="server" ControlToValidate="f_EMail" ValidationExpression="[^@\s]+@[^@\s]+\.[^@\s]+" ErrorMessage="This is no e-mail address." /><br />
    Code: <gh:Captcha ID="f_Captcha" runat="server" />
    <asp:TextBox ID="f_CaptchaValue" runat="server" />
    <asp:RequiredFieldValidator ID="RV6" runat="server" ControlToValidate="f_CaptchaValue" ErrorMessage="Type the code." /><br />
    <asp:Button ID="btnOK" runat="server" Text="Register" />
</asp:Content>
