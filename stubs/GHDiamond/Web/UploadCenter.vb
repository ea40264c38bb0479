' Stand-in for the maker's GHDiamond.Web.UploadCenter, which can't be had: keeps each uploaded
' file under the site's App_Data, one stored file for each ID and stream index.
Imports System.IO
Imports System.Web

Namespace Web.UploadCenter

    Public Enum Result
        OK = 0
        Success = OK
        Failed = 1
    End Enum

    Public Class FileInfo
        Public ReadOnly ID As Long
        Public ReadOnly StreamIndex As Byte
        Public FileName As String
        Public Extension As String

        Public Sub New(ByVal ID As Long, ByVal StreamIndex As Byte)
            Me.ID = ID
            Me.StreamIndex = StreamIndex
        End Sub

        Friend Function StoredPath() As String
            Dim folder = HttpContext.Current.Server.MapPath("~/App_Data/UploadCenter")
            Directory.CreateDirectory(folder)
            Return Path.Combine(folder, ID & "." & StreamIndex)
        End Function
    End Class

    Public Class Manager
        Public Shared ReadOnly DefaultManager As New Manager

        ' Reserved: every caller passes False, and the stand-in gives it no meaning.
        Public Sub Upload(ByVal fi As FileInfo, ByVal Reserved As Boolean, ByVal file As HttpPostedFile)
            file.SaveAs(fi.StoredPath())
        End Sub

        Public Function Download(ByVal fi As FileInfo, ByVal Reserved As Boolean, ByVal context As HttpContext) As Result
            Dim stored = fi.StoredPath()
            If Not File.Exists(stored) Then Return Result.Failed
            Dim name = If(fi.FileName, fi.ID.ToString()) & fi.Extension
            With context.Response
                .Clear()
                .ContentType = "application/octet-stream"
                .AddHeader("Content-Disposition", "attachment; filename=""" & name.Replace("""", "") & """")
                .WriteFile(stored)
            End With
            Return Result.OK
        End Function

        Public Sub Delete(ByVal fi As FileInfo, ByVal Reserved As Boolean)
            File.Delete(fi.StoredPath())
        End Sub
    End Class

End Namespace
