<%@ Application Language="C#" Inherits="UploadCenter.Global_asax" %>
