<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" Inherits="UploadCenter.Login" Title="Login" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    Username: <asp:TextBox ID="f_Username" runat="server" /><br />
    Password: <asp:TextBox ID="f_Password" runat="server" TextMode="Password" /><br />
    <asp:CheckBox ID="f_Save" runat="server" Text="Keep me logged in" /><br />
    <asp:Button ID="btnOK" runat="server" Text="Log in" />
</asp:Content>
