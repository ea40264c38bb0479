' Admin-only upload page that redirects anyone else to the site root on each load. An upload first
' records the file's name, extension and byte length through FilesAdapter to get a new ID. It
' shows that ID in txtID, then hands the posted file to the upload-center manager under that ID.
Imports System.IO
Imports UploadCenter.DAL

Partial Public Class _Default1
    Inherits System.Web.UI.Page

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Dim u = GHDiamond.Web.UsersOnline.IUser.Current
        If u IsNot Nothing AndAlso u.ID_User > 0 AndAlso u.IsInRole("Admin") Then
        Else
            Response.Redirect("~\")
        End If
    End Sub

    Private Function ReadID() As Long
        Dim id As Long
        If Not Long.TryParse(Me.txtID.Text, id) OrElse id <= 0 Then Return 0
        Return id
    End Function

    Protected Sub btnUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpload.Click
        If Not Me.FileUpload1.HasFile OrElse Me.FileUpload1.FileContent Is Nothing Then
            Return
        End If

        Dim newID As Long
        Using da As New FilesAdapter
            ' For report.final.pdf, the name stored is report.final and the extension is .pdf.
            newID = da.Insert(Path.GetFileNameWithoutExtension(Me.FileUpload1.FileName), Path.GetExtension(Me.FileUpload1.FileName), Me.FileUpload1.FileContent.Length)
        End Using

        ' If no positive ID comes back, the file is never passed to the manager.
        If newID <= 0 Then Return

        Me.txtID.Text = newID.ToString()

        GHDiamond.Web.UploadCenter.Manager.DefaultManager.Upload(New GHDiamond.Web.UploadCenter.FileInfo(newID, 0), False, Me.FileUpload1.PostedFile)
    End Sub
End Class
