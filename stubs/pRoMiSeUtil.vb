' Stand-in for the POS library pRoMiSeUtil, which is not to be had here. Only the members that
' the pages call: SQL literals, written with the invariant culture.
Imports System.Globalization

Namespace pRoMiSeUtil
    Public Module pRoMiSeUtil

        Public Function FormatDateTimeForMySQL(ByVal value As DateTime) As String
            Return "'" & value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function

        Public Function FormatDateForMySQL(ByVal value As DateTime) As String
            Return "'" & value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
        End Function

        ' Escapes a value that the caller puts between single quotes.
        Public Function ReplaceSuitableStringForSQL(ByVal value As String) As String
            Return value.Replace("\", "\\").Replace("'", "''")
        End Function

    End Module
End Namespace
