<%@ Page Language="C#" MasterPageFile="~/MasterPage.master" Inherits="UploadCenter._Default" Title="Files" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <%-- Bound anew on every load. Without view state, Mono's DataList also takes a postback after an empty list. --%>
    <asp:DataList ID="DataList1" runat="server" EnableViewState="false">
        <ItemTemplate>
            <a href='Download.aspx?id=0x<%# Eval("ID_File", "{0:X}") %>&amp;p1=0x<%# Eval("Password", "{0:X}") %>'><%# HttpUtility.HtmlEncode(Eval("Name") + "" + Eval("Extension")) %></a>
        </ItemTemplate>
    </asp:DataList>
</asp:Content>
