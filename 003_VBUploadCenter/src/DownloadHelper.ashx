<%@ WebHandler Language="C#" Class="VBUploadCenter.DownloadHelper" %>
