<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" Inherits="UploadCenter.User" Title="User" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server" />
