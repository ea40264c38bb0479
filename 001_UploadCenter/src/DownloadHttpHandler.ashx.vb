Imports System
Imports System.Collections.Specialized
Imports System.Data
Imports System.Web
Imports UploadCenter.DAL
Imports GHDiamond
Imports GHDiamond.Text
Imports GHDiamond.Web.UploadCenter

''' <summary>
''' Streams a file after checking its password ("p1"). For stream index 0, it also checks a one-time
''' token ("p2") that belongs to the same file.
''' </summary>
Public NotInheritable Class DownloadHttpHandler
    Implements System.Web.IHttpHandler

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim q As NameValueCollection = context.Request.QueryString
        Dim value As UInt64

        Dim ID_File As Int64 = 0
        value = StringHelper.TryParseUInt64(q("id"))
        If (value <= Int64.MaxValue) Then
            ID_File = CLng(value)
        End If

        Dim Password As Int16 = 0
        value = StringHelper.TryParseUInt64(q("p1"))
        If (value <= Int16.MaxValue) Then
            Password = CShort(value)
        End If

        Dim StreamIndex As Byte = 0
        value = StringHelper.TryParseUInt64(q("ix"))
        ' Only indices 0 to 14 are accepted. Any other value falls back to stream 0, which
        ' requires the token.
        If (value < 15) Then
            StreamIndex = CByte(value)
        End If

        Dim ID_FileOnlinePassword As Int64 = 0
        value = StringHelper.TryParseUInt64(q("p2"))
        If (value <= Int64.MaxValue) Then
            ID_FileOnlinePassword = CLng(value)
        End If

        '------------------------------------------------------------------------------
        If (ID_File <= 0) Then
            OnError(context)
            Return
        End If

        Dim FileName As String = Nothing
        Dim Extension As String = Nothing
        Using ua As FilesAdapter = New FilesAdapter()
            Using r As IDataReader = ua.Select(ID_File)
                ' This is the same password check as the download page. A missing file and a wrong
                ' password give the same error.
                If Not (r IsNot Nothing AndAlso (Password = CShort(r("Password")))) Then
                    OnError(context)
                    Return
                End If
                ' The stored name and extension are read only for stream 0. Other streams keep
                ' whatever FileInfo sets by default.
                If (StreamIndex <= 0) Then
                    ' Get File Name :
                    FileName = TryCast(r("Name"), String)
                    Extension = TryCast(r("Extension"), String)
                End If
            End Using
        End Using

        ' The token is checked only for stream 0. Non-zero indices need only the file password.
        If (StreamIndex <= 0) Then
            Using ua As FileOnlinePasswordsAdapter = New FileOnlinePasswordsAdapter()
                Using r As IDataReader = ua.Select(ID_FileOnlinePassword)
                    ' A token that is missing, invalid or issued for another file sends the user
                    ' back to the captcha page, keeping "id" and "p1" so that a new token can be
                    ' requested.
                    If (r Is Nothing OrElse CLng(r("ID_File")) <> ID_File) Then
                        OnRedirect(context, ID_File, Password)
                        Return
                    End If
                End Using
            End Using
        End If

        '------------------------------------------------------------------------------
        Dim fi As FileInfo = New FileInfo(ID_File, StreamIndex)
        If Not (String.IsNullOrEmpty(FileName)) Then
            fi.FileName = FileName
        End If
        If Not (String.IsNullOrEmpty(Extension)) Then
            fi.Extension = Extension
        End If
        ' Any result other than OK falls through to the error output.
        Dim rslt As Result = Manager.DefaultManager.Download(fi, False, context)
        If (rslt = Result.OK) Then
            Return
        End If

        OnError(context)
    End Sub

    Public Sub OnError(ByVal context As HttpContext)
        ' To customize, add your own error/redirect statement(s)...
        context.Response.ContentType = "text/plain"
        ' Writes a plain-text error body instead of redirecting.
        context.Response.Write("Error!")
    End Sub

    Public Sub OnRedirect(ByVal context As HttpContext, ByVal ID_File As Int64, ByVal Password As Int16)
        context.Response.Redirect(String.Format("Download.aspx?id=0x{0:X}&p1=0x{1:X}", ID_File, Password))
    End Sub

    ''' <summary>
    ''' The handler keeps no per-request fields, since everything lives in locals, so one instance
    ''' can serve many requests.
    ''' </summary>
    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

End Class
