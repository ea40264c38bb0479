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

    ' A field's value that stands for the captcha's code shown on the page.
    Public Shared ReadOnly Captcha As New Object

    ' fields: pairs of a control's ID (as in the designer file) and its value; a Byte() value is a file.
    Public Function Post(ByVal url As String, ByVal button As String, ParamArray fields As Object()) As HttpResponseMessage
        Dim page = Text(url)
        Dim values As New Dictionary(Of String, Object)
        For Each m As Match In Regex.Matches(page, "type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            values(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For i = 0 To fields.Length - 1 Step 2
            values(FullName(page, CStr(fields(i)))) = If(fields(i + 1) Is Captcha, Regex.Match(page, "f_Captcha"">(\w+)<").Groups(1).Value, fields(i + 1))
        Next
        If button IsNot Nothing Then values(FullName(page, button)) = button
        Dim form As New MultipartFormDataContent()
        For Each field In values
            If TypeOf field.Value Is Byte() Then
                form.Add(New ByteArrayContent(CType(field.Value, Byte())), field.Key, "up.txt")
            Else
                form.Add(New StringContent(CStr(field.Value)), field.Key)
            End If
        Next
        Return Http.PostAsync(url, form).Result
    End Function

    Private Shared Function FullName(ByVal page As String, ByVal id As String) As String
        Return Regex.Match(page, "name=""((?:[^""]*\$)?" & id & ")""").Groups(1).Value
    End Function
End Class
