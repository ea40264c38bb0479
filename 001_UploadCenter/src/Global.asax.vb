Imports GHDiamond.Web.UsersOnline
Imports UploadCenter.DAL

' The site's start: hands the users-online library what only the site knows.
Public Class Global_asax
    Inherits System.Web.HttpApplication

    Protected Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        Manager.CreateUser = AddressOf UserInfo.NewInstance
        Manager.CheckLogin = AddressOf CheckLogin
    End Sub

    ' A login is right where the account that Register stored has that password's hash.
    Private Shared Function CheckLogin(ByRef Username As String, ByVal Password As String) As Integer
        Using ua As New UsersAdapter
            Using r As IDataReader = ua.Select(Username)
                If r Is Nothing Then Return 0
                Dim ID_User = CInt(r("ID_User"))
                Username = CStr(r("Username"))
                Dim hash = TryCast(r("Password"), Byte())
                If hash Is Nothing OrElse Not hash.SequenceEqual(PasswordHelper.ComputeHash(ID_User, Username, Password)) Then Return 0
                Return ID_User
            End Using
        End Using
    End Function
End Class
