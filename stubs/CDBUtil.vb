' Stand-in for POSMySQL.POSControl.CDBUtil, part of an outside assembly that can't be had here.
' Called members only: it runs the caller's SQL on MySql.Data against the given connection and
' transaction.
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    Public Class CDBUtil
        ''' <summary>
        ''' Runs a query and returns its rows in a writable DataTable.
        ''' </summary>
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, Optional ByVal trans As MySqlTransaction = Nothing) As DataTable
            Dim dt As New DataTable
            Using cmd As New MySqlCommand(sql, cnn, trans), adapter As New MySqlDataAdapter(cmd)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Runs a statement and returns the rows it affected; an error throws to the caller.
        ''' </summary>
        Public Function sqlExecute(ByVal sql As String, ByVal cnn As MySqlConnection, Optional ByVal trans As MySqlTransaction = Nothing) As Integer
            Using cmd As New MySqlCommand(sql, cnn, trans)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
    End Class
End Namespace
