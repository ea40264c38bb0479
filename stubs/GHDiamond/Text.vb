' Stand-in for the maker's GHDiamond.Text.
Imports System.Globalization

Namespace Text

    Public Module StringHelper
        ' Reads a decimal number, or a hexadecimal one after "0x"; UInt64.MaxValue where s holds neither.
        Public Function TryParseUInt64(ByVal s As String) As UInt64
            Dim value As UInt64
            If s IsNot Nothing AndAlso s.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
                If UInt64.TryParse(s.Substring(2), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, value) Then Return value
            ElseIf UInt64.TryParse(s, NumberStyles.None, CultureInfo.InvariantCulture, value) Then
                Return value
            End If
            Return UInt64.MaxValue
        End Function
    End Module

End Namespace
