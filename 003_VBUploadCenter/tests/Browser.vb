Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' One visitor of a site started by start.sh: keeps its cookies, follows no redirect, and posts a
' Web Forms page back as a browser does, with the page's hidden fields and the clicked button.
Public Class Browser
    Private ReadOnly Http As HttpClient

    Public Sub New(ByVal site As String)
        Http = New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {.BaseAddress = New Uri(site)}
    End Sub

    Public Function [Get](ByVal url As String) As HttpResponseMessage
        Return Http.GetAsync(url).Result
    End Function

    Public Function Text(ByVal url As String) As String
        Return [Get](url).Content.ReadAsStringAsync().Result
    End Function

    ' fields: pairs of a control's ID (as in the designer file) and its value; a Byte() value is a file.
    Public Function Post(ByVal url As String, ByVal button As String, ParamArray fields As Object()) As HttpResponseMessage
        Dim page = Text(url)
        Dim form As New MultipartFormDataContent()
        For Each m As Match In Regex.Matches(page, "type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form.Add(New StringContent(WebUtility.HtmlDecode(m.Groups(2).Value)), m.Groups(1).Value)
        Next
        For i = 0 To fields.Length - 1 Step 2
            Dim name = FullName(page, CStr(fields(i)))
            If TypeOf fields(i + 1) Is Byte() Then
                form.Add(New ByteArrayContent(CType(fields(i + 1), Byte())), name, "up.txt")
            Else
                form.Add(New StringContent(CStr(fields(i + 1))), name)
            End If
        Next
        form.Add(New StringContent(button), FullName(page, button))
        Return Http.PostAsync(url, form).Result
    End Function

    Private Shared Function FullName(ByVal page As String, ByVal id As String) As String
        Return Regex.Match(page, "name=""((?:[^""]*\$)?" & id & ")""").Groups(1).Value
    End Function
End Class
