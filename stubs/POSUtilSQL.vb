' Stand-in for POSDBSQLFront.POSUtilSQL, part of an outside assembly that can't be had here.
' Called members only: each one asks the database server behind the given connection.
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSDBSQLFront
    Public Class POSUtilSQL
        Public Shared Function GetServerCurrentDateTime(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection) As Date
            Return CDate(dbUtil.List("SELECT NOW()", objCnn).Rows(0)(0))
        End Function

        ''' <summary>
        ''' The table's columns, with no rows.
        ''' </summary>
        Public Shared Function GetTableInfo(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal tableName As String) As DataTable
            Return dbUtil.List("SELECT * FROM `" & tableName.Replace("`", "``") & "` LIMIT 0", objCnn)
        End Function

        Public Shared Function IsTableExist(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal tableName As String) As Boolean
            Using cmd As New MySqlCommand("SELECT COUNT(*) FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = @name", objCnn)
                cmd.Parameters.AddWithValue("@name", tableName)
                Return CInt(cmd.ExecuteScalar()) > 0
            End Using
        End Function

        Public Shared Function IsFieldNameExist(ByVal dt As DataTable, ByVal fieldName As String) As Boolean
            Return pRoMiSeUtil.pRoMiSeUtil.HasFieldInDataTable(dt, fieldName)
        End Function

        ''' <summary>
        ''' Records an error text with the server time in the shop's ErrorDetail table.
        ''' </summary>
        Public Shared Function InsertErrorDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal errorText As String) As Integer
            Using cmd As New MySqlCommand("INSERT INTO ErrorDetail(ErrorDateTime, ErrorDetail) VALUES (NOW(), @text)", objCnn)
                cmd.Parameters.AddWithValue("@text", errorText)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' The shop's main settings row (YearSetting), from the Property table; it may hold no row.
        ''' </summary>
        Public Shared Function GetMainProperty(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
            Return dbUtil.List("SELECT * FROM Property", objCnn)
        End Function
    End Class
End Namespace
