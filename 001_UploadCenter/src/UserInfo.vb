Imports System
Imports System.Data
Imports UploadCenter.DAL
Imports GHDiamond.Web.UsersOnline
Imports GHDiamond.Web.UploadCenter

''' <summary>
''' A user whose extra roles are loaded once from the database at construction. IsInRole also
''' answers the built-in "user" and "guest" roles.
''' </summary>
Public Class UserInfo
    Inherits GHDiamond.Web.UsersOnline.User


#Region "A. Connection"
    ''' <summary>
    ''' Holds the lowercased, sorted role names, or Nothing when the user has no stored roles.
    ''' </summary>
    Private ReadOnly m_Roles As String()
#End Region

    Protected Sub New(ByVal ID_User As Integer, ByVal Username As String, ByVal OnlinePassword As Int64, ByVal UserFlags As UserFlags)
        MyBase.New(ID_User, Username, OnlinePassword, UserFlags)

        ' Anonymous users skip the database lookup and have no extra roles.
        If (Me.ID_User <= 0) Then
            Return

        Else
            Dim RoleList As String
            Using ua As UsersAdapter = New UsersAdapter()
                Using r As IDataReader = ua.Select(Me.ID_User)
                    If (r Is Nothing) Then
                        Return
                    End If
                    RoleList = TryCast(r("Roles"), String)
                End Using
            End Using
            If (String.IsNullOrEmpty(RoleList)) Then
                Return
            End If
            ' Lowercasing here matches IsInRole, which also lowercases. For example,
            ' "User,Role1,Role2" becomes {"role1","role2","user"} after the split and sort.
            RoleList = RoleList.ToLower()
            Dim arr As String() = RoleList.Split(New Char() {","c, ";"c, "|"c}, StringSplitOptions.RemoveEmptyEntries)
            If Not (arr IsNot Nothing AndAlso arr.Length > 0) Then
                Return
            End If

            m_Roles = arr
            ' Sorting is required because IsInRole looks names up with BinarySearch, using the
            ' same default string comparer.
            Array.Sort(Of String)(m_Roles)
        End If
    End Sub

    Public Overrides Function IsInRole(ByVal role As String) As Boolean
        If (String.IsNullOrEmpty(role)) Then
            Return False
        End If
        ' Standard Roles :
        role = role.ToLower()
        ' These built-in roles depend only on whether the ID is positive, so they need no stored
        ' role list.
        If (Me.ID_User > 0 AndAlso role = "user") Then
            Return True
        End If
        If (Me.ID_User <= 0 AndAlso role = "guest") Then
            Return True
        End If
        ' Advanced Roles :
        If (m_Roles Is Nothing) Then
            Return False
        End If
        Return (Array.BinarySearch(Of String)(m_Roles, role) >= 0)
    End Function

    Public Shared Function NewInstance(ByVal ID_User As Integer, ByVal Username As String, ByVal OnlinePassword As Int64, ByVal UserFlags As UserFlags) As IUser
        Return New UserInfo(ID_User, Username, OnlinePassword, UserFlags)
    End Function

#Region "Current User Bugfix"
    ''' <summary>
    ''' Returns Nothing when the current user is missing or is not a UserInfo.
    ''' </summary>
    Public Shared ReadOnly Property Current As UserInfo
        Get
            Return TryCast(IUser.Current, UserInfo)
        End Get
    End Property
#End Region

End Class
