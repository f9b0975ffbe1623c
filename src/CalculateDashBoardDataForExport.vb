Imports System.Text
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSDBSQLFront.POSUtilSQL
Imports pRoMiSeUtil.pRoMiSeUtil

''' <summary>
''' Rebuilds the dashboard summary and master tables in the center database. Each function deletes
''' the affected rows and re-inserts them inside one transaction, so a failed run leaves the
''' previous data in place.
''' </summary>
Module CalculateDashBoardDataForExport

    ''' <summary>
    ''' Calculate Summary Data To Export To DB For DashBoard Data For CenterDB
    ''' </summary>
    ''' <param name="objCnn">Connection For ShopDB</param>
    ''' <param name="objCenterCnn">Connection For CenterDB</param>
    ''' <param name="startDate">Start Date</param>
    ''' <param name="endDate">End Date</param>
    ''' <param name="groupOfShopID">Group Of ShopID</param>
    ''' <param name="writeLogFolder">Folder</param>
    ''' <param name="resultText">Result Text</param>
    ''' <returns>Boolean (False = Fail, True = Success)</returns>
    Friend Function CalculateDashBoardSummaryDataForExport(ByVal dbUtil As CDBUtil, _
                                                    ByVal objCnn As MySqlConnection, _
                                                    ByVal objCenterCnn As MySqlConnection, _
                                                    ByVal startDate As Date, _
                                                    ByVal endDate As Date, _
                                                    ByVal groupOfShopID As String, _
                                                    ByVal writeLogFolder As String, _
                                                    ByRef resultText As String) As Boolean

        Dim result As Boolean = True
        Dim currentTranTime As String
        Dim currentShopTranTime As String

        ' tb is reused by every section. Each Get call replaces it, and each section finishes all
        ' of its inserts from it before the next Get runs, so a section never sees rows left from
        ' the one before.
        Dim tb As DataTable
        Dim sql As String

        ' tranDate walks month by month through each month delete loop. Each loop sets it back to
        ' startMonth before it starts, so the loops do not depend on each other.
        Dim tranDate As Date
        Dim saleDate As Date
        ' tranYear and tranMonth are the year and month pair passed to each month delete. They are
        ' worked out again on every loop step from tranDate.
        Dim tranYear As Integer
        Dim tranMonth As Integer


        ' i is shared by every batching loop below. Each For resets it and runs it to Rows.Count,
        ' one past the last row index, so that the last step can flush the buffer.
        Dim i As Integer
        ' nowExportDate holds the center server time at the end of the run, on success or failure.
        ' It is passed as the finish time of the export log row.
        Dim nowExportDate As String

        Dim ci As System.Globalization.CultureInfo
        ci = System.Globalization.CultureInfo.InvariantCulture

        '　DB_SumSaleByDate Table が存在するか
        If IsTableExist(dbUtil, objCenterCnn, "DB_SumSaleByDate") = False Then
            resultText = "No DB_SumSaleByDate Table"
            ' The log note is written before returning, so a run skipped for a missing table still
            ' leaves a trace in the log folder.
            WriteDataLogFile(writeLogFolder, resultText, " ")
            ' A center database without DB_SumSaleByDate counts as nothing to do. True is returned
            ' with the reason in resultText, no tables are touched and no export log row is
            ' written.
            Return True
        End If

        ' These strings are the date bounds handed to the Get and Delete helpers. The day-level
        ' sections use the startDate/endDate pair and the month-level sections use the
        ' startMonth/endMonth pair.
        Dim startDateForMySQL As String
        Dim endDateForMySQL As String
        Dim startMonthForMySQL As String
        Dim endMonthForMySQL As String
        Dim endTranDate As Date
        Dim startMonth As Date
        Dim endMonth As Date
        ' The day-level sections (by date, by hour, payment, promotion, voucher and product) all
        ' read and delete with these same two bounds. So the rows read and the rows cleared always
        ' cover the same range.
        startDateForMySQL = FormatDateForMySQL(startDate)
        endDateForMySQL = FormatDateForMySQL(endDate)
        ' Stepping back Day - 1 days moves startDate to the first of its month; a start on the
        ' 17th steps back 16 days. The month sections start from here, so whole months are deleted
        ' and rebuilt.
        startMonth = startDate.AddDays(1 - startDate.Day)
        ' This is the start bound for the month Get calls. The month delete loops begin from
        ' startMonth too, so reads and deletes start at the same month.
        startMonthForMySQL = FormatDateForMySQL(startMonth)
        ' endTranDate is the first day of endDate's month and endMonth the last day of that month,
        ' so the month sections read every day of the months they delete and rebuild. Example: with
        ' endDate on 20 December, endMonth is 31 December.
        endTranDate = endDate.AddDays(1 - endDate.Day)
        ' endMonth is never the 1st. So every month loop below that runs while tranDate < endMonth
        ' takes endDate's month as its last step.
        endMonth = endTranDate.AddMonths(1).AddDays(-1)
        ' The month Get calls read through the last day of endDate's month. This matches the
        ' months the delete loops clear, so a month is never cleared and then only partly
        ' refilled.
        endMonthForMySQL = FormatDateForMySQL(endMonth)
        ' Taken from the center server clock and recorded together with nowExportDate in the
        ' export log row.
        currentTranTime = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        currentShopTranTime = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))

        Dim nowProcessDetail As String
        Dim objTran As MySqlTransaction
        nowProcessDetail = ""
        ' All deletes and inserts below share one Serializable transaction on the center
        ' connection. Either every dashboard table in the range is rebuilt, or on any exception
        ' the rollback leaves the rows as they were before this run.
        objTran = objCenterCnn.BeginTransaction(IsolationLevel.Serializable)
        ' Everything from the first read to Commit is inside this Try. An exception in any helper,
        ' or in a CDate, CDec or CInt conversion of a row value, therefore ends in the rollback in
        ' the Catch.
        Try

            '-----------------------------
            ' Sale By Date - VoidSaleByDate
            '-----------------------------
            nowProcessDetail = "Get SumSaleByDate/ VoidSaleByDate Data"
            ' Summary rows are read through the center connection and the open transaction, not
            ' through objCnn. Each read happens before the delete of the matching table.
            tb = GetDashBoardSummarySaleByDate(dbUtil, objCenterCnn, objTran, groupOfShopID, startDateForMySQL, endDateForMySQL)

            nowProcessDetail = "Delete SumSaleByDate/ VoidSaleByDate Data Into DB"
            ' Rows for the date range and group of shops are removed and then rebuilt from tb, so
            ' a second run over the same range replaces rows instead of adding them again. Both
            ' tables are cleared even when tb holds no rows of one kind.
            DeleteDashBoardSummaryData_SaleByDate_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SumSaleByDate", startDateForMySQL, endDateForMySQL, groupOfShopID)
            ' The void table is cleared with the same date bounds and shop group as the sale
            ' table, so both tables are rebuilt over the same range.
            DeleteDashBoardSummaryData_SaleByDate_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SumVoidSaleByDate", startDateForMySQL, endDateForMySQL, groupOfShopID)

            nowProcessDetail = "Add SumSaleByDate/ VoidSaleByDate Data Into DB"

            ' Each buffer holds a run of "(values), " groups. A flush drops the final two
            ' characters and hands the rest to one multi-row insert call, so a batch of n rows
            ' costs one call instead of n.
            Dim strInsertQuery As StringBuilder = New StringBuilder
            Dim strInsertQueryForVoid As StringBuilder = New StringBuilder
            ' mNumIns and mNumInsForVoid count the groups in each buffer since its last flush.
            ' They alone decide when a size flush happens, and they are set back to 0 after every
            ' flush.
            Dim mNumIns As Integer = 0
            Dim mNumInsForVoid As Integer = 0
            ' mExport and mExportVoid are worked out again at the top of every loop step. They say
            ' whether to flush that buffer before the current row is appended.
            Dim mExport As Boolean
            Dim mExportVoid As Boolean

            ' batchText holds a snapshot of a buffer taken just before it is flushed and replaced.
            Dim batchText As String
            ' When the query returns no rows the loop is skipped. The range then stays cleared by
            ' the deletes above, with nothing inserted.
            If tb.Rows.Count <> 0 Then
                ' The loop runs one step past the last row, to i = Rows.Count. That extra step
                ' only flushes what is still buffered and then leaves at Exit For, so no row is
                ' read at that index. Step 0 never flushes because nothing has been buffered yet.
                For i = 0 To tb.Rows.Count
                    If i = 0 Then
                        mExport = False
                        mExportVoid = False
                    ElseIf (i = tb.Rows.Count()) Then
                        ' Past the last row both buffers are flushed, whatever their size, so the
                        ' rows left over after the last size flush are written.
                        mExport = True
                        mExportVoid = True
                    Else

                        ' The size check runs before the current row is appended, so a batch is
                        ' sent once 3001 rows are buffered. Sale and void batches are counted and
                        ' flushed separately.
                        If mNumIns > 3000 Then
                            ' Example: with only sale rows, mNumIns reaches 3001 when i is 3001.
                            ' Rows 0 to 3000 then go in one insert, and row 3001 is the first row
                            ' of the next batch.
                            mExport = True
                        Else
                            mExport = False
                        End If

                        If mNumInsForVoid > 3000 Then
                            mExportVoid = True
                        Else
                            mExportVoid = False
                        End If

                    End If

                    If mExport Then
                        ' ToString is taken before the buffer is replaced, because the new
                        ' StringBuilder below throws away whatever was buffered.
                        batchText = strInsertQuery.ToString()
                        '.............
                        '     Insert Sale
                        '.............
                        If batchText <> "" Then
                            ' Mid keeps the first Len - 2 characters, which drops the ", " after
                            ' the last group; "(a), (b), " becomes "(a), (b)". The empty check
                            ' matters here: at the final step one buffer can be empty when every
                            ' row went to the other table, and Mid with a negative length raises
                            ' an ArgumentException.
                            AddDataForExportDashBoardSummaryData_SummarySaleByDate_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                    , Mid(batchText, 1, Len(batchText) - 2))
                        End If
                        ' A new builder and a zero count start the next batch. Row i is appended
                        ' to it further down in this same step.
                        strInsertQuery = New StringBuilder
                        mNumIns = 0

                    End If

                    ' The void buffer is flushed on its own count, independently of the sale
                    ' buffer above.
                    If mExportVoid Then
                        batchText = strInsertQueryForVoid.ToString()
                        '.............
                        '     Insert Void
                        '.............
                        If batchText <> "" Then
                            ' The void batch is trimmed the same way and sent to its own insert
                            ' helper. Its empty check covers a range with sale rows only.
                            AddDataForExportDashBoardSummaryData_SummaryVoidSaleByDate_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                    , Mid(batchText, 1, Len(batchText) - 2))
                        End If

                        strInsertQueryForVoid = New StringBuilder
                        mNumInsForVoid = 0

                    End If

                    If (i = tb.Rows.Count()) Then
                        Exit For
                    End If

                    ' sql is reused here to hold the MySQL-formatted sale date, not a query.
                    saleDate = CDate(tb.Rows(i).Item("SaleDate"))
                    sql = FormatDateForMySQL(saleDate)

                    ' Sale rows go to the sale table and every other status goes to the void
                    ' table. Any new status value therefore lands in the void figures.
                    If tb.Rows(i).Item("TransactionStatusID") = Sale.Sale_OrderTransaction_Info.enumStatus.Sale Then
                        ' Each row becomes "(" + the helper's value text + "), ". Money columns go
                        ' through CDec and the counts TotalBill and NoCustomer go through CInt
                        ' before the helper formats them.
                        strInsertQuery.Append("(" & StringForExportDashBoardSummaryData_SummarySaleByDate_ForCenterDB( _
                                                CInt(tb.Rows(i).Item("ShopID")), sql, _
                                                CDec(tb.Rows(i).Item("TotalRetailPrice")), _
                                                CDec(tb.Rows(i).Item("TotalRetailPriceVAT")), _
                                                CDec(tb.Rows(i).Item("DiscountPrice")), _
                                                CDec(tb.Rows(i).Item("DiscountPriceVAT")), _
                                                CDec(tb.Rows(i).Item("ServiceCharge")), _
                                                CDec(tb.Rows(i).Item("ServiceChargeVAT")), _
                                                CDec(tb.Rows(i).Item("ReceiptSalePrice")), _
                                                CDec(tb.Rows(i).Item("ReceiptSalePriceVAT")), _
                                                CDec(tb.Rows(i).Item("TotalAmount")), _
                                                CInt(tb.Rows(i).Item("TotalBill")), _
                                                CInt(tb.Rows(i).Item("NoCustomer")) _
                                                ) & "), ")
                        ' The count goes up only after the append, so it always equals the number
                        ' of groups in the sale buffer.
                        mNumIns += 1
                    Else
                        ' The void group passes the same thirteen values in the same order as the
                        ' sale group. Only the formatter it goes to is different.
                        strInsertQueryForVoid.Append("(" & StringForExportDashBoardSummaryData_SummaryVoidSaleByDate_ForCenterDB( _
                                 CInt(tb.Rows(i).Item("ShopID")), sql, _
                                 CDec(tb.Rows(i).Item("TotalRetailPrice")), _
                                 CDec(tb.Rows(i).Item("TotalRetailPriceVAT")), _
                                 CDec(tb.Rows(i).Item("DiscountPrice")), _
                                 CDec(tb.Rows(i).Item("DiscountPriceVAT")), _
                                 CDec(tb.Rows(i).Item("ServiceCharge")), _
                                 CDec(tb.Rows(i).Item("ServiceChargeVAT")), _
                                 CDec(tb.Rows(i).Item("ReceiptSalePrice")), _
                                 CDec(tb.Rows(i).Item("ReceiptSalePriceVAT")), _
                                 CDec(tb.Rows(i).Item("TotalAmount")), _
                                 CInt(tb.Rows(i).Item("TotalBill")), _
                                 CInt(tb.Rows(i).Item("NoCustomer")) _
                                 ) & "), ")

                        mNumInsForVoid += 1
                    End If
                Next
            End If
            '-----------------------------
            ' Sale By Month - VoidSaleByMonth
            '-----------------------------
            nowProcessDetail = "Get SumSaleByMonth/ VoidSaleByMonth Data"
            ' tb now holds month rows. They carry SaleYear and SaleMonth instead of SaleDate, and
            ' they are read over the startMonth to endMonth range.
            tb = GetDashBoardSummarySaleByMonth(dbUtil, objCenterCnn, objTran, groupOfShopID, startMonthForMySQL, endMonthForMySQL)

            nowProcessDetail = "Delete SumSaleByMonth/ VoidSaleByMonth Data Into DB"
            ' One delete per month per table, from the first of startDate's month through
            ' endDate's month. A range inside a single month deletes just that month.
            tranDate = startMonth
            ' Example: with startDate on 10 March and endDate on 5 May, startMonth is 1 March and
            ' endMonth is 31 May. tranDate takes the values 1 March, 1 April and 1 May, and the
            ' loop stops at 1 June.
            Do While tranDate < endMonth
                ' The year is formatted with the invariant culture so that a non-Gregorian current
                ' culture calendar cannot change the year number used in the delete.
                tranYear = CInt((tranDate.ToString("yyyy", ci)))
                tranMonth = Month(tranDate)
                ' Month tables are cleared by a year and month pair, not by a date range, so the
                ' delete helper takes tranYear and tranMonth.
                DeleteDashBoardSummaryData_SaleByMonth_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SumSaleByMonth", tranYear, tranMonth, groupOfShopID)
                DeleteDashBoardSummaryData_SaleByMonth_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SumVoidSaleByMonth", tranYear, tranMonth, groupOfShopID)
                ' AddMonths on the 1st of a month always lands on the 1st of the next month, so
                ' tranDate stays on month starts throughout the loop.
                tranDate = tranDate.AddMonths(1)
            Loop

            nowProcessDetail = "Add SumSaleByMonth/ VoidSaleByMonth Data Into DB"

            ' Fresh buffers and zero counts let this section start on its own, whatever the
            ' section above left behind.
            strInsertQuery = New StringBuilder
            strInsertQueryForVoid = New StringBuilder
            mNumIns = 0
            mNumInsForVoid = 0
            ' This is the same batching as the date section: a flush happens before the append
            ' once 3001 rows are buffered, and both buffers are flushed at i = Rows.Count.
            If tb.Rows.Count <> 0 Then
                For i = 0 To tb.Rows.Count
                    If i = 0 Then
                        mExport = False
                        mExportVoid = False
                    ElseIf (i = tb.Rows.Count()) Then
                        mExport = True
                        mExportVoid = True
                    Else

                        If mNumIns > 3000 Then
                            mExport = True
                        Else
                            mExport = False
                        End If

                        If mNumInsForVoid > 3000 Then
                            mExportVoid = True
                        Else
                            mExportVoid = False
                        End If

                    End If

                    If mExport Then
                        batchText = strInsertQuery.ToString()
                        '.............
                        '     Insert Sale
                        '.............
                        If batchText <> "" Then
                            ' Month sale rows go to the month sale helper. The empty check covers
                            ' a range whose month rows are all void, or all sale.
                            AddDataForExportDashBoardSummaryData_SummarySaleByMonth_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                    , Mid(batchText, 1, Len(batchText) - 2))
                        End If
                        strInsertQuery = New StringBuilder
                        mNumIns = 0

                    End If

                    If mExportVoid Then
                        batchText = strInsertQueryForVoid.ToString()
                        '.............
                        '     Insert Void
                        '.............
                        If batchText <> "" Then
                            AddDataForExportDashBoardSummaryData_SummaryVoidSaleByMonth_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                    , Mid(batchText, 1, Len(batchText) - 2))
                        End If

                        strInsertQueryForVoid = New StringBuilder
                        mNumInsForVoid = 0

                    End If

                    If (i = tb.Rows.Count()) Then
                        Exit For
                    End If

                    ' The status split is the same as in the date section: Sale rows go to the
                    ' month sale table, and every other status goes to the month void table.
                    If tb.Rows(i).Item("TransactionStatusID") = Sale.Sale_OrderTransaction_Info.enumStatus.Sale Then
                        ' ShopID, SaleYear and SaleMonth lead each month group. They are followed
                        ' by the same money and count values as the date rows.
                        strInsertQuery.Append("(" & StringForExportDashBoardSummaryData_SummarySaleByMonth_ForCenterDB( _
                                                  CInt(tb.Rows(i).Item("ShopID")), _
                                                  CInt(tb.Rows(i).Item("SaleYear")), _
                                                  CInt(tb.Rows(i).Item("SaleMonth")), _
                                                  CDec(tb.Rows(i).Item("TotalRetailPrice")), _
                                                  CDec(tb.Rows(i).Item("TotalRetailPriceVAT")), _
                                                  CDec(tb.Rows(i).Item("DiscountPrice")), _
                                                  CDec(tb.Rows(i).Item("DiscountPriceVAT")), _
                                                  CDec(tb.Rows(i).Item("ServiceCharge")), _
                                                  CDec(tb.Rows(i).Item("ServiceChargeVAT")), _
                                                  CDec(tb.Rows(i).Item("ReceiptSalePrice")), _
                                                  CDec(tb.Rows(i).Item("ReceiptSalePriceVAT")), _
                                                  CDec(tb.Rows(i).Item("TotalAmount")), _
                                                  CInt(tb.Rows(i).Item("TotalBill")), _
                                                  CInt(tb.Rows(i).Item("NoCustomer")) _
                                                  ) & "), ")
                        mNumIns += 1
                    Else
                        strInsertQueryForVoid.Append("(" & StringForExportDashBoardSummaryData_SummaryVoidSaleByMonth_ForCenterDB( _
                                 CInt(tb.Rows(i).Item("ShopID")), _
                                 CInt(tb.Rows(i).Item("SaleYear")), _
                                 CInt(tb.Rows(i).Item("SaleMonth")), _
                                 CDec(tb.Rows(i).Item("TotalRetailPrice")), _
                                 CDec(tb.Rows(i).Item("TotalRetailPriceVAT")), _
                                 CDec(tb.Rows(i).Item("DiscountPrice")), _
                                 CDec(tb.Rows(i).Item("DiscountPriceVAT")), _
                                 CDec(tb.Rows(i).Item("ServiceCharge")), _
                                 CDec(tb.Rows(i).Item("ServiceChargeVAT")), _
                                 CDec(tb.Rows(i).Item("ReceiptSalePrice")), _
                                 CDec(tb.Rows(i).Item("ReceiptSalePriceVAT")), _
                                 CDec(tb.Rows(i).Item("TotalAmount")), _
                                 CInt(tb.Rows(i).Item("TotalBill")), _
                                 CInt(tb.Rows(i).Item("NoCustomer")) _
                                 ) & "), ")

                        mNumInsForVoid += 1
                    End If
                Next
            End If

            '-----------------------------
            ' Sale By Hour
            '-----------------------------
            nowProcessDetail = "Get SumSaleByHour Data"
            ' Hour rows carry SaleDate plus SaleHour. They are read with the day bounds, not the
            ' month bounds.
            tb = GetDashBoardSummarySaleByHour(dbUtil, objCenterCnn, objTran, groupOfShopID, startDateForMySQL, endDateForMySQL)

            nowProcessDetail = "Delete SumSaleByHour Data Into DB"
            ' The hour table is cleared with the same date-range delete helper used for
            ' DB_SumSaleByDate, with the same bounds and shop group as the read above.
            DeleteDashBoardSummaryData_SaleByDate_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SumSaleByHour", startDateForMySQL, endDateForMySQL, groupOfShopID)

            nowProcessDetail = "Add SumSaleByHour Data Into DB"
            ' Only one buffer is used here. The void buffer and its count are not touched in this
            ' section.
            strInsertQuery = New StringBuilder
            mNumIns = 0
            If tb.Rows.Count <> 0 Then
                For i = 0 To tb.Rows.Count
                    If i = 0 Then
                        mExport = False
                    ElseIf (i = tb.Rows.Count()) Then
                        mExport = True
                    Else

                        ' The hour table uses the same 3001-row batch size as the date and month
                        ' tables.
                        If mNumIns > 3000 Then
                            mExport = True
                        Else
                            mExport = False
                        End If

                    End If

                    If mExport Then
                        batchText = strInsertQuery.ToString()
                        ' The empty check is needed because this loop drops rows. If every row in
                        ' tb has a non-sale status, the buffer is still empty at the final step,
                        ' and Mid would be given a negative length.
                        If batchText <> "" Then
                            AddDataForExportDashBoardSummaryData_SummarySaleByHour_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                    , Mid(batchText, 1, Len(batchText) - 2))
                        End If
                        strInsertQuery = New StringBuilder
                        mNumIns = 0
                    End If

                    If (i = tb.Rows.Count()) Then
                        Exit For
                    End If

                    saleDate = CDate(tb.Rows(i).Item("SaleDate"))
                    sql = FormatDateForMySQL(saleDate)

                    ' Only sale rows are kept for the hour table. Other statuses are dropped,
                    ' since no void-by-hour table is written in this run.
                    If tb.Rows(i).Item("TransactionStatusID") = Sale.Sale_OrderTransaction_Info.enumStatus.Sale Then
                        ' Each hour group puts SaleHour after the formatted date, ahead of the
                        ' same money and count values as the date rows.
                        strInsertQuery.Append("(" & StringForExportDashBoardSummaryData_SummarySaleByHour_ForCenterDB( _
                                 CInt(tb.Rows(i).Item("ShopID")), _
                                 sql, _
                                 CInt(tb.Rows(i).Item("SaleHour")), _
                                 CDec(tb.Rows(i).Item("TotalRetailPrice")), _
                                 CDec(tb.Rows(i).Item("TotalRetailPriceVAT")), _
                                 CDec(tb.Rows(i).Item("DiscountPrice")), _
                                 CDec(tb.Rows(i).Item("DiscountPriceVAT")), _
                                 CDec(tb.Rows(i).Item("ServiceCharge")), _
                                 CDec(tb.Rows(i).Item("ServiceChargeVAT")), _
                                 CDec(tb.Rows(i).Item("ReceiptSalePrice")), _
                                 CDec(tb.Rows(i).Item("ReceiptSalePriceVAT")), _
                                 CDec(tb.Rows(i).Item("TotalAmount")), _
                                 CInt(tb.Rows(i).Item("TotalBill")), _
                                 CInt(tb.Rows(i).Item("NoCustomer")) _
                                 ) & "), ")
                        mNumIns += 1
                    End If
                Next
            End If

            '-----------------------------
            ' Sale By Payment
            '-----------------------------
            nowProcessDetail = "Get SumSaleByPayment Data"
            ' No status column is read from payment rows, so every row returned is written to the
            ' payment table.
            tb = GetDashBoardSummarySaleByPayment(dbUtil, objCenterCnn, objTran, groupOfShopID, startDateForMySQL, endDateForMySQL)

            nowProcessDetail = "Delete SumSaleByPayment Data Into DB"
            ' DB_SaleByPayment is cleared with the date-range delete helper and the same bounds
            ' and shop group as the read.
            DeleteDashBoardSummaryData_SaleByDate_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SaleByPayment", startDateForMySQL, endDateForMySQL, groupOfShopID)

            nowProcessDetail = "Add SumSaleByPayment Data Into DB"
            strInsertQuery = New StringBuilder
            mNumIns = 0
            If tb.Rows.Count <> 0 Then
                For i = 0 To tb.Rows.Count
                    If i = 0 Then
                        mExport = False
                    ElseIf (i = tb.Rows.Count()) Then
                        mExport = True
                    Else

                        ' Payment, promotion, voucher and product batches are sent once 5001 rows
                        ' are buffered, instead of 3001.
                        If mNumIns > 5000 Then
                            mExport = True
                        Else
                            mExport = False
                        End If

                    End If

                    ' No empty check is needed here. Every row is appended, and a row is appended
                    ' right after each size flush, so the buffer holds at least one row whenever
                    ' mExport is set.
                    If mExport Then
                        batchText = strInsertQuery.ToString()
                        AddDataForExportDashBoardSummaryData_SaleByPayment_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                , Mid(batchText, 1, Len(batchText) - 2))
                        strInsertQuery = New StringBuilder
                        mNumIns = 0
                    End If

                    If (i = tb.Rows.Count()) Then
                        Exit For
                    End If

                    saleDate = CDate(tb.Rows(i).Item("SaleDate"))
                    sql = FormatDateForMySQL(saleDate)

                    ' A payment group holds ShopID, the formatted date, PayTypeID, PayPrice and
                    ' TotalBill. PayPrice is its only money value.
                    strInsertQuery.Append("(" & StringForExportDashBoardSummaryData_SaleByPayment_ForCenterDB( _
                        CInt(tb.Rows(i).Item("ShopID")), _
                        sql, _
                        CInt(tb.Rows(i).Item("PayTypeID")), _
                        CDec(tb.Rows(i).Item("PayPrice")), _
                        CInt(tb.Rows(i).Item("TotalBill")) _
                        ) & "), ")
                    mNumIns += 1

                Next
            End If

            '-----------------------------
            ' Sale By Promotion
            '-----------------------------
            nowProcessDetail = "Get SumPromotionByDate Data"
            ' Promotion rows are read per day with the day bounds. The month promotion rows come
            ' from a second query below.
            tb = GetDashBoardSummarySaleByPromotionByDate(dbUtil, objCenterCnn, objTran, groupOfShopID, startDateForMySQL, endDateForMySQL)

            nowProcessDetail = "Delete SumPromotionByDate Data Into DB"
            ' The daily promotion table is cleared by date range, like the sale-by-date tables.
            DeleteDashBoardSummaryData_SaleByDate_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SumPromotionByDate", startDateForMySQL, endDateForMySQL, groupOfShopID)

            nowProcessDetail = "Add SumPromotionByDate Data Into DB"
            strInsertQuery = New StringBuilder
            mNumIns = 0
            If tb.Rows.Count <> 0 Then
                For i = 0 To tb.Rows.Count
                    If i = 0 Then
                        mExport = False
                    ElseIf (i = tb.Rows.Count()) Then
                        mExport = True
                    Else

                        ' The 5001-row limit and the final flush work as in the payment loop.
                        ' Every row is appended, so a flush never meets an empty buffer.
                        If mNumIns > 5000 Then
                            mExport = True
                        Else
                            mExport = False
                        End If

                    End If

                    If mExport Then
                        batchText = strInsertQuery.ToString()
                        AddDataForExportDashBoardSummaryData_SummaryPromotionByDate_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                , Mid(batchText, 1, Len(batchText) - 2))
                        strInsertQuery = New StringBuilder
                        mNumIns = 0
                    End If

                    If (i = tb.Rows.Count()) Then
                        Exit For
                    End If

                    saleDate = CDate(tb.Rows(i).Item("SaleDate"))
                    sql = FormatDateForMySQL(saleDate)

                    ' Each promotion group holds ShopID, the formatted date, PromotionID,
                    ' TotalBill and DiscountPrice.
                    strInsertQuery.Append("(" & StringForExportDashBoardSummaryData_SummaryPromotionByDate_ForCenterDB( _
                        CInt(tb.Rows(i).Item("ShopID")), _
                        sql, CInt(tb.Rows(i).Item("PromotionID")), _
                        CDec(tb.Rows(i).Item("TotalBill")), _
                        CDec(tb.Rows(i).Item("DiscountPrice")) _
                        ) & "), ")
                    mNumIns += 1

                Next
            End If

            nowProcessDetail = "Get SumPromotionByMonth Data"
            ' The read uses startMonth to endMonth, so its rows match the months that the loop
            ' below clears.
            tb = GetDashBoardSummarySaleByPromotionByMonth(dbUtil, objCenterCnn, objTran, groupOfShopID, startMonthForMySQL, endMonthForMySQL)

            nowProcessDetail = "Delete SumPromotionByMonth Data Into DB"
            tranDate = startMonth
            ' This is the same month walk as the sale-by-month delete: one delete per month, from
            ' startDate's month through endDate's month.
            Do While tranDate < endMonth
                tranYear = CInt(tranDate.ToString("yyyy", ci))
                tranMonth = Month(tranDate)
                DeleteDashBoardSummaryData_SaleByMonth_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SumPromotionByMonth", tranYear, tranMonth, groupOfShopID)
                tranDate = tranDate.AddMonths(1)
            Loop

            nowProcessDetail = "Add SumPromotionByMonth Data Into DB"
            strInsertQuery = New StringBuilder
            mNumIns = 0
            If tb.Rows.Count <> 0 Then
                For i = 0 To tb.Rows.Count
                    If i = 0 Then
                        mExport = False
                    ElseIf (i = tb.Rows.Count()) Then
                        mExport = True
                    Else

                        If mNumIns > 5000 Then
                            mExport = True
                        Else
                            mExport = False
                        End If

                    End If

                    If mExport Then
                        batchText = strInsertQuery.ToString()
                        AddDataForExportDashBoardSummaryData_SummaryPromotionByMonth_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                , Mid(batchText, 1, Len(batchText) - 2))
                        strInsertQuery = New StringBuilder
                        mNumIns = 0
                    End If

                    If (i = tb.Rows.Count()) Then
                        Exit For
                    End If

                    ' Month promotion groups are keyed by ShopID, SaleYear, SaleMonth and
                    ' PromotionID, followed by TotalBill and DiscountPrice.
                    strInsertQuery.Append("(" & StringForExportDashBoardSummaryData_SummaryPromotionByMonth_ForCenterDB( _
                        CInt(tb.Rows(i).Item("ShopID")), _
                        CInt(tb.Rows(i).Item("SaleYear")), _
                        CInt(tb.Rows(i).Item("SaleMonth")), _
                        CInt(tb.Rows(i).Item("PromotionID")), _
                        CDec(tb.Rows(i).Item("TotalBill")), _
                        CDec(tb.Rows(i).Item("DiscountPrice")) _
                        ) & "), ")
                    mNumIns += 1

                Next
            End If


            '-----------------------------
            ' Sale By Voucher
            '-----------------------------
            nowProcessDetail = "Get SumVoucherByDate Data"
            ' Voucher rows are grouped by VoucherTypeID and read with the day bounds.
            tb = GetDashBoardSummarySaleByVoucherByDate(dbUtil, objCenterCnn, objTran, groupOfShopID, startDateForMySQL, endDateForMySQL)

            nowProcessDetail = "Delete SumVoucherByDate Data Into DB"
            ' The daily voucher table is cleared by date range with the same bounds as the read.
            DeleteDashBoardSummaryData_SaleByDate_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SumVoucherByDate", startDateForMySQL, endDateForMySQL, groupOfShopID)

            nowProcessDetail = "Add SumVoucherByDate Data Into DB"
            strInsertQuery = New StringBuilder
            mNumIns = 0
            If tb.Rows.Count <> 0 Then
                For i = 0 To tb.Rows.Count
                    If i = 0 Then
                        mExport = False
                    ElseIf (i = tb.Rows.Count()) Then
                        mExport = True
                    Else

                        If mNumIns > 5000 Then
                            mExport = True
                        Else
                            mExport = False
                        End If

                    End If

                    If mExport Then
                        batchText = strInsertQuery.ToString()
                        AddDataForExportDashBoardSummaryData_SummaryVoucherByDate_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                , Mid(batchText, 1, Len(batchText) - 2))
                        strInsertQuery = New StringBuilder
                        mNumIns = 0
                    End If

                    If (i = tb.Rows.Count()) Then
                        Exit For
                    End If

                    saleDate = CDate(tb.Rows(i).Item("SaleDate"))
                    sql = FormatDateForMySQL(saleDate)

                    strInsertQuery.Append("(" & StringForExportDashBoardSummaryData_SummaryPromotionByDate_ForCenterDB( _
                        CInt(tb.Rows(i).Item("ShopID")), _
                        sql, CInt(tb.Rows(i).Item("VoucherTypeID")), _
                        CDec(tb.Rows(i).Item("TotalBill")), _
                        CDec(tb.Rows(i).Item("DiscountPrice")) _
                        ) & "), ")
                    mNumIns += 1

                Next
            End If

            nowProcessDetail = "Get SumVoucherByMonth Data"
            ' Month voucher rows cover startMonth through endMonth, the same months that the loop
            ' below clears.
            tb = GetDashBoardSummarySaleByVoucherByMonth(dbUtil, objCenterCnn, objTran, groupOfShopID, startMonthForMySQL, endMonthForMySQL)

            nowProcessDetail = "Delete SumVoucherByMonth Data Into DB"
            tranDate = startMonth
            Do While tranDate < endMonth
                tranYear = CInt(tranDate.ToString("yyyy", ci))
                tranMonth = Month(tranDate)
                DeleteDashBoardSummaryData_SaleByMonth_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SumVoucherByMonth", tranYear, tranMonth, groupOfShopID)
                tranDate = tranDate.AddMonths(1)
            Loop

            nowProcessDetail = "Add SumVoucherByMonth Data Into DB"
            strInsertQuery = New StringBuilder
            mNumIns = 0
            If tb.Rows.Count <> 0 Then
                For i = 0 To tb.Rows.Count
                    If i = 0 Then
                        mExport = False
                    ElseIf (i = tb.Rows.Count()) Then
                        mExport = True
                    Else

                        If mNumIns > 5000 Then
                            mExport = True
                        Else
                            mExport = False
                        End If

                    End If

                    If mExport Then
                        batchText = strInsertQuery.ToString()
                        AddDataForExportDashBoardSummaryData_SummaryVoucherByMonth_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                , Mid(batchText, 1, Len(batchText) - 2))
                        strInsertQuery = New StringBuilder
                        mNumIns = 0
                    End If

                    If (i = tb.Rows.Count()) Then
                        Exit For
                    End If

                    ' Month voucher groups are keyed by ShopID, SaleYear, SaleMonth and
                    ' VoucherTypeID, followed by TotalBill and DiscountPrice.
                    strInsertQuery.Append("(" & StringForExportDashBoardSummaryData_SummaryVoucherByMonth_ForCenterDB( _
                        CInt(tb.Rows(i).Item("ShopID")), _
                        CInt(tb.Rows(i).Item("SaleYear")), _
                        CInt(tb.Rows(i).Item("SaleMonth")), _
                        CInt(tb.Rows(i).Item("VoucherTypeID")), _
                        CDec(tb.Rows(i).Item("TotalBill")), _
                        CDec(tb.Rows(i).Item("DiscountPrice")) _
                        ) & "), ")
                    mNumIns += 1

                Next
            End If

            '-----------------------------
            ' SaleByHQProduct 商品
            '-----------------------------
            nowProcessDetail = "Get SaleByProductItem Data"
            ' The same query runs three times with levels 1, 2 and 3. Each level must be paired
            ' with the center table deleted and filled right after it.
            tb = GetDashBoardSummarySaleByProduct(dbUtil, objCenterCnn, objTran, groupOfShopID, startDateForMySQL, endDateForMySQL, 1) '# - For Item
            nowProcessDetail = "Delete SaleByProductItem Data Into DB"
            ' Item rows are cleared with the date-range helper, using the same bounds and shop
            ' group as the level 1 read.
            DeleteDashBoardSummaryData_SaleByDate_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SaleByProductItem", startDateForMySQL, endDateForMySQL, groupOfShopID)
            nowProcessDetail = "Add SaleByProductItem Data Into DB"
            strInsertQuery = New StringBuilder
            mNumIns = 0
            If tb.Rows.Count <> 0 Then
                For i = 0 To tb.Rows.Count
                    If i = 0 Then
                        mExport = False
                    ElseIf (i = tb.Rows.Count()) Then
                        mExport = True
                    Else

                        If mNumIns > 5000 Then
                            mExport = True
                        Else
                            mExport = False
                        End If

                    End If

                    If mExport Then
                        batchText = strInsertQuery.ToString()
                        AddDataForExportDashBoardSummaryData_SaleByProduct_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                , Mid(batchText, 1, Len(batchText) - 2))
                        strInsertQuery = New StringBuilder
                        mNumIns = 0
                    End If

                    If (i = tb.Rows.Count()) Then
                        Exit For
                    End If

                    saleDate = CDate(tb.Rows(i).Item("SaleDate"))
                    sql = FormatDateForMySQL(saleDate)

                    ' An item group holds ShopID, the formatted date, ProductID, ProductDeptID,
                    ' Amount and SalePrice. Amount and SalePrice both go through CDec.
                    strInsertQuery.Append("(" & StringForExportDashBoardSummaryData_SaleByProduct_ForCenterDB( _
                        CInt(tb.Rows(i).Item("ShopID")), _
                        sql, _
                        CInt(tb.Rows(i).Item("ProductID")), _
                        CInt(tb.Rows(i).Item("ProductDeptID")), _
                        CDec(tb.Rows(i).Item("Amount")), _
                        CDec(tb.Rows(i).Item("SalePrice")) _
                        ) & "), ")
                    mNumIns += 1

                Next
            End If

            '-----------------------------
            ' SaleByHQProductDept 部門
            '-----------------------------
            nowProcessDetail = "Get SaleByProductDept Data"
            ' Level 2 rows carry ProductDeptID with its ProductGroupID instead of a ProductID.
            ' They fill DB_SaleByProductDept.
            tb = GetDashBoardSummarySaleByProduct(dbUtil, objCenterCnn, objTran, groupOfShopID, startDateForMySQL, endDateForMySQL, 2) '# - For ProductDept
            nowProcessDetail = "Delete SaleByProductDept Data Into DB"
            DeleteDashBoardSummaryData_SaleByDate_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SaleByProductDept", startDateForMySQL, endDateForMySQL, groupOfShopID)
            nowProcessDetail = "Add SaleByProductDept Data Into DB"
            strInsertQuery = New StringBuilder
            mNumIns = 0
            If tb.Rows.Count <> 0 Then
                For i = 0 To tb.Rows.Count
                    If i = 0 Then
                        mExport = False
                    ElseIf (i = tb.Rows.Count()) Then
                        mExport = True
                    Else

                        If mNumIns > 5000 Then
                            mExport = True
                        Else
                            mExport = False
                        End If

                    End If

                    If mExport Then
                        batchText = strInsertQuery.ToString()
                        AddDataForExportDashBoardSummaryData_SaleByProductDept_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                , Mid(batchText, 1, Len(batchText) - 2))
                        strInsertQuery = New StringBuilder
                        mNumIns = 0
                    End If

                    If (i = tb.Rows.Count()) Then
                        Exit For
                    End If

                    saleDate = CDate(tb.Rows(i).Item("SaleDate"))
                    sql = FormatDateForMySQL(saleDate)

                    ' A department group holds ShopID, the formatted date, ProductDeptID,
                    ' ProductGroupID, Amount and SalePrice.
                    strInsertQuery.Append("(" & StringForExportDashBoardSummaryData_SaleByProductDept_ForCenterDB( _
                        CInt(tb.Rows(i).Item("ShopID")), _
                        sql, _
                        CInt(tb.Rows(i).Item("ProductDeptID")), _
                        CInt(tb.Rows(i).Item("ProductGroupID")), _
                        CDec(tb.Rows(i).Item("Amount")), _
                        CDec(tb.Rows(i).Item("SalePrice")) _
                        ) & "), ")
                    mNumIns += 1

                Next
            End If

            '-----------------------------
            ' SaleByHQProductGroup グループ
            '-----------------------------
            nowProcessDetail = "Get SaleByProductGroup Data"
            ' Level 3 rows carry only ProductGroupID as their product key. They fill
            ' DB_SaleByProductGroup.
            tb = GetDashBoardSummarySaleByProduct(dbUtil, objCenterCnn, objTran, groupOfShopID, startDateForMySQL, endDateForMySQL, 3) '# - For ProductGroup
            nowProcessDetail = "Delete SaleByProductGroup Data Into DB"
            DeleteDashBoardSummaryData_SaleByDate_ForCenterDB(dbUtil, objCenterCnn, objTran, "DB_SaleByProductGroup", startDateForMySQL, endDateForMySQL, groupOfShopID)
            nowProcessDetail = "Add SaleByProductGroup Data Into DB"
            strInsertQuery = New StringBuilder
            mNumIns = 0
            If tb.Rows.Count <> 0 Then
                For i = 0 To tb.Rows.Count
                    If i = 0 Then
                        mExport = False
                    ElseIf (i = tb.Rows.Count()) Then
                        mExport = True
                    Else

                        If mNumIns > 5000 Then
                            mExport = True
                        Else
                            mExport = False
                        End If

                    End If

                    If mExport Then
                        batchText = strInsertQuery.ToString()
                        AddDataForExportDashBoardSummaryData_SaleByProductGroup_ForCenterDB(dbUtil, objCenterCnn, objTran _
                                                , Mid(batchText, 1, Len(batchText) - 2))
                        strInsertQuery = New StringBuilder
                        mNumIns = 0
                    End If

                    If (i = tb.Rows.Count()) Then
                        Exit For
                    End If

                    saleDate = CDate(tb.Rows(i).Item("SaleDate"))
                    sql = FormatDateForMySQL(saleDate)

                    ' A product group row holds ShopID, the formatted date, ProductGroupID, Amount
                    ' and SalePrice.
                    strInsertQuery.Append("(" & StringForExportDashBoardSummaryData_SaleByProductGroup_ForCenterDB( _
                        CInt(tb.Rows(i).Item("ShopID")), _
                        sql, _
                        CInt(tb.Rows(i).Item("ProductGroupID")), _
                        CDec(tb.Rows(i).Item("Amount")), _
                        CDec(tb.Rows(i).Item("SalePrice")) _
                        ) & "), ")
                    mNumIns += 1

                Next
            End If

            ' Commit happens only after every section has been written. If any step throws,
            ' nowProcessDetail names the section that was running, and it is put at the front of
            ' resultText.
            objTran.Commit()

            nowProcessDetail = "Success"

        Catch ex As Exception
            ' Rollback undoes every delete and insert of this run. The error rows written after it
            ' go to the shop database and to the center export log outside the transaction, so
            ' they are kept.
            objTran.Rollback()
            ' ex.ToString includes the exception type, message and stack trace, so resultText can
            ' run to many lines.
            resultText = nowProcessDetail & " : " & ex.ToString()
            InsertErrorDetail(dbUtil, objCnn, "Calculate Data For Export To DashBoard Summary Failed : " & resultText)
            WriteDataLogFile(writeLogFolder, resultText, " ")

            ' The finishing time is read after the rollback, so it also covers the time spent
            ' failing.
            nowExportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
            ' Code 11 marks this summary export in the log both here and on success. The last
            ' argument is 0 on failure and 1 on success.
            InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 11, currentTranTime, nowExportDate, resultText, 0)

            ' The caller gets False with resultText filled in. The success logging after the Try
            ' is not reached.
            Return False
        End Try
        ' Reached only after Commit has succeeded.
        nowProcessDetail = "Export Dash Board Summary Data For CenterDB : Success"
        WriteDataLogFile(writeLogFolder, nowProcessDetail, " ")

        ' The finish time is read after the commit, from the center server clock.
        nowExportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        ' A success row passes an empty message where a failure row passes resultText.
        InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 11, currentTranTime, nowExportDate, "", 1)
        ' resultText is cleared so that a success leaves no message for the caller.
        resultText = ""

        ' result is never changed, so a run that reaches here always returns True. Failures leave
        ' through the Return False in the Catch.
        Return result
    End Function

    ''' <summary>
    ''' Calculate Master Data To Export To DB For DashBoard Master Data For CenterDB
    ''' </summary>
    ''' <param name="objCnn">Connection For ShopDB</param>
    ''' <param name="objCenterCnn">Connection For CenterDB</param>
    ''' <param name="startDate">Start Date</param>
    ''' <param name="endDate">End Date</param>
    ''' <param name="resultText">Result Text</param>
    ''' <returns>Boolean (False = Fail, True = Success)</returns>
    Friend Function CalculateDashBoardMasterDataForExport(ByVal dbUtil As CDBUtil, _
                                                    ByVal objCnn As MySqlConnection, _
                                                    ByVal objCenterCnn As MySqlConnection, _
                                                    ByVal startDate As Date, _
                                                    ByVal endDate As Date, _
                                                    ByVal writeLogFolder As String, _
                                                    ByRef resultText As String) As Boolean
        Dim result As Boolean = True

        ' currentTranTime is the center server time at the start of the master run. It becomes the
        ' start time in the export log row on success or failure.
        Dim currentTranTime As String
        Dim i As Integer
        ' deletedCondition holds the inverted Deleted flag written for each shop in the shop
        ' insert loop.
        Dim deletedCondition As Integer
        Dim nowProcessDetail As String
        Dim nowExportDate As String

        ' Every table here except tbCenterShop is read from the shop connection, and all of them
        ' are read before the transaction opens.
        Dim tbProduct As DataTable
        Dim tbProductDept As DataTable
        Dim tbProductGroup As DataTable
        Dim tbPayType As DataTable

        Dim tbPromotion As DataTable
        Dim tbVoucher As DataTable


        Dim tbShop As DataTable
        Dim tbCenterShop As DataTable
        ' This is read before any data is fetched, so the logged start time also covers the reads
        ' below.
        currentTranTime = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        nowProcessDetail = "Get Dash Board Master Data For Export"
        Dim startDateForMySQL As String
        Dim endDateForMySQL As String
        Dim objTran As MySqlTransaction

        startDateForMySQL = FormatDateForMySQL(startDate)
        ' Here the end bound is the day after endDate, while the summary export passes endDate
        ' itself.
        endDateForMySQL = FormatDateForMySQL(endDate.AddDays(1))

        WriteDataLogFile(writeLogFolder, nowProcessDetail, "")

        tbProductGroup = New DataTable
        tbProductDept = New DataTable
        ' tbProductGroup and tbProductDept start empty and are handed to the product query. The
        ' group and department rows written below come only from that call.
        tbProduct = GetDashBoardProductMaster(dbUtil, objCnn, startDateForMySQL, endDateForMySQL, tbProductGroup, tbProductDept)

        tbVoucher = New DataTable
        ' tbVoucher is filled by the same call that returns the promotion rows.
        tbPromotion = GetDashBoardPromotionAndVoucherInfo(dbUtil, objCnn, tbVoucher)

        ' Pay types and shops come from the shop connection, while the center shop list supplies
        ' each shop's RegionID.
        tbPayType = GetDashBoardPayType(dbUtil, objCnn)
        tbShop = GetDashBoardShopInfo(dbUtil, objCnn)
        ' The center shop list is read through the center connection, with no transaction open
        ' yet.
        tbCenterShop = GetCurrentDashBoardDBShopInfo(dbUtil, objCenterCnn)

        ' Region IDs are looked up in the center shop list before the transaction opens. The
        ' center ShopID is matched against the shop's ProductLevelID. A shop with no center row
        ' gets region 0, and when several rows match only the first is used.
        For i = 0 To tbShop.Rows.Count - 1
            ' The filter text is built from the raw value, so ProductLevelID has to be numeric for
            ' Select to parse it.
            Dim sDR() As DataRow = tbCenterShop.Select("ShopID = " & tbShop.Rows(i).Item("ProductLevelID"))
            ' Example: a shop with ProductLevelID 12 matches the center row with ShopID 12 and
            ' takes its RegionID.
            If sDR.Length <> 0 Then
                ' RegionID is written into tbShop itself, so the shop insert loop reads it from
                ' the same row.
                tbShop.Rows(i).Item("RegionID") = sDR(0).Item("RegionID")
            Else
                tbShop.Rows(i).Item("RegionID") = 0
            End If
        Next

        nowProcessDetail = "Insert Dash Board Master Data To DB"
        WriteDataLogFile(writeLogFolder, nowProcessDetail, "")

        ' As in the summary export, every delete and insert below shares one Serializable
        ' transaction, and a failure rolls all of them back.
        objTran = objCenterCnn.BeginTransaction(IsolationLevel.Serializable)
        Try
            nowProcessDetail = "Delete Product Data Into DB"
            ' q counts the IDs or value groups in the current buffer since the last flush. Every
            ' delete and insert loop sets it back to 0 before it starts.
            Dim q As Integer = 0
            Dim batchText As String
            Dim mExport As Boolean
            ' strInsertQuery is reused for both ID lists and value groups. Each loop starts with a
            ' fresh builder.
            Dim strInsertQuery As StringBuilder = New StringBuilder
            ' For each master table, existing center rows are first deleted by ID in lists of at
            ' most 3001 IDs. They are then re-inserted in batches of at most 2001 rows. Center
            ' rows whose IDs are not in the source table are left untouched.
            For i = 0 To tbProduct.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf (i = tbProduct.Rows.Count()) Then
                    mExport = True
                Else

                    ' Example: with 4000 products, q reaches 3001 when i is 3001. IDs from rows 0
                    ' to 3000 go in the first delete, and the other 999 go in the final one.
                    If q > 3000 Then
                        mExport = True
                    Else
                        mExport = False
                    End If

                End If

                If mExport Then
                    batchText = strInsertQuery.ToString()
                    If batchText <> "" Then
                        ' Strips the trailing ", " so batchText is a comma-separated list of IDs.
                        batchText = Mid(batchText, 1, Len(batchText) - 2)

                        ' Each call gets the table, its key column and the comma-separated ID
                        ' list, so there is one delete per batch.
                        DeleteDashBoardMasterData(dbUtil, objCenterCnn, objTran, "DB_ProductItem", "ProductItemID", batchText)

                    End If
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbProduct.Rows.Count()) Then
                    Exit For
                End If

                ' The ID is added as plain text followed by ", " with no quotes, so the list
                ' relies on ProductID holding a number.
                strInsertQuery.Append(tbProduct.Rows(i).Item("ProductID") & ", ")
                q += 1
            Next

            nowProcessDetail = "Add Product Data Into DB"

            strInsertQuery = New StringBuilder
            q = 0
            ' With no rows the loop leaves at i = 0 without flushing. Otherwise a row is appended
            ' after every flush, so batchText is never empty when Mid trims it.
            For i = 0 To tbProduct.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf q > 2000 Then
                    ' Example: with 2500 products, q is 2001 when i is 2001. Rows 0 to 2000 form
                    ' the first insert and rows 2001 to 2499 form the second.
                    mExport = True
                ElseIf (i = tbProduct.Rows.Count()) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString()
                    batchText = Mid(batchText, 1, Len(batchText) - 2)
                    ' Each product batch is a list of "(...)" groups passed to one insert call.
                    AddDataForExportDashBoardMasterData_Product_ForCenterDB(dbUtil, objCenterCnn, objTran, batchText)
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbProduct.Rows.Count()) Then
                    Exit For
                End If
                ' DBNull text is replaced by "" in the DataTable itself, because CStr on DBNull
                ' throws an InvalidCastException.
                If IsDBNull(tbProduct.Rows(i).Item("ProductCode")) Then
                    tbProduct.Rows(i).Item("ProductCode") = ""
                End If

                If IsDBNull(tbProduct.Rows(i).Item("ProductName")) Then
                    tbProduct.Rows(i).Item("ProductName") = ""
                End If
                ' A product group holds ProductID, ProductLevelID, code, name, ProductDeptID and
                ' ProductOrdering, in that order.
                strInsertQuery.Append("(" & StringForExportDashBoardMasterData_Product_ForCenterDB( _
                    CInt(tbProduct.Rows(i).Item("ProductID")), _
                    CInt(tbProduct.Rows(i).Item("ProductLevelID")), _
                    CStr(tbProduct.Rows(i).Item("ProductCode")), _
                    CStr(tbProduct.Rows(i).Item("ProductName")), _
                    CInt(tbProduct.Rows(i).Item("ProductDeptID")), _
                    CInt(tbProduct.Rows(i).Item("ProductOrdering")) _
                    ) & "), ")
                q += 1
            Next

            nowProcessDetail = "Delete ProductDept Data Into DB"
            q = 0

            strInsertQuery = New StringBuilder
            ' Departments use the same delete-then-insert batching as products, with ProductDeptID
            ' as the key.
            For i = 0 To tbProductDept.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf (q > 3000) Then
                    mExport = True
                ElseIf (i = tbProductDept.Rows.Count) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString()
                    If batchText <> "" Then
                        batchText = Mid(batchText, 1, Len(batchText) - 2)
                        DeleteDashBoardMasterData(dbUtil, objCenterCnn, objTran, "DB_ProductDept", "ProductDeptID", batchText)
                    End If
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbProductDept.Rows.Count()) Then
                    Exit For
                End If
                strInsertQuery.Append(tbProductDept.Rows(i).Item("ProductDeptID") & ", ")
                q += 1
            Next

            nowProcessDetail = "Add Product Dept Data Into DB"

            strInsertQuery = New StringBuilder
            q = 0
            For i = 0 To tbProductDept.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf q > 2000 Then
                    mExport = True
                ElseIf (i = tbProductDept.Rows.Count()) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString()
                    batchText = Mid(batchText, 1, Len(batchText) - 2)
                    AddDataForExportDashBoardMasterData_ProductDept_ForCenterDB(dbUtil, objCenterCnn, objTran, batchText)
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbProductDept.Rows.Count()) Then
                    Exit For
                End If
                If IsDBNull(tbProductDept.Rows(i).Item("ProductDeptCode")) Then
                    tbProductDept.Rows(i).Item("ProductDeptCode") = ""
                End If
                If IsDBNull(tbProductDept.Rows(i).Item("ProductDeptName")) Then
                    tbProductDept.Rows(i).Item("ProductDeptName") = ""
                End If
                ' A department group holds ProductDeptID, ProductLevelID, code, name,
                ' ProductGroupID and ProductDeptOrdering.
                strInsertQuery.Append("(" & StringForExportDashBoardMasterData_ProductDept_ForCenterDB( _
                    CInt(tbProductDept.Rows(i).Item("ProductDeptID")), _
                    CInt(tbProductDept.Rows(i).Item("ProductLevelID")), _
                    CStr(tbProductDept.Rows(i).Item("ProductDeptCode")), _
                    CStr(tbProductDept.Rows(i).Item("ProductDeptName")), _
                    CInt(tbProductDept.Rows(i).Item("ProductGroupID")), _
                    CInt(tbProductDept.Rows(i).Item("ProductDeptOrdering")) _
                ) & "), ")
                q += 1
            Next

            nowProcessDetail = "Delete Product Group Data Into DB"
            q = 0
            strInsertQuery = New StringBuilder
            ' Product groups follow the same pattern, keyed by ProductGroupID.
            For i = 0 To tbProductGroup.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf (q > 3000) Then
                    mExport = True
                ElseIf (i = tbProductGroup.Rows.Count) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString()

                    If batchText <> "" Then
                        batchText = Mid(batchText, 1, Len(batchText) - 2)
                        DeleteDashBoardMasterData(dbUtil, objCenterCnn, objTran, "DB_ProductGroup", "ProductGroupID", batchText)
                    End If
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbProductGroup.Rows.Count()) Then
                    Exit For
                End If
                strInsertQuery.Append(tbProductGroup.Rows(i).Item("ProductGroupID") & ", ")
                q += 1
            Next

            nowProcessDetail = "Add Product Group Data Into DB"

            strInsertQuery = New StringBuilder
            q = 0
            For i = 0 To tbProductGroup.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf q > 2000 Then
                    mExport = True
                ElseIf (i = tbProductGroup.Rows.Count()) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString
                    batchText = Mid(batchText, 1, Len(batchText) - 2)
                    AddDataForExportDashBoardMasterData_ProductGroup_ForCenterDB(dbUtil, objCenterCnn, objTran, batchText)
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbProductGroup.Rows.Count()) Then
                    Exit For
                End If
                If IsDBNull(tbProductGroup.Rows(i).Item("ProductGroupCode")) Then
                    tbProductGroup.Rows(i).Item("ProductGroupCode") = ""
                End If
                If IsDBNull(tbProductGroup.Rows(i).Item("ProductGroupName")) Then
                    tbProductGroup.Rows(i).Item("ProductGroupName") = ""
                End If
                ' A product group row passes five values: ProductGroupID, ProductLevelID, code,
                ' name and ProductGroupOrdering.
                strInsertQuery.Append("(" & StringForExportDashBoardMasterData_ProductGroup_ForCenterDB( _
                    CInt(tbProductGroup.Rows(i).Item("ProductGroupID")), _
                    CInt(tbProductGroup.Rows(i).Item("ProductLevelID")), _
                    CStr(tbProductGroup.Rows(i).Item("ProductGroupCode")), _
                    CStr(tbProductGroup.Rows(i).Item("ProductGroupName")), _
                    CInt(tbProductGroup.Rows(i).Item("ProductGroupOrdering")) _
                    ) & "), ")
                q += 1
            Next

            nowProcessDetail = "Delete PayType Data Into DB"
            q = 0
            strInsertQuery = New StringBuilder
            ' Pay types are keyed by TypeID in the source table and by PayTypeID in
            ' DB_PayTypeInfo.
            For i = 0 To tbPayType.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf (i = tbPayType.Rows.Count) Then
                    mExport = True
                ElseIf (q > 3000) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString
                    If batchText <> "" Then
                        batchText = Mid(batchText, 1, Len(batchText) - 2)
                        DeleteDashBoardMasterData(dbUtil, objCenterCnn, objTran, "DB_PayTypeInfo", "PayTypeID", batchText)
                    End If
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbPayType.Rows.Count()) Then
                    Exit For
                End If
                strInsertQuery.Append(tbPayType.Rows(i).Item("TypeID") & ", ")
                q += 1
            Next

            nowProcessDetail = "Add PayType Data Into DB"

            strInsertQuery = New StringBuilder
            q = 0
            For i = 0 To tbPayType.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf q > 2000 Then
                    mExport = True
                ElseIf (i = tbPayType.Rows.Count()) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString
                    batchText = Mid(batchText, 1, Len(batchText) - 2)
                    AddDataForExportDashBoardMasterData_PayTypeInfo_ForCenterDB(dbUtil, objCenterCnn, objTran, batchText)
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbPayType.Rows.Count()) Then
                    Exit For
                End If
                If IsDBNull(tbPayType.Rows(i).Item("PayTypeCode")) Then
                    tbPayType.Rows(i).Item("PayTypeCode") = ""
                End If
                If IsDBNull(tbPayType.Rows(i).Item("DisplayName")) Then
                    tbPayType.Rows(i).Item("DisplayName") = ""
                End If
                ' A pay type group holds TypeID, ProductLevelID, PayTypeCode, DisplayName, EDCType
                ' and PayTypeOrdering.
                strInsertQuery.Append("(" & StringForExportDashBoardMasterData_PayTypeInfo_ForCenterDB( _
                    CInt(tbPayType.Rows(i).Item("TypeID")), _
                    CInt(tbPayType.Rows(i).Item("ProductLevelID")), _
                    CStr(tbPayType.Rows(i).Item("PayTypeCode")), _
                    CStr(tbPayType.Rows(i).Item("DisplayName")), _
                    CInt(tbPayType.Rows(i).Item("EDCType")), _
                    CInt(tbPayType.Rows(i).Item("PayTypeOrdering")) _
                    ) & "), ")
                q += 1
            Next

            nowProcessDetail = "Delete Promotion Data Into DB"
            q = 0
            strInsertQuery = New StringBuilder
            For i = 0 To tbPromotion.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf (i = tbPromotion.Rows.Count) Then
                    mExport = True
                ElseIf (q > 3000) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString
                    If batchText <> "" Then
                        batchText = Mid(batchText, 1, Len(batchText) - 2)
                        ' DB_PromotionInfo rows are matched on PromotionID against the list of
                        ' PriceGroupID values.
                        DeleteDashBoardMasterData(dbUtil, objCenterCnn, objTran, "DB_PromotionInfo", "PromotionID", batchText)
                    End If
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbPromotion.Rows.Count()) Then
                    Exit For
                End If
                ' Promotions are deleted and inserted by PriceGroupID.
                strInsertQuery.Append(tbPromotion.Rows(i).Item("PriceGroupID") & ", ")
                q += 1
            Next


            nowProcessDetail = "Add Promotion Data Into DB"

            strInsertQuery = New StringBuilder

            ' Starting at -1 makes the first row always begin a new level.
            Dim LastProductLevelID As Integer = -1
            ' subIndex is the position of the current row within its run of equal ProductLevelID
            ' values. It is passed as the last value of each group.
            Dim subIndex As Integer = 0
            Dim strPromotionCode As String

            q = 0
            For i = 0 To tbPromotion.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf q > 2000 Then
                    mExport = True
                ElseIf (i = tbPromotion.Rows.Count()) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString
                    batchText = Mid(batchText, 1, Len(batchText) - 2)
                    AddDataForExportDashBoardMasterData_Promotion_ForCenterDB(dbUtil, objCenterCnn, objTran, batchText)
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbPromotion.Rows.Count()) Then
                    Exit For
                End If

                ' The ordering number restarts at 1 whenever ProductLevelID differs from the
                ' previous row. It only counts within a level if rows arrive grouped by level.
                ' Example: levels 5, 5, 7, 5 give 1, 2, 1, 1.
                If LastProductLevelID <> tbPromotion.Rows(i).Item("ProductLevelID") Then
                    subIndex = 0
                    LastProductLevelID = CInt(tbPromotion.Rows(i).Item("ProductLevelID"))
                End If

                ' The table may have no PromotionCode column; in that case an empty code is
                ' written.
                If tbPromotion.Columns.Contains("PromotionCode") = True Then
                    If IsDBNull(tbPromotion.Rows(i).Item("PromotionCode")) Then
                        tbPromotion.Rows(i).Item("PromotionCode") = ""
                    End If
                    strPromotionCode = CStr(tbPromotion.Rows(i).Item("PromotionCode"))
                Else
                    strPromotionCode = ""
                End If

                If IsDBNull(tbPromotion.Rows(i).Item("PromotionPriceName")) Then
                    tbPromotion.Rows(i).Item("PromotionPriceName") = ""
                End If

                ' subIndex goes up before it is used, so the first row of each level gets 1.
                subIndex = subIndex + 1
                ' A promotion group holds PriceGroupID, ProductLevelID, the promotion code,
                ' PromotionPriceName and the per-level subIndex.
                strInsertQuery.Append("(" & StringForExportDashBoardMasterData_Promotion_ForCenterDB( _
                    CInt(tbPromotion.Rows(i).Item("PriceGroupID")), _
                    CInt(tbPromotion.Rows(i).Item("ProductLevelID")), _
                    strPromotionCode, _
                    CStr(tbPromotion.Rows(i).Item("PromotionPriceName")), _
                    subIndex) & "), ")
                q += 1
            Next

            nowProcessDetail = "Delete VoucherDetail Data Into DB"
            q = 0
            strInsertQuery = New StringBuilder
            ' Voucher types are deleted by VoucherTypeID, in ID lists of at most 3001, as for the
            ' other master tables.
            For i = 0 To tbVoucher.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf (i = tbVoucher.Rows.Count) Then
                    mExport = True
                ElseIf (q > 3000) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString
                    If batchText <> "" Then
                        batchText = Mid(batchText, 1, Len(batchText) - 2)
                        DeleteDashBoardMasterData(dbUtil, objCenterCnn, objTran, "DB_VoucherInfo", "VoucherTypeID", batchText)
                    End If
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbVoucher.Rows.Count()) Then
                    Exit For
                End If
                strInsertQuery.Append(tbVoucher.Rows(i).Item("VoucherTypeID") & ", ")
                q += 1
            Next

            nowProcessDetail = "Add Voucher Data Into DB"

            strInsertQuery = New StringBuilder

            ' Reset so voucher numbering does not continue from the last promotion level.
            LastProductLevelID = -1
            subIndex = 0

            q = 0
            For i = 0 To tbVoucher.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf q > 2000 Then
                    mExport = True
                ElseIf (i = tbVoucher.Rows.Count()) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString
                    batchText = Mid(batchText, 1, Len(batchText) - 2)
                    AddDataForExportDashBoardMasterData_VoucherInfo_ForCenterDB(dbUtil, objCenterCnn, objTran, batchText)
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbVoucher.Rows.Count()) Then
                    Exit For
                End If

                ' Same per-level numbering as for promotions: it restarts at 1 whenever
                ' ProductLevelID changes from the previous row.
                If LastProductLevelID <> tbVoucher.Rows(i).Item("ProductLevelID") Then
                    subIndex = 0
                    LastProductLevelID = CInt(tbVoucher.Rows(i).Item("ProductLevelID"))
                End If

                If IsDBNull(tbVoucher.Rows(i).Item("VoucherHeader")) Then
                    tbVoucher.Rows(i).Item("VoucherHeader") = ""
                End If
                If IsDBNull(tbVoucher.Rows(i).Item("VoucherTypeName")) Then
                    tbVoucher.Rows(i).Item("VoucherTypeName") = ""
                End If
                ' As with promotions, the first voucher of each level gets 1, and later rows in
                ' the same run count up from there.
                subIndex = subIndex + 1
                ' A voucher group holds VoucherTypeID, ProductLevelID, VoucherHeader,
                ' VoucherTypeName and subIndex.
                strInsertQuery.Append("(" & StringForExportDashBoardMasterData_VoucherInfo_ForCenterDB( _
                    CInt(tbVoucher.Rows(i).Item("VoucherTypeID")), _
                    CInt(tbVoucher.Rows(i).Item("ProductLevelID")), _
                    CStr(tbVoucher.Rows(i).Item("VoucherHeader")), _
                    CStr(tbVoucher.Rows(i).Item("VoucherTypeName")), _
                    subIndex) & "), ")
                q += 1
            Next

            nowProcessDetail = "Delete ShopInfo Data Into DB"
            q = 0
            strInsertQuery = New StringBuilder
            For i = 0 To tbShop.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf (i = tbShop.Rows.Count) Then
                    mExport = True
                ElseIf (q > 3000) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString
                    If batchText <> "" Then
                        batchText = Mid(batchText, 1, Len(batchText) - 2)
                        DeleteDashBoardMasterData(dbUtil, objCenterCnn, objTran, "DB_ShopInfo", "ShopID", batchText)
                    End If
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbShop.Rows.Count()) Then
                    Exit For
                End If

                ' Shops are deleted by ProductLevelID, and the same value is the first field
                ' inserted for each shop below.
                strInsertQuery.Append(tbShop.Rows(i).Item("ProductLevelID") & ", ")
                q += 1

            Next


            nowProcessDetail = "Add ShopInfo Data Into DB"

            strInsertQuery = New StringBuilder

            q = 0
            For i = 0 To tbShop.Rows.Count()
                If i = 0 Then
                    mExport = False
                ElseIf q > 2000 Then
                    mExport = True
                ElseIf (i = tbShop.Rows.Count()) Then
                    mExport = True
                Else
                    mExport = False
                End If

                If mExport Then
                    batchText = strInsertQuery.ToString
                    batchText = Mid(batchText, 1, Len(batchText) - 2)
                    AddDataForExportDashBoardMasterData_ShopInfo_ForCenterDB(dbUtil, objCenterCnn, objTran, batchText)
                    strInsertQuery = New StringBuilder
                    q = 0
                End If

                If (i = tbShop.Rows.Count()) Then
                    Exit For
                End If
                If IsDBNull(tbShop.Rows(i).Item("ProductLevelName")) Then
                    tbShop.Rows(i).Item("ProductLevelName") = ""
                End If
                ' Deleted
                If tbShop.Rows(i).Item("Deleted") = 0 Then
                    ' The flag is inverted: Deleted = 0 is written as 1, and any other value is
                    ' written as 0.
                    deletedCondition = 1
                Else
                    deletedCondition = 0
                End If
                ' A shop group holds ProductLevelID, ProductLevelName, the RegionID set before the
                ' transaction, ProductLevelOrder and deletedCondition.
                strInsertQuery.Append("(" & StringForExportDashBoardMasterData_ShopInfo_ForCenterDB( _
                    CInt(tbShop.Rows(i).Item("ProductLevelID")), _
                    CStr(tbShop.Rows(i).Item("ProductLevelName")), _
                    CInt(tbShop.Rows(i).Item("RegionID")), _
                    CInt(tbShop.Rows(i).Item("ProductLevelOrder")), _
                    deletedCondition) & "), ")
                q += 1
            Next

            ' Commit is reached only after every master table has been rebuilt. An exception in
            ' any step skips it and goes to the rollback.
            objTran.Commit()
            nowProcessDetail = "Success"

        Catch ex As Exception
            objTran.Rollback()
            ' resultText begins with the step that was running, followed by the full exception
            ' text.
            resultText = nowProcessDetail & " : " & ex.ToString()
            ' Written through the shop connection, outside the rolled-back center transaction, so
            ' the error record is kept.
            InsertErrorDetail(dbUtil, objCnn, "Calculate Dash Board Master Data To CenterDB Failed : " & resultText)
            WriteDataLogFile(writeLogFolder, resultText, "")

            nowExportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
            ' Code 10 marks the master export in the log, as 11 does for the summary export. The
            ' last argument is 0 on failure and 1 on success.
            InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 10, currentTranTime, nowExportDate, resultText, 0)

            Return False
        End Try
        ' Reached only after Commit has succeeded.
        nowProcessDetail = "Export Dash Board Master Data For CenterDB : Success."
        WriteDataLogFile(writeLogFolder, nowProcessDetail, "")

        nowExportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 10, currentTranTime, nowExportDate, "", 1)
        ' resultText is cleared so that a success leaves no message for the caller.
        resultText = ""

        Return result
    End Function

End Module
