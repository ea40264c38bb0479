<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" Inherits="UploadCenter._Default1" Title="Upload" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:FileUpload ID="FileUpload1" runat="server" />
    <asp:Button ID="btnUpload" runat="server" Text="Upload" /><br />
    File number: <asp:TextBox ID="txtID" runat="server" ReadOnly="true" />
</asp:Content>
