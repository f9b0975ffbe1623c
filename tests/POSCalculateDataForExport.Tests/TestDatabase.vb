Imports MySql.Data.MySqlClient

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens pos_shop and pos_center (the MariaDB of db/setup.sh) for one test, emptied of rows, and
''' gives the arguments every export function takes.
''' </summary>
Public MustInherit Class TestDatabase
    Implements IDisposable

    Protected ReadOnly dbUtil As New POSMySQL.POSControl.CDBUtil
    Protected ReadOnly shop As MySqlConnection = Open("POS_SHOP_DB", "pos_shop")
    Protected ReadOnly center As MySqlConnection = Open("POS_CENTER_DB", "pos_center")
    Protected ReadOnly logFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "pos-export-test-" & Guid.NewGuid().ToString("N"))
    Protected resultText As String = ""

    Protected Sub New()
        For Each cnn As MySqlConnection In New MySqlConnection() {shop, center}
            For Each row As DataRow In Query(cnn, "SELECT TABLE_NAME FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE()").Rows
                Exec(cnn, "DELETE FROM `" & row(0) & "`")
            Next
        Next
    End Sub

    Private Shared Function Open(ByVal name As String, ByVal database As String) As MySqlConnection
        Dim setting As String = Environment.GetEnvironmentVariable(name)
        If String.IsNullOrEmpty(setting) Then setting = "Server=127.0.0.1;Database=" & database & ";Uid=pos;Pwd=pos;"
        Dim cnn As New MySqlConnection(setting)
        cnn.Open()
        Return cnn
    End Function

    Protected Shared Sub Exec(ByVal cnn As MySqlConnection, ByVal sql As String, ParamArray values As Object())
        Using cmd As New MySqlCommand(sql, cnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Protected Shared Function Query(ByVal cnn As MySqlConnection, ByVal sql As String) As DataTable
        Dim dt As New DataTable
        Using adapter As New MySqlDataAdapter(sql, cnn)
            adapter.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' The rows of a query, each as its values joined with "|".
    ''' </summary>
    Protected Shared Function Rows(ByVal cnn As MySqlConnection, ByVal sql As String) As String()
        Return Query(cnn, sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))).ToArray()
    End Function

    ''' <summary>
    ''' Runs a check while a table, or with a column name one of its columns, is renamed away, and
    ''' renames it back after.
    ''' </summary>
    Protected Shared Sub WhileRenamed(ByVal cnn As MySqlConnection, ByVal table As String, ByVal column As String, ByVal check As Action)
        Dim rename As Func(Of String, String, String) = Function(fromName, toName) If(column = "", "RENAME TABLE " & fromName & " TO " & toName, "ALTER TABLE " & table & " RENAME COLUMN " & fromName & " TO " & toName)
        Dim name As String = If(column = "", table, column)
        Exec(cnn, rename(name, name & "Away"))
        Try
            check()
        Finally
            Exec(cnn, rename(name & "Away", name))
        End Try
    End Sub

    ''' <summary>
    ''' Runs a check under a culture that writes decimals with a comma, as a caller's machine may.
    ''' </summary>
    Protected Shared Sub UnderCommaCulture(ByVal check As Action)
        Dim callerCulture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            check()
        Finally
            Globalization.CultureInfo.CurrentCulture = callerCulture
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        shop.Dispose()
        center.Dispose()
        If IO.Directory.Exists(logFolder) Then IO.Directory.Delete(logFolder, True)
    End Sub
End Class
