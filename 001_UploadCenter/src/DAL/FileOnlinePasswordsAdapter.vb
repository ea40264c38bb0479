Imports System
Imports System.Data
Imports System.Data.SqlClient

Namespace DAL
    ''' <summary>
    ''' Issues and checks one-time download tokens. Insert stores a random password for a file and
    ''' returns the row ID with that password packed into the high bits. Select unpacks such a token
    ''' and accepts it only if the packed password matches the stored one.
    ''' </summary>
    Public Class FileOnlinePasswordsAdapter
        Inherits GHDiamond.Data.TypedDataAdapter

#Region "A. Connection"
        Private Const SQL_SP_INSERT As String = "FileOnlinePasswords_INSERT"
        Private Const SQL_SP_SELECT As String = "FileOnlinePasswords_SELECT"
        Private Const SQL_SP_REFRESH As String = "FileOnlinePasswords_REFRESH"

        ''' <summary>
        ''' Each adapter instance owns its own connection. It is handed to the base class so that
        ''' the inherited ConnectionOpen opens this same connection before a command runs.
        ''' </summary>
        Private m_Connection As SqlConnection
#End Region

        Public Sub New()
            m_Connection = General.CreateConnection()
            MyBase.m_Connection = m_Connection
        End Sub

#Region "B. CRUDS"
        Public Function Insert(ByVal ID_File As Int64) As Int64
            Try
                Dim ID As Int64 = 0
                ' CreateRandInt16 yields a value from 1 to 32766, so the value shifted left by 48
                ' keeps the Int64 result positive.
                Dim OnlinePassword As Int16 = General.CreateRandInt16()
                Using cmd As SqlCommand = New SqlCommand(SQL_SP_INSERT, m_Connection)
                    cmd.CommandType = CommandType.StoredProcedure
                    With cmd.Parameters
                        .Add("@ID_File", SqlDbType.BigInt).Value = ID_File
                        .Add("@OnlinePassword", SqlDbType.SmallInt).Value = OnlinePassword
                        .Add("@ID_User", SqlDbType.BigInt).Value = General.ID_User()
                    End With
                    ConnectionOpen()
                    ID = CLng(cmd.ExecuteScalar())
                    If (ID <= 0) Then
                        Return 0
                    End If
                End Using
                ' The row ID sits in the low 48 bits and the password in the bits above. For
                ' example, ID 5 with password 3 gives 0x0003000000000005. The two fields stay
                ' apart only while the ID is below 2^48.
                Return ID Or CLng(OnlinePassword) << 48

            Catch ex As Exception
                General.OnException(ex)
            End Try
            ' Reached after a logged exception, so failure always comes back as 0 rather than an
            ' exception.
            Return 0
        End Function

        Public Function [Select](ByVal ID_FileOnlinePassword As Int64) As IDataReader
            Try
                If (ID_FileOnlinePassword <= 0) Then
                    Return Nothing
                End If
                Using cmd As SqlCommand = New SqlCommand(SQL_SP_SELECT, m_Connection)
                    cmd.CommandType = CommandType.StoredProcedure
                    With cmd.Parameters
                        ' Masking keeps only the low 48 bits, which recovers the row ID from a
                        ' packed token.
                        .Add("@ID_FileOnlinePassword", SqlDbType.BigInt).Value = ID_FileOnlinePassword And &HFFFFFFFFFFFFL
                    End With
                    ConnectionOpen()
                    Dim r As SqlDataReader
                    ' The reader outlives the disposed command and is already positioned on its
                    ' row. The caller owns it and must dispose it.
                    r = cmd.ExecuteReader(CommandBehavior.SingleRow)
                    If (r Is Nothing) Then
                        Return Nothing
                    End If
                    If Not (r.HasRows AndAlso r.Read) Then
                        r.Dispose()
                        Return Nothing
                    End If
                    ' Shifting right by 48 recovers the packed password; for example,
                    ' 0x0003000000000005 gives 3. A mismatch rejects the token even when the row
                    ' exists.
                    If Not (CShort(ID_FileOnlinePassword >> 48) = CShort(r("OnlinePassword"))) Then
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
