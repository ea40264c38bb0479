Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports GHDiamond.Data
Imports GHDiamond.Web.UsersOnline

Namespace DAL
    ''' <summary>
    ''' Creates and looks up user records. Insert works in two steps because the password hash needs
    ''' the new user's ID. Select finds a user either by ID or by name through one shared private
    ''' overload.
    ''' </summary>
    Public Class UsersAdapter
        Inherits GHDiamond.Data.TypedDataAdapter

#Region "A. Connection"
        Private Const SQL_SP_INSERT As String = "Users_INSERT"
        Private Const SQL_SP_SELECT As String = "Users_SELECT"
        Private Const SQL_SP_PASSUPDATE As String = "Users_Password_UPDATE"
        Private m_Connection As SqlConnection
#End Region

        Public Sub New()
            m_Connection = General.CreateConnection()
            MyBase.m_Connection = m_Connection
        End Sub

#Region "B. CRUDS"
        Public Function Insert(ByVal Username As String, ByVal Password As String, ByVal EMail As String) As Integer
            Try
                ' Missing credentials are rejected before any database work.
                If (String.IsNullOrEmpty(Username) OrElse String.IsNullOrEmpty(Password)) Then
                    Return 0
                End If

                Dim ID_User As Integer = 0
                Using cmd As SqlCommand = New SqlCommand(SQL_SP_INSERT, m_Connection)
                    cmd.CommandType = CommandType.StoredProcedure
                    With cmd.Parameters
                        .Add("@Username", SqlDbType.NVarChar).Value = Username
                        .Add("@EMail", SqlDbType.VarChar).Value = Helper.ToParameterValue(EMail)
                        ' Every new user receives this fixed role list. UserInfo later splits it
                        ' on commas, semicolons and pipes.
                        .Add("@Roles", SqlDbType.VarChar).Value = "User,Role1,Role2"
                    End With
                    ConnectionOpen()
                    ' The first procedure returns the new user's ID. A non-positive value ends the
                    ' insert before any password is written.
                    ID_User = CInt(cmd.ExecuteScalar())
                    If (ID_User <= 0) Then
                        Return 0
                    End If
                    ' The same command and open connection are reused for the second call. The
                    ' parameters are cleared so that none from the insert remain.
                    cmd.CommandText = SQL_SP_PASSUPDATE
                    With cmd.Parameters
                        .Clear()
                        .Add("@ID_User", SqlDbType.Int).Value = ID_User
                        ' DBNull as the old password marks this as the initial password set for a
                        ' new account.
                        .Add("@OldPassword", SqlDbType.VarBinary).Value = DBNull.Value
                        .Add("@NewPassword", SqlDbType.VarBinary).Value = PasswordHelper.ComputeHash(ID_User, Username, Password)
                    End With
                    ' If this call throws, the exception is logged and 0 is returned, while the
                    ' row from the first call stays in the table.
                    cmd.ExecuteNonQuery()
                End Using
                Return ID_User

            Catch ex As Exception
                General.OnException(ex)
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Passing Nothing for the name makes the ID the only usable key.
        ''' </summary>
        Public Function [Select](ByVal ID_User As Integer) As IDataReader
            Return [Select](ID_User, Nothing)
        End Function

        Public Function [Select](ByVal Username As String) As IDataReader
            ' Passing -1 makes the ID non-positive, so the name is the lookup key.
            Return [Select](-1, Username)
        End Function

        ''' <summary>
        ''' Both parameters are always sent, with one of them a placeholder. The call is refused
        ''' only when neither key is usable.
        ''' </summary>
        Private Function [Select](ByVal ID_User As Integer, ByVal Username As String) As IDataReader
            Try
                If (ID_User <= 0 AndAlso String.IsNullOrEmpty(Username)) Then
                    Return Nothing
                End If

                Using cmd As SqlCommand = New SqlCommand(SQL_SP_SELECT, m_Connection)
                    cmd.CommandType = CommandType.StoredProcedure
                    With cmd.Parameters
                        .Add("@ID_User", SqlDbType.Int).Value = ID_User
                        .Add("@Username", SqlDbType.NVarChar).Value = Helper.ToParameterValue(Username)
                    End With
                    ConnectionOpen()
                    Dim r As SqlDataReader
                    r = cmd.ExecuteReader(CommandBehavior.SingleRow)
                    If (r Is Nothing) Then
                        Return Nothing
                    End If
                    ' The reader is returned positioned on the single row, and the caller must
                    ' dispose it.
                    If Not (r.HasRows AndAlso r.Read) Then
                        r.Dispose()
                        Return Nothing
                    End If
                    Return r
                End Using

            Catch ex As Exception
                General.OnException(ex)
            End Try
            Return Nothing
        End Function
#End Region

    End Class
End Namespace
