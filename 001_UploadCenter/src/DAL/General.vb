Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Web.Configuration
Imports GHDiamond
Imports GHDiamond.Data
Imports GHDiamond.Web.UsersOnline

Namespace DAL
    ''' <summary>
    ''' Shared helpers for the data adapters: a connection factory, a random password source, the
    ''' current user's ID and exception logging.
    ''' </summary>
    Public Module General

#Region "A. Connection"
        ''' <summary>
        ''' Cached after the first non-empty read of the "CSMain" connection string. While that
        ''' setting is missing or empty, the field stays Nothing, every call retries, and callers
        ''' receive Nothing.
        ''' </summary>
        Private m_ConnectionString As String
        ''' <summary>
        ''' Created lazily and shared by all callers. GetBytes is called under a lock on it.
        ''' </summary>
        Private m_Random As RandomNumberGenerator

        Public Function CreateConnection() As SqlConnection
            If (m_ConnectionString Is Nothing) Then
                Dim cs As String = WebConfigurationManager.ConnectionStrings("CSMain").ConnectionString
                If (String.IsNullOrEmpty(cs)) Then
                    Return Nothing
                End If
                m_ConnectionString = cs
            End If
            Return New SqlConnection(m_ConnectionString)
        End Function
#End Region

#Region "C. Usable Tools"
        Public Function CreateRandInt16() As Int16
            Try
                If (m_Random Is Nothing) Then
                    m_Random = RandomNumberGenerator.Create()
                End If
                Dim r As Int16
                Dim buffer(1) As Byte
                SyncLock m_Random
                    m_Random.GetBytes(buffer)
                End SyncLock
                ' Two random bytes are read as an unsigned 16-bit value and mapped into 1..32766.
                ' For example, 0 gives 1, and 65535 gives 65535 Mod 32766 + 1 = 4.
                r = CShort(BitConverter.ToUInt16(buffer, 0) Mod 32766 + 1)
                If (r > 0) Then
                    Return r
                End If
            Catch ex As Exception
                OnException(ex)
            End Try
            ' Fallback value, returned only after an exception has been logged.
            Return 1234
        End Function

        ''' <summary>
        ''' Returns 0 for anonymous users, for a non-positive ID, or when reading the current user
        ''' throws.
        ''' </summary>
        Public Function ID_User() As Integer
            Try
                Dim u As IUser = IUser.Current
                If (u Is Nothing OrElse u.ID_User <= 0) Then
                    Return 0
                End If
                Return u.ID_User
            Catch ex As Exception
                OnException(ex)
            End Try
            Return 0
        End Function
#End Region

#Region "D. Exception Handler"
        ''' <summary>
        ''' The exception is only traced, never rethrown, so every caller goes on to return its own
        ''' fallback value.
        ''' </summary>
        Public Sub OnException(ByVal ex As Exception)
            Diagnostics.Trace.TraceError(ex.ToString())
        End Sub
#End Region

    End Module
End Namespace
