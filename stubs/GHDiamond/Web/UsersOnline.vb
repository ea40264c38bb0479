' Stand-in for the maker's GHDiamond.Web.UsersOnline: who is on the site. Its Module, registered in
' web.config, gives every request its user (a guest, or the member who logged in with this browser,
' known by a cookie), with its IP address and its count of requests; a visitor drops out of the
' counts after a spell without requests. The site hands in CreateUser and CheckLogin at its start.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web

Namespace Web.UsersOnline

    <Flags>
    Public Enum UserFlags
        None = 0
        ' Logged in with "save": the cookie outlives the browser, and the user outlives the spell.
        Persistent = 1
    End Enum

    Public MustInherit Class IUser
        ' The user of this request.
        Public Shared ReadOnly Property Current As IUser
            Get
                Return TryCast(HttpContext.Current.Items(GetType(IUser)), IUser)
            End Get
        End Property

        Public MustOverride ReadOnly Property ID_User As Integer
        Public MustOverride ReadOnly Property Username As String
        Public MustOverride ReadOnly Property IPAddress As String
        Public MustOverride ReadOnly Property RequestCount As Integer
        Public MustOverride Function IsInRole(ByVal role As String) As Boolean
    End Class

    Public Class User
        Inherits IUser

        Private ReadOnly m_ID_User As Integer
        Private ReadOnly m_Username As String
        Friend ReadOnly OnlinePassword As Long
        Friend ReadOnly Flags As UserFlags
        Friend m_IPAddress As String
        Friend m_RequestCount As Integer
        Friend LastRequest As DateTime = DateTime.UtcNow

        Public Sub New(ByVal ID_User As Integer, ByVal Username As String, ByVal OnlinePassword As Long, ByVal UserFlags As UserFlags)
            m_ID_User = ID_User
            m_Username = Username
            Me.OnlinePassword = OnlinePassword
            Flags = UserFlags
        End Sub

        Public Overrides ReadOnly Property ID_User As Integer
            Get
                Return m_ID_User
            End Get
        End Property

        Public Overrides ReadOnly Property Username As String
            Get
                Return m_Username
            End Get
        End Property

        Public Overrides ReadOnly Property IPAddress As String
            Get
                Return m_IPAddress
            End Get
        End Property

        Public Overrides ReadOnly Property RequestCount As Integer
            Get
                Return m_RequestCount
            End Get
        End Property

        Public Overrides Function IsInRole(ByVal role As String) As Boolean
            Return String.Equals(role, If(ID_User > 0, "User", "Guest"), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public Module PasswordHelper
        ' The hash that a member's password is stored under, salted with its ID and name.
        Public Function ComputeHash(ByVal ID_User As Integer, ByVal Username As String, ByVal Password As String) As Byte()
            Using sha = SHA256.Create()
                Return sha.ComputeHash(Encoding.UTF8.GetBytes(ID_User & ":" & Username & ":" & Password))
            End Using
        End Function
    End Module

    Public Interface IReport
        ReadOnly Property GuestCount As Integer
        ReadOnly Property MemeberCount As Integer
    End Interface

    Public Class UsersCollection
        Private Shared ReadOnly Spell As TimeSpan = TimeSpan.FromMinutes(20)
        Private ReadOnly m_Users As New Dictionary(Of Long, User)

        Private Class Counts
            Implements IReport
            Public Property GuestCount As Integer Implements IReport.GuestCount
            Public Property MemeberCount As Integer Implements IReport.MemeberCount
        End Class

        Public ReadOnly Property Report As IReport
            Get
                Dim online = CreateSnapshot(False)
                Dim members = online.Count(Function(u) u.ID_User > 0)
                Return New Counts With {.GuestCount = online.Length - members, .MemeberCount = members}
            End Get
        End Property

        ' The visitors online, or the members alone.
        Public Function CreateSnapshot(ByVal MembersOnly As Boolean) As IUser()
            Dim since = DateTime.UtcNow - Spell
            SyncLock m_Users
                Return m_Users.Values.Where(Function(u) u.LastRequest > since AndAlso (u.ID_User > 0 OrElse Not MembersOnly)).ToArray()
            End SyncLock
        End Function

        ' Counts a request of the visitor whose cookie holds key; Nothing where none is kept.
        Friend Function Visit(ByVal key As String, ByVal IPAddress As String) As User
            Dim id As Long, u As User = Nothing
            SyncLock m_Users
                If key Is Nothing OrElse Not Long.TryParse(key, Global.System.Globalization.NumberStyles.AllowHexSpecifier, Nothing, id) OrElse Not m_Users.TryGetValue(id, u) Then Return Nothing
                u.m_IPAddress = IPAddress
                u.m_RequestCount += 1
                u.LastRequest = DateTime.UtcNow
            End SyncLock
            Return u
        End Function

        ' Puts u in the place of old, and drops who made no request for a spell, but saved logins.
        Friend Sub Replace(ByVal old As User, ByVal u As User)
            Dim since = DateTime.UtcNow - Spell
            SyncLock m_Users
                If old IsNot Nothing Then m_Users.Remove(old.OnlinePassword)
                For Each gone In m_Users.Values.Where(Function(x) x.LastRequest < since AndAlso Not x.Flags.HasFlag(UserFlags.Persistent)).ToList()
                    m_Users.Remove(gone.OnlinePassword)
                Next
                m_Users(u.OnlinePassword) = u
            End SyncLock
        End Sub
    End Class

    Public NotInheritable Class Manager
        Friend Const CookieName As String = "UsersOnline"

        ' Checks a login: the member's ID_User, 0 where refused; Username becomes the stored name.
        Public Delegate Function LoginCheck(ByRef Username As String, ByVal Password As String) As Integer

        Public Shared CreateUser As Func(Of Integer, String, Long, UserFlags, IUser)
        Public Shared CheckLogin As LoginCheck
        Public Shared ReadOnly UsersCollection As New UsersCollection

        Public Shared Sub Login(ByVal Username As String, ByVal Password As String, ByVal Save As Boolean)
            Dim ID_User = CheckLogin(Username, Password)
            If ID_User > 0 Then Enter(HttpContext.Current, ID_User, Username, If(Save, UserFlags.Persistent, UserFlags.None))
        End Sub

        Public Shared Sub LogOff()
            Enter(HttpContext.Current, 0, "Guest", UserFlags.None)
        End Sub

        ' Makes a new user for the visitor of this request, under a new key in its cookie.
        Friend Shared Sub Enter(ByVal context As HttpContext, ByVal ID_User As Integer, ByVal Username As String, ByVal Flags As UserFlags)
            Dim bytes(7) As Byte
            Using rng = RandomNumberGenerator.Create()
                rng.GetBytes(bytes)
            End Using
            Dim key = BitConverter.ToInt64(bytes, 0)
            Dim u = DirectCast(CreateUser(ID_User, Username, key, Flags), User)
            Dim old = TryCast(IUser.Current, User)
            u.m_IPAddress = context.Request.UserHostAddress
            u.m_RequestCount = If(old Is Nothing, 1, old.RequestCount)
            UsersCollection.Replace(old, u)
            context.Items(GetType(IUser)) = u
            Dim cookie As New HttpCookie(CookieName, key.ToString("x")) With {.HttpOnly = True}
            If Flags.HasFlag(UserFlags.Persistent) Then cookie.Expires = DateTime.Now.AddDays(30)
            context.Response.Cookies.Set(cookie)
        End Sub
    End Class

    ' Registered in web.config: gives each request its user.
    Public Class [Module]
        Implements IHttpModule

        Public Sub Init(ByVal app As HttpApplication) Implements IHttpModule.Init
            AddHandler app.BeginRequest,
                Sub(sender, e)
                    Dim context = app.Context
                    Dim cookie = context.Request.Cookies(Manager.CookieName)
                    Dim u = Manager.UsersCollection.Visit(cookie?.Value, context.Request.UserHostAddress)
                    context.Items(GetType(IUser)) = u
                    If u Is Nothing Then Manager.Enter(context, 0, "Guest", UserFlags.None)
                End Sub
        End Sub

        Public Sub Dispose() Implements IHttpModule.Dispose
        End Sub
    End Class

End Namespace
