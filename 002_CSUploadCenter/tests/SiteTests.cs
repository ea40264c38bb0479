/*
 * Integration tests drive the running upload site over HTTP. They post the Default.aspx form as a
 * browser would, then read DownloadHelper.ashx for the same number to check upload, redirect,
 * delete and input handling.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Xunit;

// Against the site as README starts it: ./start.sh 002_CSUploadCenter 8082
public class SiteTests
{
    /// <summary>
    /// Redirects are not followed, so a test can see the 302 and its Location itself.
    /// </summary>
    private readonly HttpClient site = new HttpClient(new HttpClientHandler { AllowAutoRedirect = false })
        { BaseAddress = new Uri("http://127.0.0.1:8082/") };
    /// <summary>
    /// xUnit makes a new instance for each test, so each test draws its own number from 1000 to
    /// 999999.
    /// </summary>
    private readonly string id = new Random().Next(1000, 1000000).ToString();

    // Posts Default.aspx back as a browser does: its hidden fields, the number, a file, the clicked button.
    private async Task<HttpResponseMessage> Post(string button, string number, byte[] file = null)
    {
        string page = await site.GetStringAsync("Default.aspx");
        var form = new MultipartFormDataContent();
        // Only hidden inputs whose attributes come in name, id, value order are matched and copied
        // back.
        foreach (Match m in Regex.Matches(page, "type=\"hidden\" name=\"([^\"]+)\" id=\"[^\"]*\" value=\"([^\"]*)\""))
            form.Add(new StringContent(m.Groups[2].Value), m.Groups[1].Value);
        form.Add(new StringContent(number), "txtID");
        if (file != null)
            form.Add(new ByteArrayContent(file), "FileUpload1", "up.txt");
        // The button's name is sent as a field, which is how the page knows which button was
        // clicked.
        form.Add(new StringContent(button), button);
        return await site.PostAsync("Default.aspx", form);
    }

    private Task<string> Download(string number) => site.GetStringAsync("DownloadHelper.ashx?id=" + number);

    [Fact]
    public async Task UploadedFileDownloadsWithTheSameBytes()
    {
        // The content holds the number, so the download can be matched to this upload.
        await Post("btnUpload", id, Encoding.UTF8.GetBytes("file " + id));
        var res = await site.GetAsync("DownloadHelper.ashx?id=" + id);
        Assert.Equal("attachment", res.Content.Headers.ContentDisposition.DispositionType);
        Assert.Equal("file " + id, await res.Content.ReadAsStringAsync());
    }

    [Fact]
    public async Task DownloadButtonLeadsToTheHelper()
    {
        var res = await Post("btnDownload", id);
        Assert.Equal(HttpStatusCode.Found, res.StatusCode);
        Assert.EndsWith("DownloadHelper.ashx?id=" + id, res.Headers.Location.OriginalString);
        // Nothing was uploaded for this number, so the helper answers Error!.
        Assert.Equal("Error!", await Download(id));
    }

    [Fact]
    public async Task DeletedFileAnswersError()
    {
        await Post("btnUpload", id, Encoding.UTF8.GetBytes("gone"));
        await Post("btnDelete", id);
        Assert.Equal("Error!", await Download(id));
    }

    [Theory]
    [InlineData("")]
    [InlineData("-4")]
    [InlineData("x1")]
    public async Task NumberThatIsNotPositiveDoesNothing(string number)
    {
        // A 200 instead of a 302 shows that the page did not redirect to the helper.
        Assert.Equal(HttpStatusCode.OK, (await Post("btnDownload", number)).StatusCode);
        Assert.Equal("", await Download(number));
    }
}
