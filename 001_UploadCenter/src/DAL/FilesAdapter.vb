Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports GHDiamond
Imports GHDiamond.Data

Namespace DAL
    ''' <summary>
    ''' Reads and creates file records, each protected by a random Int16 password. The download page
    ''' and the download handler compare that password with the "p1" query value.
    ''' </summary>
    Public Class FilesAdapter
        Inherits GHDiamond.Data.TypedDataAdapter

#Region "A. Connection"
        Private Const SQL_SP_INSERT As String = "Files_INSERT"
        Private Const SQL_SP_SELECT As String = "Files_SELECT"
        Private m_Connection As SqlConnection
#End Region

        Public Sub New()
            m_Connection = General.CreateConnection()
            MyBase.m_Connection = m_Connection
        End Sub

#Region "B. CRUS"
        Public Function Insert(ByVal Name As String, ByVal Extension As String, ByVal Size As Int64) As Int64
            Try
                Dim ID As Int64 = 0
                Using cmd As SqlCommand = New SqlCommand(SQL_SP_INSERT, m_Connection)
                    cmd.CommandType = CommandType.StoredProcedure
                    With cmd.Parameters
                        .Add("@Name", SqlDbType.NVarChar).Value = Helper.ToParameterValue(Name)
                        .Add("@Extension", SqlDbType.NVarChar).Value = Helper.ToParameterValue(Extension)
                        .Add("@Size", SqlDbType.BigInt).Value = Size
                        ' The password is generated here and stored with the row, not returned.
                        ' Callers read it back through Select.
                        .Add("@Password", SqlDbType.SmallInt).Value = General.CreateRandInt16()
                    End With
                    ConnectionOpen()
                    ' The stored procedure's scalar result is taken as the new ID. A DBNull result
                    ' makes CLng throw, which is caught, logged and turned into 0.
                    ID = CLng(cmd.ExecuteScalar())
                    If (ID <= 0) Then
                        Return 0
                    End If
                End Using
                Return ID

            Catch ex As Exception
                General.OnException(ex)
            End Try
            Return 0
        End Function

        Public Function [Select]() As IDataReader
            Try
                Using cmd As SqlCommand = New SqlCommand(SQL_SP_SELECT, m_Connection)
                    cmd.CommandType = CommandType.StoredProcedure
                    With cmd.Parameters
                        .Add("@ID_File", SqlDbType.BigInt).Value = 0L
                    End With
                    ConnectionOpen()
                    Dim r As SqlDataReader = cmd.ExecuteReader()
                    If (r Is Nothing) Then
                        Return Nothing
                    End If
                    ' An empty result gives Nothing instead of an empty reader, so callers must
                    ' accept Nothing.
                    If Not (r.HasRows) Then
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

        ''' <summary>
        ''' Unlike the listing overload, this one calls Read, so callers can index columns directly.
        ''' The caller must dispose the returned reader.
        ''' </summary>
        Public Function [Select](ByVal ID_File As Int64) As IDataReader
            Try
                ' Non-positive IDs are rejected without a database round trip.
                If (ID_File <= 0) Then
                    Return Nothing
                End If
                Using cmd As SqlCommand = New SqlCommand(SQL_SP_SELECT, m_Connection)
                    cmd.CommandType = CommandType.StoredProcedure
                    With cmd.Parameters
                        .Add("@ID_File", SqlDbType.BigInt).Value = ID_File
                    End With
                    ConnectionOpen()
                    Dim r As SqlDataReader = cmd.ExecuteReader(CommandBehavior.SingleRow)
                    If (r Is Nothing) Then
                        Return Nothing
                    End If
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
