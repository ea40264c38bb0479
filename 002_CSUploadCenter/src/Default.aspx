<%@ Page Language="C#" Inherits="CSUploadCenter._Default" %>
<!DOCTYPE html>
<html>
<head><title>Upload Center</title></head>
<body>
    <form id="form1" runat="server">
        ID: <asp:TextBox ID="txtID" runat="server" />
        <asp:FileUpload ID="FileUpload1" runat="server" />
        <asp:Button ID="btnUpload" runat="server" Text="Upload" OnClick="btnUpload_Click" />
        <asp:Button ID="btnDownload" runat="server" Text="Download" OnClick="btnDownload_Click" />
        <asp:Button ID="btnDelete" runat="server" Text="Delete" OnClick="btnDelete_Click" />
    </form>
</body>
</html>
