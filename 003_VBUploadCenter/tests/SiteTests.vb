Imports System.Net
Imports System.Text
Imports Xunit

' Against the site as README starts it: ./start.sh 003_VBUploadCenter 8083
Public Class SiteTests
    Private ReadOnly Site As New Browser("http://127.0.0.1:8083/")
    ''' <summary>
    ''' Each test instance draws its own ID from 1000 to 999999, so tests seldom meet each other's
    ''' stored files.
    ''' </summary>
    Private ReadOnly ID As String = New Random().Next(1000, 1000000).ToString()

    Private Function Download(ByVal id As String) As String
        Return Site.Text("DownloadHelper.ashx?id=" & id)
    End Function

    <Fact>
    Public Sub UploadedFileDownloadsWithTheSameBytes()
        Site.Post("Default.aspx", "btnUpload", "txtID", ID, "FileUpload1", Encoding.UTF8.GetBytes("file " & ID))
        Dim res = Site.Get("DownloadHelper.ashx?id=" & ID)
        Assert.Equal("attachment", res.Content.Headers.ContentDisposition.DispositionType)
        Assert.Equal("file " & ID, res.Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub DownloadButtonLeadsToTheHelper()
        Dim res = Site.Post("Default.aspx", "btnDownload", "txtID", ID)
        Assert.Equal(HttpStatusCode.Found, res.StatusCode)
        Assert.EndsWith("DownloadHelper.ashx?id=" & ID, res.Headers.Location.OriginalString)
        ' Nothing was uploaded under this fresh ID, so the helper answers "Error!".
        Assert.Equal("Error!", Download(ID))
    End Sub

    <Fact>
    Public Sub DeletedFileAnswersError()
        Site.Post("Default.aspx", "btnUpload", "txtID", ID, "FileUpload1", Encoding.UTF8.GetBytes("gone"))
        Site.Post("Default.aspx", "btnDelete", "txtID", ID)
        ' After the delete, the ID answers like one never uploaded.
        Assert.Equal("Error!", Download(ID))
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("-4")>
    <InlineData("x1")>
    Public Sub NumberThatIsNotPositiveDoesNothing(ByVal id As String)
        Assert.Equal(HttpStatusCode.OK, Site.Post("Default.aspx", "btnDownload", "txtID", id).StatusCode)
        ' For an empty, negative or non-numeric ID, the page just shows again. The helper's body
        ' is then empty, unlike the "Error!" for a positive ID without a file.
        Assert.Equal("", Download(id))
    End Sub
End Class
