' Stand-in for the POS library POSMySQL (class POSControl.CDBUtil), which is not to be had here.
' It holds only the members that the pages call and runs them against the database that the
' site's web.config names under the connection string "POS".
Imports System.Configuration
Imports System.Data
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil

        Public Function EstablishConnection() As MySqlConnection
            Dim cnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("POS").ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using adapter As New MySqlDataAdapter(sql, cnn)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        ' Runs one statement, or several joined with ";", and returns the rows they affected.
        Public Function sqlExecute(ByVal sql As String, ByVal cnn As MySqlConnection) As Integer
            Using cmd As New MySqlCommand(sql, cnn)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

    End Class
End Namespace
