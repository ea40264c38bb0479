<%@ WebHandler Language="C#" Class="UploadCenter.DownloadHttpHandler" %>
