Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GHDiamond.Web.UploadCenter

Partial Public Class _Default
    Inherits Page
    ''' <summary>
    ''' Parses the ID text box; any non-numeric, overflowing, zero or negative entry gives 0, which
    ''' every button handler treats as no valid ID (for example "42" gives 42, "-5" gives 0).
    ''' </summary>
    Private Function ReadID() As Long
        Dim id As Long
        If Long.TryParse(Me.txtID.Text, id) AndAlso id > 0 Then
            Return id
        Else
            Return 0
        End If
    End Function
    Protected Sub btnUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpload.Click
        Dim id = Me.ReadID()
        ' The upload runs only when there is both a positive ID and a posted file; otherwise the
        ' click does nothing.
        If Not (id > 0 AndAlso Me.FileUpload1.HasFile) Then
            Return
        End If
        ' The posted file goes to the shared default manager under the entered ID; the returned
        ' result is ignored.
        Manager.DefaultManager.Upload(New FileInfo(id, 0), False, Me.FileUpload1.PostedFile)
    End Sub
    Protected Sub btnDownload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDownload.Click
        Dim id = Me.ReadID()
        If Not (id > 0) Then
            Return
        End If
        ' The download is handed off to DownloadHelper, which parses and checks the ID again from
        ' the query string.
        Me.Response.Redirect("DownloadHelper.ashx?id=" & id.ToString())
    End Sub
    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        Dim id = Me.ReadID()
        If Not (id > 0) Then
            Return
        End If
        Manager.DefaultManager.Delete(New FileInfo(id, 0), False)
    End Sub
End Class
