' Appends timestamped entries to a daily text log under a given folder and reports success as a
' Boolean. An empty folder turns logging off, and the folder is created on first use.
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient

Imports System.IO
Imports System.Xml.Serialization
Module UtilModule
    Friend Function WriteDataLogFile(ByVal logFolder As String, ByVal logHeader As String, ByVal logDetail As String) As Boolean
        Dim logFileName, logDirFullPath, logFullPathFileName As String
        Dim fileStream As FileStream = Nothing
        Dim logStreamWriter As StreamWriter
        Dim defaultCultureInfo As System.Globalization.CultureInfo
        Dim fileSeparate As String

        fileSeparate = System.IO.Path.DirectorySeparatorChar
        defaultCultureInfo = System.Globalization.CultureInfo.InvariantCulture

        If logFolder = "" Then
            Return True
        End If
        logDirFullPath = logFolder & fileSeparate
        If Not Directory.Exists(logDirFullPath) Then
            Directory.CreateDirectory(logDirFullPath)
        End If

        ' Each day gets its own file, and FileMode.Append adds to that day's file. The name embeds
        ' day, month and year through the invariant culture, so it does not vary with the
        ' machine's locale.
        logFileName = "ExportCenterDB_Log_" & Now.ToString("ddMMyyyy", defaultCultureInfo) & ".txt"
        logFullPathFileName = logDirFullPath & fileSeparate & logFileName
        Try
            fileStream = New FileStream(logFullPathFileName, FileMode.Append, FileAccess.Write, FileShare.Write)
            logStreamWriter = New StreamWriter(fileStream)

            logStreamWriter.WriteLine(Now.ToString("dd-MM-yyyy HH:mm:ss:fff", defaultCultureInfo) & " : " & logHeader)

            ' A separator line follows whenever logDetail is non-empty, even if it is only
            ' whitespace: "   " writes no detail line but still writes the dashes.
            If logDetail <> "" Then
                If Trim(logDetail) <> "" Then
                    logStreamWriter.WriteLine(logDetail)
                End If
                logStreamWriter.WriteLine("--------------------------------------------------------------------------------")
            End If
            ' Closing the writer first flushes its buffer into the stream before the stream itself
            ' is closed.
            logStreamWriter.Close()
            fileStream.Close()
        Catch ex As Exception
            ' Errors while opening or writing the file return False instead of propagating. The
            ' file is closed all the same, and an error while closing it is dropped too.
            Try
                If fileStream IsNot Nothing Then fileStream.Close()
            Catch
            End Try
            Return False
        End Try

        Return True
    End Function

End Module
