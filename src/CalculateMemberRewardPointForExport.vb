' Copies member details, reward point summaries, reward point history and redeem transactions from
' the local database into a central database, for records picked by a start and end date. Each of
' the three Friend processes reads rows through objCnn. It turns every DataRow into an export
' object with a private Set...ForExport helper that replaces DBNull with defaults, and collects
' those objects in a list. When forCenterDB is False the process stops at that point and returns
' True without writing anything. Otherwise it opens a serializable transaction on objCenterCnn,
' deletes the matching central rows in batches, inserts the new rows as multi-row value lists, and
' then commits or rolls back everything as one unit. A failure returns False with the reason in
' resultText and is recorded in the local error table and the log folder; the member and reward
' processes also write a central export log row.
Imports POSMySQL.POSControl
Imports pRoMiSeUtil.pRoMiSeUtil
Imports System.Text
Imports POSDBSQLFront.POSUtilSQL
Imports POSCalculateDataForExport.CalculateDataSQL
Imports POSCalculateDataForExport.UtilModule

''' <summary>
''' Holds no module-level fields; each process keeps its lists, batches, timestamps and transaction
''' in locals.
''' </summary>
Module CalculateMemberRewardPointForExport
    ''' <summary>
    ''' Exports member detail rows to the central database. Returns True on success or when
    ''' forCenterDB is False. Returns False with resultText set when a row cannot be converted or
    ''' when any central delete or insert throws.
    ''' </summary>
    Friend Function CalculateMemberDataForExportProcess(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                        ByVal objCenterCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal startDate As DateTime, ByVal endDate As DateTime, _
                                                        ByVal forCenterDB As Boolean, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        ' Start time of the run, taken from the target server's clock before any work. It is
        ' passed with the finish time to the central export log on both success and failure.
        Dim updateDateTimeStr As String
        If forCenterDB = True Then
            updateDateTimeStr = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        Else
            updateDateTimeStr = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        End If

        ' The language for exported names comes from the sale setting. With no setting row, or no
        ' LangIDForExport column, it falls back to 2. Its only use is as an argument to
        ' GetMemberDetail.
        Dim dtSaleSetting As DataTable = GetExportSaleSetting(dbUtil, objCnn)
        Dim langID As Integer
        If dtSaleSetting.Rows.Count = 0 Then
            langID = 2
        Else
            If dtSaleSetting.Columns.Contains("LangIDForExport") = True Then
                langID = CInt(dtSaleSetting.Rows(0).Item("LangIDForExport"))
            Else
                langID = 2
            End If
        End If

        Dim tableNameStr As String = "Get Member Data For Export"
        ' The query window runs from startDate to the day after endDate, both as date-only
        ' strings. When startDate equals endDate, the upper string is therefore the following day.
        Dim startDateForQueryStr As String = FormatDateForMySQL(startDate)
        Dim endDateForQueryStr As String = FormatDateForMySQL(endDate.AddDays(1))
        Dim dtDetail As DataTable
        ' Progress lines go to the log folder only in center mode; local mode writes no log
        ' entries on its success path.
        If forCenterDB = True Then WriteDataLogFile(writeLogFolder, tableNameStr, "")
        dtDetail = GetMemberDetail(dbUtil, objCnn, startDateForQueryStr, endDateForQueryStr, langID)

        tableNameStr = "Set Member Data And Add To List"
        If forCenterDB = True Then WriteDataLogFile(writeLogFolder, tableNameStr, "")
        ' mData is passed ByRef and SetMemberDataForExport replaces it with a new object on every
        ' call, so each list entry is a distinct instance even though the variable is reused.
        Dim memberDataList As List(Of Export_Member_Data) = New List(Of Export_Member_Data)
        Dim mData As Export_Member_Data = New Export_Member_Data
        For i As Integer = 0 To dtDetail.Rows.Count - 1
            ' The first row that fails conversion aborts the whole export before any central
            ' write, and resultText keeps the exception text set by the helper.
            If SetMemberDataForExport(dbUtil, objCnn, dtDetail.Rows(i), forCenterDB, mData, resultText) = False Then
                Return False
            Else
                memberDataList.Add(mData)
            End If
        Next

        'Insert To DB
        tableNameStr = "Insert MemberData To DB"
        ' Timestamp stamped into every inserted central row. It is read from the local server,
        ' while updateDateTimeStr came from the center server in this mode.
        Dim updateDateStr As String = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        ' In local mode the rows are only read and converted; the list is dropped and the function
        ' reports success with an empty resultText.
        If forCenterDB = False Then
            resultText = ""
            Return True
        End If
        WriteDataLogFile(writeLogFolder, tableNameStr, "")
        Dim objTran As MySql.Data.MySqlClient.MySqlTransaction
        ' Export type code written to the central log for member detail; the reward process uses
        ' 4.
        Dim REWARD_EXPORT_TYPE_MEMBER_DETAIL As Integer = 3
        Dim updateDateTimeServer As String
        ' Serializable isolation on the center connection. Every delete and insert below receives
        ' objTran, so all batches of delete-then-insert commit or roll back together.
        objTran = objCenterCnn.BeginTransaction(IsolationLevel.Serializable)
        Try
            Dim deleteExportMember_MemberDetailStr As String
            Dim runningCount As Integer
            Dim validToDoProcess As Boolean

            'Delete Current Data
            tableNameStr = "Delete Member Data Into DB"
            runningCount = 0
            Dim stb_DeleteExportMember_MemberDetailStr As StringBuilder = New StringBuilder

            ' The loop runs one step past the last index: at i = Count it flushes the remaining
            ' batch and exits before reading an item. A flush is tested before appending and fires
            ' once runningCount > 5000, so each batch holds up to 5001 IDs. For example, 12000
            ' members are deleted in batches of 5001, 5001 and 1998 IDs.
            For i As Integer = 0 To memberDataList.Count

                ' i = 0 never flushes because nothing has been appended yet; with an empty list
                ' the loop also exits at this step.
                If i = 0 Then
                    validToDoProcess = False
                ElseIf i = memberDataList.Count Then
                    validToDoProcess = True
                ElseIf runningCount > 5000 Then
                    validToDoProcess = True
                Else
                    validToDoProcess = False
                End If

                If validToDoProcess = True Then
                    deleteExportMember_MemberDetailStr = stb_DeleteExportMember_MemberDetailStr.ToString
                    ' The check keeps an empty ID list from reaching the delete helper. Mid then
                    ' drops the trailing comma and space left by the last Append, so "5, 7, "
                    ' becomes "5, 7".
                    If deleteExportMember_MemberDetailStr <> "" Then
                        deleteExportMember_MemberDetailStr = Mid(deleteExportMember_MemberDetailStr, 1, Len(deleteExportMember_MemberDetailStr) - 2)
                        DeleteExportMember_MemberDetail(dbUtil, objCenterCnn, objTran, deleteExportMember_MemberDetailStr)
                    End If

                    stb_DeleteExportMember_MemberDetailStr = New StringBuilder
                    runningCount = 0
                End If

                If i = memberDataList.Count Then
                    Exit For
                End If

                mData = memberDataList.Item(i)
                ' Member IDs go in unquoted as a comma-separated list for
                ' DeleteExportMember_MemberDetail.
                stb_DeleteExportMember_MemberDetailStr.Append(CStr(mData.MemberID) & ", ")
                runningCount += 1
            Next


            'Add Data
            tableNameStr = "Add Member Data Into DB"
            Dim addMemberDetailStr As String
            Dim stb_AddMemberDetailStr As StringBuilder = New StringBuilder
            Dim updateDateForString As String
            Dim birthDayForStr As String
            Dim expirationDateForInsert As String
            Dim inputDateForString As String
            runningCount = 0
            ' Inserts use the same past-the-end loop but flush when runningCount > 3000, so each
            ' INSERT carries up to 3001 rows. For example, 7000 members are inserted in batches of
            ' 3001, 3001 and 998.
            For i As Integer = 0 To memberDataList.Count
                If i = 0 Then
                    validToDoProcess = False
                ElseIf runningCount > 3000 Then
                    validToDoProcess = True
                ElseIf i = memberDataList.Count Then
                    validToDoProcess = True
                Else
                    validToDoProcess = False
                End If

                If validToDoProcess = True Then
                    addMemberDetailStr = stb_AddMemberDetailStr.ToString
                    ' A flush only happens after at least one row has been appended since the last
                    ' reset, so the string here is never empty before its trailing ", " is cut.
                    addMemberDetailStr = Mid(addMemberDetailStr, 1, Len(addMemberDetailStr) - 2)
                    AddDataForExportMember_MemberDetail_ForCenterDB(dbUtil, objCenterCnn, objTran, addMemberDetailStr)

                    stb_AddMemberDetailStr = New StringBuilder
                    runningCount = 0
                End If

                If i = memberDataList.Count Then
                    Exit For
                End If

                mData = memberDataList.Item(i)

                ' A date equal to the #12:00:00 AM# default stands for a DBNull read by
                ' SetMemberDataForExport and is written as the unquoted SQL NULL. Other dates are
                ' formatted for MySQL.
                If mData.BirthDay = #12:00:00 AM# Then
                    birthDayForStr = "NULL"
                Else
                    ' BirthDay and ExpireDate are written as dates only, while InputDate and
                    ' UpdateDate below keep their time of day.
                    birthDayForStr = FormatDateForMySQL(mData.BirthDay)
                End If

                If mData.ExpireDate = #12:00:00 AM# Then
                    expirationDateForInsert = "NULL"
                Else
                    expirationDateForInsert = FormatDateForMySQL(mData.ExpireDate)
                End If

                If mData.InputDate = #12:00:00 AM# Then
                    inputDateForString = "NULL"
                Else
                    inputDateForString = FormatDateTimeForMySQL(mData.InputDate)
                End If

                If mData.UpdateDate = #12:00:00 AM# Then
                    updateDateForString = "NULL"
                Else
                    updateDateForString = FormatDateTimeForMySQL(mData.UpdateDate)
                End If

                ' Each member becomes one parenthesised value tuple followed by ", ".
                ' updateDateStr adds the same export timestamp to every row of this run.
                stb_AddMemberDetailStr.Append("(" _
                & StringForExportMember_MemberDetail_ForCenterDB(mData.MemberID, mData.MemberGroupID, mData.MemberGroupCode, mData.MemberGroupName, _
                                                                 mData.MemberCode, mData.Gender, mData.FirstName, mData.LastName, _
                                                                 mData.Address1, mData.Address2, mData.City, mData.ProviceID, mData.ProvinceName, mData.ZipCode, _
                                                                 mData.Telephone, mData.Mobile, mData.Fax, mData.EMail, birthDayForStr, expirationDateForInsert, _
                                                                 mData.IDCardNumber, mData.InsertAtShopID, mData.InsertAtShopCode, mData.InsertAtShopName, inputDateForString, updateDateForString, updateDateStr _
                                                                 ) & "), ")
                runningCount += 1
            Next

            ' The commit runs only after all delete and insert batches have run, so the center
            ' never keeps part of a member export.
            objTran.Commit()
            tableNameStr = "Success"
        Catch ex As Exception
            ' An exception from any batch rolls back every delete and insert of this run. The
            ' failure is then recorded in the local error table, the log folder and a central log
            ' row.
            objTran.Rollback()
            resultText = tableNameStr & " : " & ex.ToString
            InsertErrorDetail(dbUtil, objCnn, "Calculate Data For Member Data To CenterDB Failed : " & resultText)
            WriteDataLogFile(writeLogFolder, resultText, " ")
            ' The failure log row is written on objCenterCnn after the rollback, outside the
            ' transaction, with status 0 and the exception text.
            updateDateTimeServer = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
            InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, REWARD_EXPORT_TYPE_MEMBER_DETAIL, updateDateTimeStr, updateDateTimeServer, resultText, 0)
            Return False
        End Try

        ' The success log row carries status 1, an empty message, and the start and finish times
        ' from the center server.
        updateDateTimeServer = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, REWARD_EXPORT_TYPE_MEMBER_DETAIL, updateDateTimeStr, updateDateTimeServer, "", 1)

        tableNameStr = "Export MemberData For CenterDB : Success."
        WriteDataLogFile(writeLogFolder, tableNameStr, "")

        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Builds a fresh Export_Member_Data from one member row. Nullable text columns become "" and
    ''' the gender and province columns become 0. These defaults are written back into the DataRow
    ''' itself before copying, so the source table changes too. Nullable dates become the #12:00:00
    ''' AM# default, which the insert step turns back into NULL.
    ''' </summary>
    Private Function SetMemberDataForExport(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                             ByVal rMemberData As DataRow, ByVal forCenterDB As Boolean, _
                                             ByRef mData As Export_Member_Data, ByRef resultText As String) As Boolean
        ' Replaces the caller's object, so the caller's variable points at a new instance after
        ' each call, even when the method fails part way.
        mData = New Export_Member_Data
        Try
            If IsDBNull(rMemberData.Item("MemberGroupCode")) = True Then rMemberData.Item("MemberGroupCode") = ""
            If IsDBNull(rMemberData.Item("MemberGroupName")) = True Then rMemberData.Item("MemberGroupName") = ""
            If IsDBNull(rMemberData.Item("MemberCode")) = True Then rMemberData.Item("MemberCode") = ""
            If IsDBNull(rMemberData.Item("MemberGender")) = True Then rMemberData.Item("MemberGender") = 0
            If IsDBNull(rMemberData.Item("MemberFirstName")) = True Then rMemberData.Item("MemberFirstName") = ""
            If IsDBNull(rMemberData.Item("MemberLastName")) = True Then rMemberData.Item("MemberLastName") = ""
            If IsDBNull(rMemberData.Item("MemberAddress1")) = True Then rMemberData.Item("MemberAddress1") = ""
            If IsDBNull(rMemberData.Item("MemberAddress2")) = True Then rMemberData.Item("MemberAddress2") = ""
            If IsDBNull(rMemberData.Item("MemberCity")) = True Then rMemberData.Item("MemberCity") = ""
            If IsDBNull(rMemberData.Item("MemberProvince")) = True Then rMemberData.Item("MemberProvince") = 0
            If IsDBNull(rMemberData.Item("MemberProvinceName")) = True Then rMemberData.Item("MemberProvinceName") = ""
            If IsDBNull(rMemberData.Item("MemberZipCode")) = True Then rMemberData.Item("MemberZipCode") = ""
            If IsDBNull(rMemberData.Item("MemberTelephone")) = True Then rMemberData.Item("MemberTelephone") = ""
            If IsDBNull(rMemberData.Item("MemberMobile")) = True Then rMemberData.Item("MemberMobile") = ""
            If IsDBNull(rMemberData.Item("MemberFax")) = True Then rMemberData.Item("MemberFax") = ""
            If IsDBNull(rMemberData.Item("MemberEmail")) = True Then rMemberData.Item("MemberEmail") = ""
            If IsDBNull(rMemberData.Item("MemberIDNumber")) = True Then rMemberData.Item("MemberIDNumber") = ""
            If IsDBNull(rMemberData.Item("InsertAtShopCode")) = True Then rMemberData.Item("InsertAtShopCode") = ""
            If IsDBNull(rMemberData.Item("InsertAtShopName")) = True Then rMemberData.Item("InsertAtShopName") = ""

            ' Columns without a default above, such as MemberID, MemberGroupID and InsertAtShopID,
            ' are copied as they are. A value that cannot convert to the property's type raises an
            ' exception, which is caught below.
            mData.MemberID = rMemberData.Item("MemberID")
            mData.MemberGroupID = rMemberData.Item("MemberGroupID")
            mData.MemberGroupCode = rMemberData.Item("MemberGroupCode")
            mData.MemberGroupName = rMemberData.Item("MemberGroupName")
            mData.MemberCode = rMemberData.Item("MemberCode")
            mData.Gender = rMemberData.Item("MemberGender")
            mData.FirstName = rMemberData.Item("MemberFirstName")
            mData.LastName = rMemberData.Item("MemberLastName")
            mData.Address1 = rMemberData.Item("MemberAddress1")
            mData.Address2 = rMemberData.Item("MemberAddress2")
            mData.City = rMemberData.Item("MemberCity")
            mData.ZipCode = rMemberData.Item("MemberZipCode")
            mData.ProviceID = rMemberData.Item("MemberProvince")
            mData.ProvinceName = rMemberData.Item("MemberProvinceName")
            mData.Telephone = rMemberData.Item("MemberTelephone")
            mData.Mobile = rMemberData.Item("MemberMobile")
            mData.Fax = rMemberData.Item("MemberFax")
            ' The row is read as MemberEMail while the default above uses MemberEmail. DataRow
            ' column lookup falls back to a case-insensitive match, so both names reach the same
            ' column.
            mData.EMail = rMemberData.Item("MemberEMail")
            If IsDBNull(rMemberData.Item("MemberBirthDay")) = True Then
                mData.BirthDay = #12:00:00 AM#
            Else
                mData.BirthDay = rMemberData.Item("MemberBirthDay")
            End If
            If IsDBNull(rMemberData.Item("MemberExpiration")) = True Then
                mData.ExpireDate = #12:00:00 AM#
            Else
                mData.ExpireDate = rMemberData.Item("MemberExpiration")
            End If
            mData.IDCardNumber = rMemberData.Item("MemberIDNumber")
            mData.InsertAtShopID = rMemberData.Item("InsertAtShopID")
            mData.InsertAtShopCode = rMemberData.Item("InsertAtShopCode")
            mData.InsertAtShopName = rMemberData.Item("InsertAtShopName")
            If IsDBNull(rMemberData.Item("InputDate")) = True Then
                mData.InputDate = #12:00:00 AM#
            Else
                mData.InputDate = rMemberData.Item("InputDate")
            End If
            If IsDBNull(rMemberData.Item("UpdateDate")) = True Then
                mData.UpdateDate = #12:00:00 AM#
            Else
                mData.UpdateDate = rMemberData.Item("UpdateDate")
            End If
        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try

        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Exports reward point summaries and reward point history to the central database. Summary
    ''' rows come from the returned table. History rows come from dtDelete, which is handed empty to
    ''' GetRewardPointSummaryAndHistory and read afterwards.
    ''' </summary>
    Friend Function CalculateRewardPointSummaryAndHistoryDataForExportProcess(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                                              ByVal objCenterCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal startDate As DateTime, ByVal endDate As DateTime, _
                                                                              ByVal forCenterDB As Boolean, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim updateDateTimeStr As String
        If forCenterDB = True Then
            updateDateTimeStr = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        Else
            updateDateTimeStr = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        End If

        Dim tableNameStr As String = "Get RewardPointSummary and History Data For Export"
        Dim startDateForQueryStr As String = FormatDateForMySQL(startDate)
        ' Same window as the member export: startDate through the day after endDate.
        Dim endDateForQueryStr As String = FormatDateForMySQL(endDate.AddDays(1))
        Dim dtRewardPointHistory As DataTable
        If forCenterDB = True Then WriteDataLogFile(writeLogFolder, tableNameStr, "")
        Dim dtDelete As DataTable = New DataTable
        dtRewardPointHistory = GetRewardPointSummaryAndHistory(dbUtil, objCnn, startDateForQueryStr, endDateForQueryStr, dtDelete)

        tableNameStr = "Set RewardPoint Data And Add To List"
        If forCenterDB = True Then WriteDataLogFile(writeLogFolder, tableNameStr, "")
        Dim rewardPointSummaryDataList As List(Of Export_RewardPointSummary_Data) = New List(Of Export_RewardPointSummary_Data)
        ' rsData and rhData are replaced with new objects by their Set helpers on every call, so
        ' each list entry is its own instance.
        Dim rsData As Export_RewardPointSummary_Data = New Export_RewardPointSummary_Data
        For i As Integer = 0 To dtRewardPointHistory.Rows.Count - 1
            ' A conversion failure on any summary or history row stops the run before the center
            ' transaction starts.
            If SetRewardPointSummaryDataForExport(dbUtil, objCnn, dtRewardPointHistory.Rows(i), forCenterDB, rsData, resultText) = False Then
                Return False
            Else
                rewardPointSummaryDataList.Add(rsData)
            End If
        Next

        tableNameStr = "Set RewardPoint History Data And Add To List"
        If forCenterDB = True Then WriteDataLogFile(writeLogFolder, tableNameStr, "")
        Dim rewardPointHistoryDataList As List(Of Export_RewardPointHistory_Data) = New List(Of Export_RewardPointHistory_Data)
        Dim rhData As Export_RewardPointHistory_Data = New Export_RewardPointHistory_Data
        For i As Integer = 0 To dtDelete.Rows.Count - 1
            If SetRewardPointHistoryDataForExport(dbUtil, objCnn, dtDelete.Rows(i), forCenterDB, rhData, resultText) = False Then
                Return False
            Else
                rewardPointHistoryDataList.Add(rhData)
            End If
        Next

        'Insert To DB
        tableNameStr = "Insert RewardPointData To DB"
        ' Row timestamp from the local server; the success and failure log rows use the center
        ' server's clock instead.
        Dim updateDateStr As String = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        If forCenterDB = False Then
            resultText = ""
            Return True
        End If
        If forCenterDB = True Then WriteDataLogFile(writeLogFolder, tableNameStr, "")
        Dim objTran As MySql.Data.MySqlClient.MySqlTransaction
        ' Export type 4 marks reward data in the central log; the success call below passes the
        ' same value as a literal.
        Dim REWARD_EXPORT_TYPE_REWARD_POINT_SUMMARY As Integer = 4
        Dim updateDateTimeServer As String
        objTran = objCenterCnn.BeginTransaction(IsolationLevel.Serializable)
        Try
            Dim deleteExportMember_MemberDetailStr As String
            Dim runningCount As Integer
            Dim validToDoProcess As Boolean

            'Delete Current Data
            tableNameStr = "Delete RewardPointSummary Data Into DB"
            runningCount = 0
            Dim stb_DeleteExportMember_RewardPointSummaryStr As StringBuilder = New StringBuilder

            ' Summary deletes follow the member pattern: member IDs are joined with ", " and
            ' flushed after 5001 IDs and again at the end of the list.
            For i As Integer = 0 To rewardPointSummaryDataList.Count

                If i = 0 Then
                    validToDoProcess = False
                ElseIf i = rewardPointSummaryDataList.Count Then
                    validToDoProcess = True
                ElseIf runningCount > 5000 Then
                    validToDoProcess = True
                Else
                    validToDoProcess = False
                End If

                If validToDoProcess = True Then
                    deleteExportMember_MemberDetailStr = stb_DeleteExportMember_RewardPointSummaryStr.ToString
                    If deleteExportMember_MemberDetailStr <> "" Then
                        deleteExportMember_MemberDetailStr = Mid(deleteExportMember_MemberDetailStr, 1, Len(deleteExportMember_MemberDetailStr) - 2)
                        DeleteExportMember_RewardPointSummary(dbUtil, objCenterCnn, objTran, deleteExportMember_MemberDetailStr)
                    End If

                    stb_DeleteExportMember_RewardPointSummaryStr = New StringBuilder
                    runningCount = 0
                End If

                If i = rewardPointSummaryDataList.Count Then
                    Exit For
                End If

                rsData = rewardPointSummaryDataList.Item(i)
                stb_DeleteExportMember_RewardPointSummaryStr.Append(CStr(rsData.memberID) & ", ")
                runningCount += 1
            Next

            'Add Data
            tableNameStr = "Add RewardPointSummary Data Into DB"
            Dim addMemberDetailStr As String
            Dim stb_addRewardPointSummaryStr As StringBuilder = New StringBuilder
            Dim updateDateForString As String
            runningCount = 0
            ' Summary inserts go out in batches of up to 3001 value tuples, each ending with
            ' updateDateStr.
            For i As Integer = 0 To rewardPointSummaryDataList.Count
                If i = 0 Then
                    validToDoProcess = False
                ElseIf runningCount > 3000 Then
                    validToDoProcess = True
                ElseIf i = rewardPointSummaryDataList.Count Then
                    validToDoProcess = True
                Else
                    validToDoProcess = False
                End If

                If validToDoProcess = True Then
                    addMemberDetailStr = stb_addRewardPointSummaryStr.ToString
                    addMemberDetailStr = Mid(addMemberDetailStr, 1, Len(addMemberDetailStr) - 2)
                    AddDataForExportMember_RewardPointSummary_ForCenterDB(dbUtil, objCenterCnn, objTran, addMemberDetailStr)

                    stb_addRewardPointSummaryStr = New StringBuilder
                    runningCount = 0
                End If

                If i = rewardPointSummaryDataList.Count Then
                    Exit For
                End If

                rsData = rewardPointSummaryDataList.Item(i)
                ' A default update date, set when the source column was DBNull, is written as
                ' NULL.
                If rsData.updateDate = #12:00:00 AM# Then
                    updateDateForString = "NULL"
                Else
                    updateDateForString = FormatDateTimeForMySQL(rsData.updateDate)
                End If

                stb_addRewardPointSummaryStr.Append("(" _
                & StringForExportMember_RewardPointSummary_ForCenterDB(rsData.memberID, rsData.memberCode, rsData.firstName, rsData.lastName, _
                                                                    rsData.totalPoint, updateDateForString, updateDateStr _
                                                                    ) & "), ")
                runningCount += 1
            Next

            'Delete Current Data
            tableNameStr = "Delete RewardPointHitory Data Into DB"
            ' History deletes are grouped by computer ID as well as by size, because
            ' DeleteExportMember_RewardPointHistory takes a single computer ID per call together
            ' with the list of history IDs.
            runningCount = 0
            ' Holds the computer ID of the last appended row and is passed with each flush, so
            ' every batch covers a single computer.
            Dim tmpComputerID As Integer = 0
            stb_DeleteExportMember_RewardPointSummaryStr = New StringBuilder
            For i As Integer = 0 To rewardPointHistoryDataList.Count
                If i = 0 Then
                    validToDoProcess = False
                ElseIf i = rewardPointHistoryDataList.Count Then
                    validToDoProcess = True
                ElseIf rewardPointHistoryDataList.Item(i).HistroyComputerID <> tmpComputerID Then
                    validToDoProcess = True
                ElseIf runningCount > 3000 Then
                    validToDoProcess = True
                Else
                    validToDoProcess = False
                End If

                If validToDoProcess = True Then
                    deleteExportMember_MemberDetailStr = stb_DeleteExportMember_RewardPointSummaryStr.ToString
                    If deleteExportMember_MemberDetailStr <> "" Then
                        deleteExportMember_MemberDetailStr = Mid(deleteExportMember_MemberDetailStr, 1, Len(deleteExportMember_MemberDetailStr) - 2)
                        DeleteExportMember_RewardPointHistory(dbUtil, objCenterCnn, objTran, deleteExportMember_MemberDetailStr, tmpComputerID)
                    End If

                    stb_DeleteExportMember_RewardPointSummaryStr = New StringBuilder
                    runningCount = 0
                End If

                If i = rewardPointHistoryDataList.Count Then
                    Exit For
                End If

                rhData = rewardPointHistoryDataList.Item(i)
                ' History IDs are handled as text: each is escaped with
                ' ReplaceSuitableStringForSQL and wrapped in single quotes, unlike the unquoted
                ' member IDs.
                stb_DeleteExportMember_RewardPointSummaryStr.Append("'" & ReplaceSuitableStringForSQL(rhData.HistoryID) & "', ")
                tmpComputerID = rhData.HistroyComputerID
                runningCount += 1
            Next


            'Add Data
            tableNameStr = "Add RewardPointHistory Data Into DB"
            Dim stb_AddMemberDetailStr As StringBuilder = New StringBuilder
            Dim pointDateForStr As String
            runningCount = 0
            ' History inserts ignore the computer ID and batch only by size, up to 3001 tuples per
            ' INSERT.
            For i As Integer = 0 To rewardPointHistoryDataList.Count
                If i = 0 Then
                    validToDoProcess = False
                ElseIf runningCount > 3000 Then
                    validToDoProcess = True
                ElseIf i = rewardPointHistoryDataList.Count Then
                    validToDoProcess = True
                Else
                    validToDoProcess = False
                End If

                If validToDoProcess = True Then
                    addMemberDetailStr = stb_AddMemberDetailStr.ToString
                    addMemberDetailStr = Mid(addMemberDetailStr, 1, Len(addMemberDetailStr) - 2)
                    AddDataForExportMember_RewardPointHistory_ForCenterDB(dbUtil, objCenterCnn, objTran, addMemberDetailStr)

                    stb_AddMemberDetailStr = New StringBuilder
                    runningCount = 0
                End If

                If i = rewardPointHistoryDataList.Count Then
                    Exit For
                End If

                rhData = rewardPointHistoryDataList.Item(i)
                ' PointDate gets no DBNull default in SetRewardPointHistoryDataForExport, so this
                ' NULL branch is reached only when the stored date equals the default value.
                If rhData.pointDate = #12:00:00 AM# Then
                    pointDateForStr = "NULL"
                Else
                    pointDateForStr = FormatDateForMySQL(rhData.pointDate)
                End If

                ' InsertAtHQDateTime is written as a full datetime through the reused
                ' updateDateForString variable, and a default value becomes NULL.
                If rhData.InsertAtHQDateTime = #12:00:00 AM# Then
                    updateDateForString = "NULL"
                Else
                    updateDateForString = FormatDateTimeForMySQL(rhData.InsertAtHQDateTime)
                End If

                stb_AddMemberDetailStr.Append("(" _
                & StringForExportMember_RewardPointHistory_ForCenterDB(rhData.HistoryID, rhData.HistroyComputerID, rhData.MemberID, rhData.MemberCode, _
                                                                    rhData.FirstName, rhData.LastName, pointDateForStr, rhData.TotalPoint, _
                                                                    rhData.ShopID, rhData.ShopCode, rhData.ShopName, rhData.TransactionID, _
                                                                    rhData.ComputerID, rhData.ReceiptNumber, rhData.PointType, rhData.PointTypeDescription, _
                                                                    rhData.Reason, updateDateForString, updateDateStr _
                                                                    ) & "), ")
                runningCount += 1
            Next

            ' One commit covers summary deletes, summary inserts, history deletes and history
            ' inserts. A failure in any of them rolls back all four stages.
            objTran.Commit()
            tableNameStr = "Success"
        Catch ex As Exception
            objTran.Rollback()
            resultText = tableNameStr & " : " & ex.ToString
            InsertErrorDetail(dbUtil, objCnn, "Calculate Data For RewardPoint Data To CenterDB Failed : " & resultText)
            WriteDataLogFile(writeLogFolder, resultText, "")
            updateDateTimeServer = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
            InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, REWARD_EXPORT_TYPE_REWARD_POINT_SUMMARY, updateDateTimeStr, updateDateTimeServer, resultText, 0)
            Return False
        End Try

        ' Always True at this point, since local mode returned earlier.
        If forCenterDB = True Then
            tableNameStr = "Export RewardPointSummary And History For CenterDB : Success."
            WriteDataLogFile(writeLogFolder, tableNameStr, "")
            updateDateTimeServer = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
            ' Status 1 with an empty message records success; the literal 4 equals
            ' REWARD_EXPORT_TYPE_REWARD_POINT_SUMMARY.
            InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 4, updateDateTimeStr, updateDateTimeServer, "", 1)
        End If

        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Copies one summary row into a new Export_RewardPointSummary_Data. The code and name columns
    ''' default to "" in the DataRow itself, and a DBNull UpdateDate becomes the #12:00:00 AM#
    ''' default. MemberID and TotalPoint are copied without a default.
    ''' </summary>
    Private Function SetRewardPointSummaryDataForExport(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                             ByVal rSummaryData As DataRow, ByVal forCenterDB As Boolean, _
                                             ByRef rsData As Export_RewardPointSummary_Data, _
                                             ByRef resultText As String) As Boolean

        rsData = New Export_RewardPointSummary_Data
        Try
            If IsDBNull(rSummaryData.Item("MemberCode")) = True Then rSummaryData.Item("MemberCode") = ""
            If IsDBNull(rSummaryData.Item("MemberFirstName")) = True Then rSummaryData.Item("MemberFirstName") = ""
            If IsDBNull(rSummaryData.Item("MemberLastName")) = True Then rSummaryData.Item("MemberLastName") = ""
            rsData.memberID = rSummaryData.Item("MemberID")
            rsData.memberCode = rSummaryData.Item("MemberCode")
            rsData.firstName = rSummaryData.Item("MemberFirstName")
            rsData.lastName = rSummaryData.Item("MemberLastName")
            rsData.totalPoint = rSummaryData.Item("TotalPoint")
            If IsDBNull(rSummaryData.Item("UpdateDate")) = True Then
                rsData.updateDate = #12:00:00 AM#
            Else
                rsData.updateDate = rSummaryData.Item("UpdateDate")
            End If
        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try

        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Copies one history row into a new Export_RewardPointHistory_Data. Text columns that may be
    ''' DBNull are set to "" in the source row first, and InsertAtHQDateTime falls back to the
    ''' #12:00:00 AM# default, which the insert step writes as NULL.
    ''' </summary>
    Private Function SetRewardPointHistoryDataForExport(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                        ByVal rHistoryData As DataRow, ByVal forCenterDB As Boolean, _
                                                        ByRef rhData As Export_RewardPointHistory_Data, _
                                                        ByRef resultText As String) As Boolean

        rhData = New Export_RewardPointHistory_Data
        Try
            If IsDBNull(rHistoryData.Item("MemberCode")) = True Then rHistoryData.Item("MemberCode") = ""
            If IsDBNull(rHistoryData.Item("MemberFirstName")) = True Then rHistoryData.Item("MemberFirstName") = ""
            If IsDBNull(rHistoryData.Item("MemberLastName")) = True Then rHistoryData.Item("MemberLastName") = ""
            If IsDBNull(rHistoryData.Item("ReceiptNumber")) = True Then rHistoryData.Item("ReceiptNumber") = ""
            If IsDBNull(rHistoryData.Item("PointTypeDescription")) = True Then rHistoryData.Item("PointTypeDescription") = ""
            If IsDBNull(rHistoryData.Item("Reason")) = True Then rHistoryData.Item("Reason") = ""

            If IsDBNull(rHistoryData.Item("AddAtShopCode")) = True Then rHistoryData.Item("AddAtShopCode") = ""
            If IsDBNull(rHistoryData.Item("AddAtShopName")) = True Then rHistoryData.Item("AddAtShopName") = ""
            rhData.HistoryID = rHistoryData.Item("HistoryID")
            ' The source column HistoryComputerID is stored in the property spelled
            ' HistroyComputerID, which the history delete loop groups by.
            rhData.HistroyComputerID = rHistoryData.Item("HistoryComputerID")
            rhData.MemberID = rHistoryData.Item("MemberID")
            rhData.MemberCode = rHistoryData.Item("MemberCode")
            rhData.FirstName = rHistoryData.Item("MemberFirstName")
            rhData.LastName = rHistoryData.Item("MemberLastName")
            rhData.PointDate = rHistoryData.Item("PointDate")
            rhData.TotalPoint = rHistoryData.Item("TotalPoint")
            rhData.ShopID = rHistoryData.Item("ShopID")
            ' ShopCode and ShopName are filled from the AddAtShopCode and AddAtShopName columns.
            rhData.ShopCode = rHistoryData.Item("AddAtShopCode")
            rhData.ShopName = rHistoryData.Item("AddAtShopName")
            rhData.TransactionID = rHistoryData.Item("TransactionID")
            rhData.ComputerID = rHistoryData.Item("ComputerID")
            rhData.ReceiptNumber = rHistoryData.Item("ReceiptNumber")
            rhData.PointType = rHistoryData.Item("PointType")
            rhData.PointTypeDescription = rHistoryData.Item("PointTypeDescription")
            rhData.Reason = rHistoryData.Item("Reason")
            If IsDBNull(rHistoryData.Item("InsertAtHQDateTime")) = True Then
                rhData.InsertAtHQDateTime = #12:00:00 AM#
            Else
                rhData.InsertAtHQDateTime = rHistoryData.Item("InsertAtHQDateTime")
            End If
        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try

        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Builds one redeem transaction with its order lines. noDecimalDigit sets the decimal pattern
    ''' used to turn point and amount values into strings. Shop and member columns are read only
    ''' when forCenterDB is True; in local mode they get "" and 0. Order lines are picked from
    ''' dtRedeemOrder by TransactionID and ComputerID.
    ''' </summary>
    Private Function SetRedeemTransactionAndOrderDataForExport(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                               ByVal rTransData As DataRow, _
                                                               ByVal dtRedeemOrder As DataTable, ByVal noDecimalDigit As Decimal, _
                                                               ByVal forCenterDB As Boolean, _
                                                               ByRef transData As Export_RedeemTransaction_Data, ByRef resultText As String) As Boolean
        transData = New Export_RedeemTransaction_Data
        Try
            If IsDBNull(rTransData.Item("DocumentTypeHeader")) = True Then rTransData.Item("DocumentTypeHeader") = ""

            If IsDBNull(rTransData.Item("ComputerRegisterNumber")) = True Then rTransData.Item("ComputerRegisterNumber") = ""
            If IsDBNull(rTransData.Item("RedeemNote")) = True Then rTransData.Item("RedeemNote") = ""
            If IsDBNull(rTransData.Item("VoidReason")) = True Then rTransData.Item("VoidReason") = ""

            ' These columns get defaults only in center mode, matching the branch below that reads
            ' them only in that mode.
            If forCenterDB = True Then
                If IsDBNull(rTransData.Item("ProductLevelCode")) = True Then rTransData.Item("ProductLevelCode") = ""
                If IsDBNull(rTransData.Item("ProductLevelName")) = True Then rTransData.Item("ProductLevelName") = ""
                If IsDBNull(rTransData.Item("MemberCode")) = True Then rTransData.Item("MemberCode") = ""
                If IsDBNull(rTransData.Item("MemberGroupCode")) = True Then rTransData.Item("MemberGroupCode") = ""
                If IsDBNull(rTransData.Item("MemberGroupName")) = True Then rTransData.Item("MemberGroupName") = ""
                If IsDBNull(rTransData.Item("MemberFirstName")) = True Then rTransData.Item("MemberFirstName") = ""
                If IsDBNull(rTransData.Item("MemberLastName")) = True Then rTransData.Item("MemberLastName") = ""
            End If

            transData.TransactionID = rTransData.Item("TransactionID")
            transData.ComputerID = rTransData.Item("ComputerID")
            ' The receipt number is composed by GetReceiptHeader from the document type header,
            ' receipt year, month and ID.
            transData.RedeemReceiptNo = GetReceiptHeader(rTransData.Item("DocumentTypeHeader"), rTransData.Item("ReceiptYear"), rTransData.Item("ReceiptMonth"), rTransData.Item("ReceiptID"))
            transData.TransactionStatusID = rTransData.Item("TransactionStatusID")
            transData.SessionID = rTransData.Item("SessionID")
            ' CloseComputerID is filled from the same ComputerID column as ComputerID.
            transData.CloseComputerID = rTransData.Item("ComputerID")
            transData.ComputerRegisterNumber = rTransData.Item("ComputerRegisterNumber")

            ' Point and payment values are stored as formatted strings, using the pattern
            ' GetDecimalPositionString returns for noDecimalDigit, so their text depends on that
            ' setting.
            transData.TotalRedeemPoint = Format(rTransData.Item("TotalRedeemPoint"), GetDecimalPositionString(Convert.ToInt32(noDecimalDigit)))
            transData.AfterRedeemPoint = Format(rTransData.Item("AfterRedeemPoint"), GetDecimalPositionString(Convert.ToInt32(noDecimalDigit)))
            transData.isForPayment = rTransData.Item("IsForPayment")
            transData.paymentAmount = Format(rTransData.Item("PaymentAmount"), GetDecimalPositionString(Convert.ToInt32(noDecimalDigit)))

            transData.payForTransactionID = rTransData.Item("PayForTransactionID")
            transData.payForComputerID = rTransData.Item("PayForComputerID")
            ' The paid transaction's receipt number is looked up on objCnn only when both the
            ' transaction ID and the computer ID are non-zero; otherwise it stays "".
            If transData.payForTransactionID <> 0 And transData.payForComputerID <> 0 Then
                transData.ForPaymentReceiptNo = GetTransactionReceiptNo(dbUtil, objCnn, transData.payForTransactionID, transData.payForComputerID)
            Else
                transData.ForPaymentReceiptNo = ""
            End If

            transData.RedeemNote = rTransData.Item("RedeemNote")

            transData.RedeemDate = rTransData.Item("RedeemDate")

            transData.ShopID = rTransData.Item("ShopID")
            If forCenterDB = True Then
                transData.ShopCode = rTransData.Item("ProductLevelCode")
                transData.ShopName = rTransData.Item("ProductLevelName")
                transData.MemberID = rTransData.Item("MemberID")
                transData.MemberCode = rTransData.Item("MemberCode")
                transData.MemberGroupCode = rTransData.Item("MemberGroupCode")
                transData.MemberGroupName = rTransData.Item("MemberGroupName")
                transData.MemberFirstName = rTransData.Item("MemberFirstName")
                transData.MemberLastName = rTransData.Item("MemberLastName")
            Else
                transData.ShopCode = ""
                transData.ShopName = ""
                transData.MemberID = 0
                transData.MemberCode = ""
                transData.MemberGroupCode = ""
                transData.MemberGroupName = ""
                transData.MemberFirstName = ""
                transData.MemberLastName = ""
            End If

            If IsDBNull(rTransData.Item("RedeemDateTime")) = True Then
                transData.RedeemTime = #12:00:00 AM#
            Else
                transData.RedeemTime = rTransData.Item("RedeemDateTime")
            End If

            If IsDBNull(rTransData.Item("VoidDateTime")) = True Then
                transData.VoidTime = #12:00:00 AM#
            Else
                transData.VoidTime = rTransData.Item("VoidDateTime")
            End If
            transData.VoidReason = rTransData.Item("VoidReason")

            transData.RedeemOrderList = New List(Of Export_RedeemOrderDetail_Data)
            Dim drShowList As DataRow()

            ' Order lines are matched with a DataTable.Select filter built from the two numeric
            ' IDs. A transaction with no matching lines gets an empty RedeemOrderList.
            drShowList = dtRedeemOrder.Select("TransactionID = " & transData.TransactionID & _
                                      " AND ComputerID = " & transData.ComputerID)
            For i As Integer = 0 To drShowList.Length - 1
                If IsDBNull(drShowList(i).Item("RedeemName")) = True Then drShowList(i).Item("RedeemName") = ""
                If IsDBNull(drShowList(i).Item("ProductCode")) = True Then drShowList(i).Item("ProductCode") = ""
                If IsDBNull(drShowList(i).Item("ProductName")) = True Then drShowList(i).Item("ProductName") = ""
                If IsDBNull(drShowList(i).Item("VoucherTypeName")) = True Then drShowList(i).Item("VoucherTypeName") = ""
                If IsDBNull(drShowList(i).Item("CreateVoucherNo")) = True Then drShowList(i).Item("CreateVoucherNo") = ""
                ' Amount, TotalPoint and PaymentAmount are overwritten in the shared dtRedeemOrder
                ' row with formatted values before being passed on.
                drShowList(i).Item("Amount") = Format(drShowList(i).Item("Amount"), GetDecimalPositionString(Convert.ToInt32(noDecimalDigit)))
                drShowList(i).Item("TotalPoint") = Format(drShowList(i).Item("TotalPoint"), GetDecimalPositionString(Convert.ToInt32(noDecimalDigit)))
                drShowList(i).Item("PaymentAmount") = Format(drShowList(i).Item("PaymentAmount"), GetDecimalPositionString(Convert.ToInt32(noDecimalDigit)))

                ' A RedeemTypeID of 3 forces VoucherTypeID to 0 for that line.
                If drShowList(i).Item("RedeemTypeID") = 3 Then
                    drShowList(i).Item("VoucherTypeID") = 0
                End If

                transData.RedeemOrderList.Add(Export_RedeemOrderDetail_Data.NewRedeemOrderDetail(drShowList(i).Item("OrderDetailID"), drShowList(i).Item("RedeemID"), drShowList(i).Item("RedeemName"), _
                                                                                                 drShowList(i).Item("ProductID"), drShowList(i).Item("ProductCode"), drShowList(i).Item("ProductName"), _
                                                                                                 drShowList(i).Item("Amount"), drShowList(i).Item("RedeemTypeID"), drShowList(i).Item("VoucherTypeID"), _
                                                                                                 drShowList(i).Item("VoucherTypeName"), drShowList(i).Item("CreateVoucherNo"), _
                                                                                                 drShowList(i).Item("PointPerUnit"), drShowList(i).Item("PointPerPaymentAmount"), _
                                                                                                 drShowList(i).Item("TotalPoint"), drShowList(i).Item("PaymentAmount")))
            Next

        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try

        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Exports redeem transactions and their order lines to the central database. It replaces each
    ''' transaction's central rows one transaction at a time, all inside a single serializable
    ''' transaction. Unlike the member and reward processes, it writes no central export log row.
    ''' </summary>
    Friend Function CalculateRedeemOrderDetailForExportProcess(ByVal dbUtil As CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, _
                                                        ByVal objCenterCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal startDate As DateTime, ByVal endDate As DateTime, _
                                                        ByVal forCenterDB As Boolean, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim dtSaleSetting As DataTable
        Dim dtTableInfo As DataTable
        If forCenterDB = False Then
            dtSaleSetting = GetExportSaleSetting(dbUtil, objCnn)
            dtTableInfo = New DataTable
        Else
            ' If the central Member_RedeemOrderTransaction table is missing, the export is skipped
            ' but True is returned, with the reason left in resultText and written to the log.
            If IsTableExist(dbUtil, objCenterCnn, "Member_RedeemOrderTransaction") = False Then
                resultText = "No Member_RedeemOrderTransaction Table"
                WriteDataLogFile(writeLogFolder, resultText, " ")
                Return True
            End If

            ' In center mode the decimal setting is read from the central database, and the column
            ' information of Member_RedeemOrderDetail is loaded for the detail string and insert
            ' helpers. Local mode uses an empty table.
            dtSaleSetting = GetExportSaleSetting(dbUtil, objCenterCnn)
            dtTableInfo = GetTableInfo(dbUtil, objCenterCnn, "Member_RedeemOrderDetail")
        End If

        Dim noDecimalDigit As Integer
        If dtSaleSetting.Rows.Count = 0 Then
            noDecimalDigit = 0
        Else
            ' No setting row or a stored 0 both end at 2 decimals.
            noDecimalDigit = dtSaleSetting.Rows(0).Item("NoDecimalDigitForCalculateVAT")
        End If
        If noDecimalDigit = 0 Then noDecimalDigit = 2

        Dim tableNameStr As String = "Get Redeem OrderTransaction/ Detail"
        Dim dtRedeemOrder As DataTable = New DataTable
        Dim dtRedeemTransaction As DataTable
        ' startDate and endDate are passed unchanged, unlike the member and reward exports, which
        ' add a day to endDate. dtRedeemOrder is handed empty and read afterwards as the order
        ' lines.
        dtRedeemTransaction = GetRedeemOrderTransactionAndDetail(dbUtil, objCnn, FormatDateForMySQL(startDate), FormatDateForMySQL(endDate), dtRedeemOrder)

        Dim transDataList As List(Of Export_RedeemTransaction_Data) = New List(Of Export_RedeemTransaction_Data)
        Dim transData As Export_RedeemTransaction_Data
        For i As Integer = 0 To dtRedeemTransaction.Rows.Count - 1
            transData = New Export_RedeemTransaction_Data
            tableNameStr = "Set RedeemTransaction List"
            ' A failing transaction stops the run before any central write; the error is written
            ' to the log folder only in center mode.
            If SetRedeemTransactionAndOrderDataForExport(dbUtil, objCnn, dtRedeemTransaction.Rows(i), dtRedeemOrder, noDecimalDigit, forCenterDB, transData, resultText) = False Then
                If forCenterDB = True Then WriteDataLogFile(writeLogFolder, resultText, " ")
                Return False
            End If

            transDataList.Add(transData)
        Next

        'Insert To Center DB
        Dim updateDateStr As String = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))

        ' In local mode the transactions are only read and converted, and the list is dropped.
        If forCenterDB = False Then
            resultText = ""
            Return True
        End If

        Dim voidReasonStr As String
        Dim objTran As MySql.Data.MySqlClient.MySqlTransaction

        voidReasonStr = ""

        objTran = objCenterCnn.BeginTransaction(IsolationLevel.Serializable)
        Dim stbInsertRedeemOrderDetail As System.Text.StringBuilder
        Dim validToDoProcess As Boolean
        Dim runningCount As Integer
        Dim rOrder As Export_RedeemOrderDetail_Data
        Dim redeemDateForInsert As String
        Dim voidDateForInsert As String
        Dim exportRedeemOrderDetailStr As String
        Dim exportRedeemTransactionStr As String
        Try
            ' Each transaction is handled on its own. Its central header and order lines are
            ' deleted by TransactionID and ComputerID, its order lines are inserted in batches,
            ' and then its header is inserted as a single row.
            For i As Integer = 0 To transDataList.Count - 1
                transData = transDataList.Item(i)

                'Delete Old Data
                tableNameStr = "Delete Current RedeemTransaction Data Into DB"
                DeleteExportMember_RedeemTransactionDetail(dbUtil, objCenterCnn, objTran, transData.TransactionID, transData.ComputerID)
                tableNameStr = "Delete Current RedeemOrderDetail Into DB"
                DeleteExportMember_RedeemOrderDetail(dbUtil, objCenterCnn, objTran, transData.TransactionID, transData.ComputerID)

                tableNameStr = "Add OrderData Into DB"
                stbInsertRedeemOrderDetail = New System.Text.StringBuilder
                runningCount = 0

                ' The transaction status is mapped to the void-reason text stored with the header.
                ' Statuses not listed, and Save, store an empty string.
                Select Case transData.TransactionStatusID
                    Case RecTransStatus.Save
                        voidReasonStr = ""
                    Case RecTransStatus.Void, RecTransStatus.CloseCheckAndVoid
                        voidReasonStr = "VOID"
                    Case RecTransStatus.VoidOther
                        voidReasonStr = "VOID OTHER"
                    Case RecTransStatus.Other
                        voidReasonStr = "OTHER"
                    Case Else
                        voidReasonStr = ""
                End Select

                ' Default redeem and void times, set when the source column was DBNull, become SQL
                ' NULL.
                If transData.RedeemTime = #12:00:00 AM# Then
                    redeemDateForInsert = "NULL"
                Else
                    redeemDateForInsert = FormatDateTimeForMySQL(transData.RedeemTime)
                End If

                If transData.VoidTime = #12:00:00 AM# Then
                    voidDateForInsert = "NULL"
                Else
                    voidDateForInsert = FormatDateTimeForMySQL(transData.VoidTime)
                End If
                Dim redeemDateStr As String = FormatDateForMySQL(transData.RedeemDate)
                tableNameStr = "Add Export_Member_RedeemOrderDetail Into DB"
                ' Order lines use the past-the-end loop and flush when runningCount > 30, so each
                ' INSERT carries up to 31 lines; 70 lines go out as 31, 31 and 8. With no lines
                ' the loop exits at j = 0 and no detail insert runs.
                For j As Integer = 0 To transData.RedeemOrderList.Count
                    If j = 0 Then
                        validToDoProcess = False
                    ElseIf runningCount > 30 Then
                        validToDoProcess = True
                    ElseIf j = transData.RedeemOrderList.Count Then
                        validToDoProcess = True
                    Else
                        validToDoProcess = False
                    End If

                    If validToDoProcess = True Then
                        exportRedeemOrderDetailStr = stbInsertRedeemOrderDetail.ToString
                        exportRedeemOrderDetailStr = Mid(exportRedeemOrderDetailStr, 1, Len(exportRedeemOrderDetailStr) - 2)
                        AddDataForExportMember_RedeemOrderDetail_ForCenterDB(dbUtil, objCenterCnn, objTran, dtTableInfo, exportRedeemOrderDetailStr)

                        stbInsertRedeemOrderDetail = New System.Text.StringBuilder
                        runningCount = 0
                    End If

                    If j = transData.RedeemOrderList.Count Then
                        Exit For
                    Else
                        rOrder = transData.RedeemOrderList.Item(j)
                        ' Each tuple is built by
                        ' StringForExportMember_RedeemOrderDetail_ForCenterDB using dtTableInfo
                        ' and ends with updateDateStr.
                        stbInsertRedeemOrderDetail.Append("(" & StringForExportMember_RedeemOrderDetail_ForCenterDB(dtTableInfo, transData.TransactionID, transData.ComputerID, rOrder.OrderDetailID, rOrder.RedeemID, _
                        rOrder.RedeemName, rOrder.ProductID, rOrder.ProductCode, rOrder.ProductName, rOrder.Amount, _
                        rOrder.RedeemType, rOrder.VoucherTypeID, rOrder.VoucherTypeName, rOrder.VoucherNumber, rOrder.PointPerUnit, rOrder.PointPerPaymentAmount, _
                        rOrder.TotalPoint, rOrder.PaymentAmount, updateDateStr) & "), ")
                        runningCount += 1
                    End If
                Next

                'Insert Redeem 
                tableNameStr = "Add Export_Member_RedeemTransaction Into DB"
                ' The header is a single tuple holding voidReasonStr, the NULL or formatted redeem
                ' and void times, and the date-only redeemDateStr.
                exportRedeemTransactionStr = "(" & StringForExportMember_RedeemTransactionDetail_ForCenterDB(transData.TransactionID, transData.ComputerID, transData.RedeemReceiptNo, redeemDateForInsert, _
                                              transData.TransactionStatusID, voidReasonStr, transData.SessionID, transData.CloseComputerID, transData.ComputerRegisterNumber, _
                                              transData.TotalRedeemPoint, transData.AfterRedeemPoint, transData.isForPayment, transData.paymentAmount, transData.payForTransactionID, transData.payForComputerID, transData.ForPaymentReceiptNo, _
                                              transData.RedeemNote, voidDateForInsert, transData.VoidReason, redeemDateStr, transData.shopID, transData.ShopCode, transData.ShopName, _
                                              transData.MemberID, transData.MemberCode, transData.MemberGroupCode, transData.MemberGroupName, _
                                              transData.MemberFirstName, transData.MemberLastName, updateDateStr) & ") "
                AddDataForExportMember_RedeemTransactionDetail_ForCenterDB(dbUtil, objCenterCnn, objTran, exportRedeemTransactionStr)
            Next
            ' The commit runs only after every transaction's deletes and inserts, so a failure on
            ' any transaction rolls back all of them.
            objTran.Commit()
            tableNameStr = "Success"
        Catch ex As Exception
            ' On failure the error goes to the local error table and the log folder; no central
            ' log row is written here.
            objTran.Rollback()
            resultText = tableNameStr & " : " & ex.ToString
            InsertErrorDetail(dbUtil, objCnn, "Calculate RdeemTransaction For Export To CenterDB Failed : " & resultText)
            WriteDataLogFile(writeLogFolder, resultText, " ")
            Return False
        End Try

        resultText = ""
        Return True
    End Function

End Module
