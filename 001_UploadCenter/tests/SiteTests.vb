Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

' Against the site and the SQL Server stand-in as README starts them: ./start.sh 001_UploadCenter 8081
Public Class SiteTests
    Private Const Site As String = "http://127.0.0.1:8081/"
    ''' <summary>
    ''' The site's tables as one text file, a row a line with tab-split columns, four folders above
    ''' the test binaries. The tests read it to see what was stored, and Member edits it to give
    ''' roles.
    ''' </summary>
    Private Shared ReadOnly DataFile As String = Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "src", "App_Data", "Database.txt")
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test registers a name of its own: "u" and
    ''' 12 hex digits. It has only letters and digits, so it can go into the regexes below
    ''' unescaped.
    ''' </summary>
    Private ReadOnly Name As String = "u" & Guid.NewGuid().ToString("N").Substring(0, 12)
    ''' <summary>
    ''' The bytes hold this test's Name, so a download matching them can only be this test's upload.
    ''' </summary>
    Private ReadOnly Bytes As Byte() = Encoding.UTF8.GetBytes("file of " & Name)

    Private Function Register(ByVal b As Browser, ByVal username As String, ByVal password2 As String, ByVal email As String, ByVal captcha As Object) As HttpResponseMessage
        ' The first password is always "pw1". Browser.Captcha sends the code shown on the page,
        ' and any other value is sent as it stands.
        Return b.Post("Register.aspx", "btnOK", "f_Username", username, "f_Password", "pw1", "f_Password2", password2, "f_EMail", email, "f_CaptchaValue", captcha)
    End Function

    ' A visitor who registered as Name, with these Roles given by an operator in the data file, and logged in.
    Private Function Member(Optional ByVal roles As String = Nothing) As Browser
        Dim b As New Browser(Site)
        Register(b, Name, "pw1", "", Browser.Captcha)
        If roles IsNot Nothing Then
            ' Only the fifth column, Roles, of this name's Users row is replaced. In
            ' Users⇥7⇥name⇥⇥old⇥hash, "old" becomes the given roles. It runs before the login, and
            ' the server reads the file afresh on each call.
            File.WriteAllLines(DataFile, File.ReadAllLines(DataFile).Select(Function(line) If(line.StartsWith("Users"), Regex.Replace(line, "^(Users\t\d+\t" & Name & "\t[^\t]*\t)[^\t]*", "${1}" & roles), line)))
        End If
        b.Post("Login.aspx", "btnOK", "f_Username", Name, "f_Password", "pw1")
        Return b
    End Function

    ' An admin's upload: the link to the new file in the file list.
    Private Function Upload() As String
        ' The file goes up named up.txt, the name Browser gives every Byte() field, which is why
        ' the link below looks for up.txt.
        Dim page = Member("User,Admin").Post("Upload.aspx", "btnUpload", "FileUpload1", Bytes).Content.ReadAsStringAsync().Result
        ' The page shows the new file's number in the input whose ID ends in txtID. Where it is
        ' missing, CLng("") throws and the test fails here.
        Dim number = CLng(Regex.Match(Regex.Match(page, "<input[^>]*txtID""[^>]*>").Value, "value=""(\d+)""").Groups(1).Value)
        ' A guest's file list links the file by its number in upper-case hex, e.g. 26 as id=0x1A,
        ' with &amp; between the parameters as the HTML holds it.
        Dim link = Regex.Match(New Browser(Site).Text("Default.aspx"), "href='(Download.aspx\?id=0x" & number.ToString("X") & "&amp;p1=0x[0-9A-F]+)'>up.txt<")
        Assert.True(link.Success)
        Return WebUtility.HtmlDecode(link.Groups(1).Value)
    End Function

    <Fact>
    Public Sub RegisterMakesOneAccountForAName()
        Dim b As New Browser(Site)
        ' Browser follows no redirect, so a successful registration shows as a Location header
        ' pointing to the login page.
        Assert.EndsWith("Login.aspx", Register(b, Name, "pw1", "me@example.org", Browser.Captcha).Headers.Location.OriginalString)
        ' The same name in upper case counts as taken.
        Assert.Contains("Probably the username chosen is not avaiable", Register(b, Name.ToUpper(), "pw1", "", Browser.Captcha).Content.ReadAsStringAsync().Result)
    End Sub

    <Theory>
    <InlineData("", "pw1", "", True, "A username is needed.")>
    <InlineData("name", "pw2", "", True, "The passwords differ.")>
    <InlineData("name", "", "", True, "Type the password again.")>
    <InlineData("name", "pw1", "me.example.org", True, "This is no e-mail address.")>
    <InlineData("name", "pw1", "", False, "The captcha does not match.")>
    Public Sub RegisterRefusesWhatIsWrong(ByVal username As String, ByVal password2 As String, ByVal email As String, ByVal rightCaptcha As Boolean, ByVal message As String)
        ' An empty username stays empty; otherwise the test's Name is sent, so the file check
        ' below can look for it.
        Dim res = Register(New Browser(Site), If(username = "", "", Name), password2, email, If(rightCaptcha, Browser.Captcha, "wrong"))
        ' A refused form comes back with status 200 rather than a redirect.
        Assert.Equal(HttpStatusCode.OK, res.StatusCode)
        Assert.Contains(message, res.Content.ReadAsStringAsync().Result)
        Assert.DoesNotContain(vbTab & Name & vbTab, File.ReadAllText(DataFile))
    End Sub

    <Fact>
    Public Sub LoginWithTheRightPasswordMakesAMember()
        Dim b As New Browser(Site)
        Register(b, Name, "pw1", "", Browser.Captcha)
        ' A wrong password keeps the login page rather than redirecting.
        Assert.Equal(HttpStatusCode.OK, b.Post("Login.aspx", "btnOK", "f_Username", Name, "f_Password", "wrong").StatusCode)
        Dim res = b.Post("Login.aspx", "btnOK", "f_Username", Name, "f_Password", "pw1", "f_Save", "on")
        Assert.EndsWith("Default.aspx", res.Headers.Location.OriginalString)
        ' Only a saved login ("on" is what a ticked checkbox posts) gets a cookie with an expiry.
        ' All Set-Cookie headers are joined so it is found in any of them.
        Assert.Contains("expires=", String.Join(";", res.Headers.GetValues("Set-Cookie")).ToLower())
        Assert.Contains("Username: " & Name, b.Text("Default.aspx"))
        Assert.EndsWith("Default.aspx", b.Get("Login.aspx").Headers.Location.OriginalString)
        ' A name beyond code page 1252 is looked up as it was stored.
        Dim greek As New Browser(Site)
        Register(greek, "Ω" & Name, "pw1", "", Browser.Captcha)
        Assert.EndsWith("Default.aspx", greek.Post("Login.aspx", "btnOK", "f_Username", "Ω" & Name, "f_Password", "pw1").Headers.Location?.OriginalString)
    End Sub

    <Fact>
    Public Sub MasterPageShowsTheUserAndWhoIsOnline()
        Dim b = Member()
        b.Text("Default.aspx")
        Dim page = b.Text("Default.aspx")
        ' The regex pins the master page's user block. The IP is loopback because the tests reach
        ' the site on 127.0.0.1.
        Dim id = Regex.Match(page, "ID User: (\d+)<br/>Username: " & Name & "<br/>IP: 127.0.0.1<br/>RequestCount: (\d+)")
        Assert.True(id.Success)
        Assert.True(CInt(id.Groups(2).Value) >= 4)
        Assert.Matches("Guests Online: \d+<br/>Members Online: [1-9]", page)
        Dim link = String.Format("User.aspx?id={0}", id.Groups(1).Value)
        Assert.Contains(String.Format("<a href='{0}'>{1}</a>", link, Name), page)
        Assert.Equal(HttpStatusCode.OK, b.Get(link).StatusCode)
    End Sub

    <Fact>
    Public Sub LogOffMakesAGuest()
        Dim b = Member()
        ' The log-off control posts back through __EVENTTARGET with its name under the master page
        ' (ctl00$), so no button field is sent.
        b.Post("Default.aspx", Nothing, "__EVENTTARGET", "ctl00$btnLogOff")
        Assert.Contains("ID User: 0<br/>Username: Guest", b.Text("Default.aspx"))
    End Sub

    <Fact>
    Public Sub UploadPageSendsGuestsAndNonAdminsHome()
        ' A guest and a member without the Admin role are both redirected to the site root.
        Assert.Equal("/", New Browser(Site).Get("Upload.aspx").Headers.Location.OriginalString)
        Assert.Equal("/", Member().Get("Upload.aspx").Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub UploadedFileDownloadsThroughTheCaptcha()
        Dim link = Upload()
        Dim visitor As New Browser(Site)
        Assert.Contains("The captcha does not match.", visitor.Post(link, "btnOK", "f_CaptchaValue", "wrong").Content.ReadAsStringAsync().Result)
        Dim handler = visitor.Post(link, "btnOK", "f_CaptchaValue", Browser.Captcha).Headers.Location.OriginalString
        Assert.Matches("Download.ashx\?id=0x[0-9A-F]+&p1=0x[0-9A-F]+&p2=0x[0-9A-F]+$", handler)
        Dim res = visitor.Get(handler)
        ' The file name may come in quotes, so they are trimmed before comparing.
        Assert.Equal("up.txt", res.Content.Headers.ContentDisposition.FileName.Trim(""""c))
        Assert.Equal(Bytes, res.Content.ReadAsByteArrayAsync().Result)
    End Sub

    <Fact>
    Public Sub DownloadRefusesWrongNumbers()
        Dim link = Upload()
        Dim visitor As New Browser(Site)
        ' With p1 set to 0, the download page sends the visitor to the root, as it does for an id
        ' that is no number.
        Dim wrongP1 = Regex.Replace(link, "p1=0x[0-9A-F]+", "p1=0x0")
        Assert.Equal("/", visitor.Get(wrongP1).Headers.Location.OriginalString)
        Assert.Equal("/", visitor.Get("Download.aspx?id=x").Headers.Location.OriginalString)
        Assert.Equal("Error!", visitor.Text(wrongP1.Replace("Download.aspx", "Download.ashx")))
        ' With the right p1 but a p2 never issued, the handler sends the visitor back to the
        ' file's download page.
        Assert.EndsWith(link, visitor.Get(link.Replace("Download.aspx", "Download.ashx") & "&p2=0x1").Headers.Location.OriginalString)
        ' A p2 given for another file leads to this file's captcha too.
        Dim other = visitor.Post(Upload(), "btnOK", "f_CaptchaValue", Browser.Captcha).Headers.Location.OriginalString
        ' The regex takes everything from &p2= to the end of the other file's handler address.
        Assert.EndsWith(link, visitor.Get(link.Replace("Download.aspx", "Download.ashx") & Regex.Match(other, "&p2=.*").Value).Headers.Location?.OriginalString)
    End Sub
End Class
