<%@ WebHandler Language="C#" Class="CSUploadCenter.DownloadHelper" %>
