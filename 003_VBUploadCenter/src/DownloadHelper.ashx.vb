Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.Services
Imports GHDiamond.Web.UploadCenter

Public Class DownloadHelper
    Implements System.Web.IHttpHandler
	Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
		Dim id As Long
		' A missing, non-numeric or non-positive ID ends the request with an empty response and no
		' error text.
		If Long.TryParse(context.Request.QueryString("id"), id) AndAlso id > 0 Then
			Dim code = Manager.DefaultManager.Download(New FileInfo(id, 0), False, context)
			' The whole context is passed to Download; on success nothing more is written, and any
			' other result adds plain-text "Error!".
			If code = Result.Success Then
				Return
			End If

			context.Response.ContentType = "text/plain"
			context.Response.Write("Error!")
		End If
	End Sub

	Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
		Get
			' The handler holds no fields, so one instance can serve many requests.
			Return True
		End Get
	End Property

End Class
