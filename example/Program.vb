' The caller's part: opens the shop and central connections, creates a CDBUtil and calls the
' POSCalculateDataForExport function named by the first argument with the rest of the arguments.
' Usage: dotnet run --project example -- <FunctionName> <arguments in the function's order>
' (dates as yyyy-MM-dd; the CDBUtil, the connections and resultText are left out).
Imports System.Globalization
Imports System.Reflection
Imports MySql.Data.MySqlClient

Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("Usage: <FunctionName> <arguments>")
            Return 2
        End If
        Dim method As MethodInfo = GetType(POSCalculateDataForExport.POSCalculateDataForExport).GetMethod(args(0))
        If method Is Nothing Then
            Console.WriteLine("No such function: " & args(0))
            Return 2
        End If
        Using objCnn As New MySqlConnection(Setting("POS_SHOP_DB", "pos_shop")), objCenterCnn As New MySqlConnection(Setting("POS_CENTER_DB", "pos_center"))
            objCnn.Open()
            objCenterCnn.Open()
            Dim parameters As ParameterInfo() = method.GetParameters()
            Dim values(parameters.Length - 1) As Object
            Dim argIndex As Integer = 1
            For i As Integer = 0 To parameters.Length - 1
                Select Case parameters(i).Name
                    Case "dbUtil"
                        values(i) = New POSMySQL.POSControl.CDBUtil
                    Case "objCnn"
                        values(i) = objCnn
                    Case "objCenterCnn"
                        values(i) = objCenterCnn
                    Case "resultText"
                        values(i) = ""
                    Case Else
                        values(i) = ToArgument(args(argIndex), parameters(i).ParameterType)
                        argIndex += 1
                End Select
            Next
            Dim result As Object = method.Invoke(Nothing, values)
            Console.WriteLine(result)
            Console.WriteLine(values(parameters.Length - 1))
        End Using
        Return 0
    End Function

    Private Function Setting(ByVal name As String, ByVal database As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        If String.IsNullOrEmpty(value) Then value = "Server=127.0.0.1;Database=" & database & ";Uid=pos;Pwd=pos;"
        Return value
    End Function

    Private Function ToArgument(ByVal text As String, ByVal type As Type) As Object
        If type Is GetType(Date) Then Return Date.ParseExact(text, "yyyy-MM-dd", CultureInfo.InvariantCulture)
        Return Convert.ChangeType(text, type, CultureInfo.InvariantCulture)
    End Function
End Module
