' Stand-in for the POS library POSDBSQLFront (module POSUtilSQL), which is not to be had here.
' Only the members that the pages call.
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSDBSQLFront
    Public Module POSUtilSQL

        Public Function GetServerCurrentDateTime(ByVal db As CDBUtil, ByVal cnn As MySqlConnection) As DateTime
            Return CDate(db.List("SELECT NOW() AS CurrentDateTime", cnn).Rows(0)("CurrentDateTime"))
        End Function

        Public Function IsTableExist(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal tableName As String) As Boolean
            Return CountSchemaRows("SELECT COUNT(*) FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = LOWER(@TableName)", cnn, tableName, "") > 0
        End Function

        Public Function IsFieldNameExist(ByVal db As CDBUtil, ByVal cnn As MySqlConnection, ByVal tableName As String, ByVal fieldName As String) As Boolean
            Return CountSchemaRows("SELECT COUNT(*) FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = LOWER(@TableName) AND COLUMN_NAME = @FieldName", cnn, tableName, fieldName) > 0
        End Function

        Private Function CountSchemaRows(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal tableName As String, ByVal fieldName As String) As Integer
            Using cmd As New MySqlCommand(sql, cnn)
                cmd.Parameters.AddWithValue("@TableName", tableName)
                cmd.Parameters.AddWithValue("@FieldName", fieldName)
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Function

    End Module
End Namespace
