<%@ Page Language="C#" Inherits="VBUploadCenter._Default" %>
<!DOCTYPE html>
<html>
<head><title>Upload Center</title></head>
<body>
    <form id="form1" runat="server">
        ID: <asp:TextBox ID="txtID" runat="server" />
        <asp:FileUpload ID="FileUpload1" runat="server" />
        <asp:Button ID="btnUpload" runat="server" Text="Upload" />
        <asp:Button ID="btnDownload" runat="server" Text="Download" />
        <asp:Button ID="btnDelete" runat="server" Text="Delete" />
    </form>
</body>
</html>
