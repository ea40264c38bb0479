' Stand-in for the maker's GHDiamond.Data: the base of the site's typed data adapters.
Namespace Data

    Public MustInherit Class TypedDataAdapter
        Implements IDisposable

        Protected m_Connection As IDbConnection

        Protected Sub ConnectionOpen()
            If m_Connection.State <> ConnectionState.Open Then m_Connection.Open()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_Connection IsNot Nothing Then m_Connection.Dispose()
        End Sub
    End Class

    Public Module Helper
        ' A missing or empty value goes to the database as NULL.
        Public Function ToParameterValue(ByVal value As String) As Object
            If String.IsNullOrEmpty(value) Then Return DBNull.Value
            Return value
        End Function
    End Module

End Namespace
