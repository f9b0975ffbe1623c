' Static entry points that each start one export run and hand it to a processing routine in
' another class. Most write a line to the log folder, get rows or a date range through
' CalculateDataSQL, call the matching process and return its Boolean, with messages coming back
' through resultText. Each data kind has a manual run, over given dates or a single transaction or
' document, and usually an auto-export run whose range comes from CalculateDataSQL's start-and-end
' lookup. Auto runs take a server timestamp before processing and, only if the process succeeds,
' record it with the kind's data-type code. No state is kept between calls: objCnn is used for
' reading and logging, and objCenterCnn is only passed through.
Imports POSMySQL.POSControl.CDBUtil
Imports MySql.Data.MySqlClient
Imports POSUT = pRoMiSeUtil.pRoMiSeUtil
Public Class POSCalculateDataForExport
    ''' <summary>
    ''' Each code identifies one export kind in the lookup and log calls below, passed alongside an
    ''' ID that is 0 when no shop or inventory applies, so the codes must stay distinct for the
    ''' kinds to be told apart.
    ''' </summary>
    Public Const EXPORTCENTERDB_DATATYPE_SALE As Integer = 1
    Public Const EXPORTCENTERDB_DATATYPE_INVENTORY As Integer = 2
    Public Const EXPORTCENTERDB_DATATYPE_MEMBER As Integer = 3
    Public Const EXPORTCENTERDB_DATATYPE_REWARDPOINT As Integer = 4
    Public Const EXPORTCENTERDB_DATATYPE_REDEEMDETAIL As Integer = 5
    Public Const EXPORTCENTERDB_DATATYPE_USECOUPONVOUCHER As Integer = 6
    Public Const EXPORTCENTERDB_DATATYPE_PRODUCTMASTER As Integer = 7
    Public Const EXPORTCENTERDB_DATATYPE_MATERIALMASTER As Integer = 8
    Public Const EXPORTCENTERDB_DATATYPE_PAYMENTMASTER As Integer = 9
    Public Const EXPORTCENTERDB_DATATYPE_DASHBOARD_PRODUCTMASTER As Integer = 10
    Public Const EXPORTCENTERDB_DATATYPE_DASHBOARD_SUMMARYSALE As Integer = 11
    ''' <summary>
    ''' Sale export over a date range for one shop, without the center database: the center
    ''' connection is Nothing, the fetch's final flag and the process's center flag are False, the
    ''' log folder is empty and no log line is written here.
    ''' </summary>
    Public Shared Function CalculateDataForExportForAllDay(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal startDate As Date, ByVal endDate As Date, ByVal shopID As Integer, ByRef resultText As String) As Boolean
        Dim strStartDate, strEndDate As String

        ' The fetch takes date strings, not Date values, so both bounds are formatted for MySQL
        ' first.
        strStartDate = POSUT.FormatDateForMySQL(startDate)
        strEndDate = POSUT.FormatDateForMySQL(endDate)
        Dim dt As DataTable
        dt = CalculateDataSQL.GetAllTransactionForCalculateData(dbUtil, objCnn, shopID, strStartDate, strEndDate, False)
        ' The first False fills the isFrontTable slot that the one-transaction variant sets; the
        ' second is the center flag, and the empty string stands in the log-folder position.
        Return CalculateSaleForExport.CalculateDataForExportProcess(dbUtil, objCnn, Nothing, dt, False, False, "", resultText)
    End Function
    Public Shared Function CalculateSaleDataForExportForReportKeyFromPreGenData(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal reportKey As String, ByRef resultText As String) As Boolean

        Dim dt As DataTable
        dt = CalculateDataSQL.GetAllTransactionForCalculateDataFromReportKey(dbUtil, objCnn, reportKey, False)
        ' The process call is identical to the all-day local export, so only the source of the
        ' rows differs: a report key instead of shop and dates.
        Return CalculateSaleForExport.CalculateDataForExportProcess(dbUtil, objCnn, Nothing, dt, False, False, "", resultText)
    End Function
    ''' <summary>
    ''' Exports one transaction identified by transaction ID plus computer ID; isFrontTable is
    ''' forwarded unchanged to both the fetch and the process, so the two must agree on its meaning.
    ''' </summary>
    Public Shared Function CalculateDataForExportForOneTransaction(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isFrontTable As Boolean, ByRef resultText As String) As Boolean

        Dim dt As DataTable
        dt = CalculateDataSQL.GetTransactionForCalculateData(dbUtil, objCnn, transID, transComID, isFrontTable, False)
        Return CalculateSaleForExport.CalculateDataForExportProcess(dbUtil, objCnn, Nothing, dt, isFrontTable, False, "", resultText)
    End Function
    ''' <summary>
    ''' Center-database version of the all-day sale export: it logs the shop and range, fetches with
    ''' the final flag True and passes objCenterCnn, True and writeLogFolder to the process.
    ''' </summary>
    Public Shared Function CalculateDataForExportForAllDay_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal startDate As Date, ByVal endDate As Date, ByVal shopID As Integer, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim strStartDate, strEndDate As String

        strStartDate = POSUT.FormatDateForMySQL(startDate)
        strEndDate = POSUT.FormatDateForMySQL(endDate)
        Dim logText As String
        ' The dd/MM/yyyy text is only for the log line; the query uses the MySQL strings built
        ' above.
        logText = "Export Sale All Day For CenterDB : ShopID = " & shopID & ", StartDate = " & Format(startDate, "dd/MM/yyyy") & " , EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Dim dt As DataTable
        dt = CalculateDataSQL.GetAllTransactionForCalculateData(dbUtil, objCnn, shopID, strStartDate, strEndDate, True)
        Return CalculateSaleForExport.CalculateDataForExportProcess(dbUtil, objCnn, objCenterCnn, dt, False, True, writeLogFolder, resultText)
    End Function
    Public Shared Function CalculateDataForExportForOneTransaction_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isFrontTable As Boolean, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim logText As String
        ' This variant takes no dates, so only the two IDs appear in the log line.
        logText = "Export Sale For One Transaction For CenterDB : TransactionID = " & transID & ", ComputerID = " & transComID
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Dim dt As DataTable
        dt = CalculateDataSQL.GetTransactionForCalculateData(dbUtil, objCnn, transID, transComID, isFrontTable, True)
        ' True goes to both the fetch and the process, together with objCenterCnn, matching the
        ' all-day center export for a single transaction's rows.
        Return CalculateSaleForExport.CalculateDataForExportProcess(dbUtil, objCnn, objCenterCnn, dt, isFrontTable, True, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Auto sale export for one shop: the range comes from the lookup, the rows are exported, and
    ''' on success one log row is inserted for each sale day the rows span, all with the same
    ''' timestamp.
    ''' </summary>
    Public Shared Function CalculateDataForExportForAutoExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal shopID As Integer, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim strStartDate, strEndDate As String
        Dim startDate, endDate As Date
        ' startDate and endDate are handed to the lookup to be filled; any date it does not set
        ' stays at the Date default, which the next two lines test by comparing with Nothing.
        CalculateDataSQL.GetStartAndEndExportDateForSaleFromAutoExportToCenterDB(dbUtil, objCnn, shopID, EXPORTCENTERDB_DATATYPE_SALE, startDate, endDate)
        ' An unset bound becomes an empty string rather than a formatted default date, so the
        ' fetch receives "" for it; what an open bound means is up to the fetch.
        If (startDate = Nothing) Then strStartDate = "" Else strStartDate = POSUT.FormatDateForMySQL(startDate)
        If (endDate = Nothing) Then strEndDate = "" Else strEndDate = POSUT.FormatDateForMySQL(endDate)
        Dim logText As String
        ' When a bound was left unset, this log line shows 01/01/0001, the Date default, not the
        ' empty string that was sent to the fetch.
        logText = "Export Sale For AutoExport For CenterDB : StartDate = " & Format(startDate, "dd/MM/yyyy") & " , EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Dim dt As DataTable
        dt = CalculateDataSQL.GetAllTransactionForCalculateData(dbUtil, objCnn, shopID, strStartDate, strEndDate, True)
        Dim autoExportDateTime As String
        ' The timestamp is read through objCnn before the export runs, so the time recorded later
        ' is the start of the run, not its end.
        autoExportDateTime = POSUT.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(dbUtil, objCnn))
        ' A failed process returns False at once, leaving resultText as the process set it and
        ' inserting no log rows for this run.
        If Not CalculateSaleForExport.CalculateDataForExportProcess(dbUtil, objCnn, objCenterCnn, dt, False, True, writeLogFolder, resultText) Then Return False
        ' An empty table still goes through the process above, but nothing is logged, so a run
        ' that found no sales leaves no entry.
        If dt.Rows.Count <> 0 Then
            ' startDate and endDate are overwritten with the SaleDate of the first and last rows,
            ' which relies on the fetch returning rows ordered by SaleDate; from here on they no
            ' longer hold the looked-up range.
            startDate = dt.Rows(0).Item("SaleDate")
            endDate = dt.Rows(dt.Rows.Count - 1).Item("SaleDate")
            logText = "Export Sale For AutoExport For CenterDB : InsertAutoExportSaleLog"
            UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
            Dim saleDate As DateTime
            saleDate = startDate
            ' Inserts one row per calendar day from the first to the last sale date inclusive.
            ' Rows spanning three consecutive days give three inserts, and a day inside the span
            ' with no sales is logged as well. If the last date were earlier than the first, the
            ' loop would run zero times.
            While saleDate <= endDate
                ' Each day is formatted again as a MySQL date string and tied to this shop through
                ' shopID, with the shared autoExportDateTime.
                CalculateDataSQL.InsertAutoExportSaleToCenterDBLog(dbUtil, objCnn, shopID, POSUT.FormatDateForMySQL(saleDate), autoExportDateTime)
                saleDate = saleDate.AddDays(1)
            End While
        End If
        Return True
    End Function
    ''' <summary>
    ''' Inventory export over a date range: the shopID parameter serves as the inventory ID, both in
    ''' the log text and as the fetch key, and documents rather than transactions are fetched.
    ''' </summary>
    Public Shared Function CalculateInventoryDataForExportForAllDay_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal startDate As Date, ByVal endDate As Date, ByVal shopID As Integer, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim strStartDate, strEndDate As String

        strStartDate = POSUT.FormatDateForMySQL(startDate)
        strEndDate = POSUT.FormatDateForMySQL(endDate)
        Dim logText As String
        logText = "Export Inventory For All Day For CenterDB : InventoryID = " & shopID & ", StartDate = " & Format(startDate, "dd/MM/yyyy") & " , EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Dim dt As DataTable
        dt = CalculateDataSQL.GetAllDocumentForCalculateData(dbUtil, objCnn, shopID, strStartDate, strEndDate, True)
        ' The inventory process has no isFrontTable argument, so its True is the center flag.
        Return CalculateInventoryForExport.CalculateInventoryDataForExportProcess(dbUtil, objCnn, objCenterCnn, dt, True, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Exports one document identified by its document ID and the shop ID it belongs to, again with
    ''' the center flag True.
    ''' </summary>
    Public Shared Function CalculateInventoryDataForExportForOneDocument_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal docID As Integer, ByVal docShopID As Integer, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim logText As String
        logText = "Export Inventory For One Document For CenterDB : DocumentID = " & docID & ", DocShopID = " & docShopID
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Dim dt As DataTable
        dt = CalculateDataSQL.GetDocumentForCalculateData(dbUtil, objCnn, docID, docShopID, True)
        Return CalculateInventoryForExport.CalculateInventoryDataForExportProcess(dbUtil, objCnn, objCenterCnn, dt, True, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Auto inventory export keyed by invID; the same invID goes to the lookup and to the log
    ''' insert, so the range read and the entry written concern the same inventory.
    ''' </summary>
    Public Shared Function CalculateInventoryDataForExportForAutoExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal invID As Integer, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim strStartDate, strEndDate As String
        Dim startDate, endDate As Date
        ' This is the general lookup, taking the data type first and then the ID, not the sale
        ' lookup, which takes shopID before the data type; the argument order differs between the
        ' two.
        CalculateDataSQL.GetStartAndEndExportDateFromAutoExportToCenterDB(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_INVENTORY, invID, startDate, endDate)
        If (startDate = Nothing) Then strStartDate = "" Else strStartDate = POSUT.FormatDateForMySQL(startDate)
        If (endDate = Nothing) Then strEndDate = "" Else strEndDate = POSUT.FormatDateForMySQL(endDate)
        Dim logText As String
        logText = "Export Inventory For AutoExport For CenterDB : StartDate = " & Format(startDate, "dd/MM/yyyy") & " , EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Dim dt As DataTable
        ' The possibly empty date strings from above go to the same document fetch as the all-day
        ' variant, with invID as the key.
        dt = CalculateDataSQL.GetAllDocumentForCalculateData(dbUtil, objCnn, invID, strStartDate, strEndDate, True)
        Dim autoExportDateTime As String
        autoExportDateTime = POSUT.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(dbUtil, objCnn))
        If Not CalculateInventoryForExport.CalculateInventoryDataForExportProcess(dbUtil, objCnn, objCenterCnn, dt, True, writeLogFolder, resultText) Then Return False
        ' As with sales, an empty fetch leaves no entry; unlike sales, one entry covers the whole
        ' run instead of one per day.
        If dt.Rows.Count <> 0 Then
            logText = "Export Inventory For AutoExport For CenterDB : InsertAutoExportDataLog"
            UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
            ' The entry is keyed by the inventory code and invID, with the timestamp taken before
            ' processing.
            CalculateDataSQL.InsertAutoExportDataToCenterDBLog(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_INVENTORY, invID, autoExportDateTime)
        End If
        Return True
    End Function

    ''' <summary>
    ''' The member process receives the Date values directly and does its own reading; no rows are
    ''' fetched here.
    ''' </summary>
    Public Shared Function CalculateMemberDataForExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal startDate As Date, ByVal endDate As Date, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim logText As String
        logText = "Export MemberData For CenterDB : StartDate = " & Format(startDate, "dd/MMM/yyyy") & ", EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Return CalculateMemberRewardPointForExport.CalculateMemberDataForExportProcess(dbUtil, objCnn, objCenterCnn, startDate, endDate, True, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Auto member export, with ID 0 in both the lookup and the log insert.
    ''' </summary>
    Public Shared Function CalculateMemberDataForExportForAutoExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim startDate, endDate As Date
        ' The dates are not checked against Nothing here; whatever the lookup leaves, including
        ' the Date default, goes to the process unchanged.
        CalculateDataSQL.GetStartAndEndExportDateFromAutoExportToCenterDB(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_MEMBER, 0, startDate, endDate)
        Dim logText As String
        logText = "Export MemberData For AutoExport For CenterDB : StartDate = " & Format(startDate, "dd/MMM/yyyy") & ", EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        Dim autoExportDateTime As String
        autoExportDateTime = POSUT.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(dbUtil, objCnn))
        ' A failure stops the method before the log insert, so the run is not recorded.
        If Not CalculateMemberRewardPointForExport.CalculateMemberDataForExportProcess(dbUtil, objCnn, objCenterCnn, startDate, endDate, True, writeLogFolder, resultText) Then Return False
        logText = "Export MemberData For AutoExport For CenterDB : InsertAutoExportDataLog"
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        ' Unlike the sale, inventory and coupon runs, the entry is written after every successful
        ' run, even one that exported nothing, because no row count is available here.
        CalculateDataSQL.InsertAutoExportDataToCenterDBLog(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_MEMBER, 0, autoExportDateTime)
        Return True
    End Function
    ''' <summary>
    ''' Same shape as the member export, routed to the reward point summary and history process with
    ''' the raw dates.
    ''' </summary>
    Public Shared Function CalculateRewardPointSummaryAndHistoryDataForExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal startDate As Date, ByVal endDate As Date, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim logText As String
        logText = "Export RewardPoint Summary and History For CenterDB : StartDate = " & Format(startDate, "dd/MMM/yyyy") & ", EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Return CalculateMemberRewardPointForExport.CalculateRewardPointSummaryAndHistoryDataForExportProcess(dbUtil, objCnn, objCenterCnn, startDate, endDate, True, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Auto reward point export: range from the lookup with the reward point code and ID 0,
    ''' timestamp before processing, log entry only on success.
    ''' </summary>
    Public Shared Function CalculateRewardPointSummaryAndHistoryDataForExportForAutoExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim startDate, endDate As Date
        CalculateDataSQL.GetStartAndEndExportDateFromAutoExportToCenterDB(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_REWARDPOINT, 0, startDate, endDate)
        Dim logText As String
        logText = "Export RewardPoint Summary and History For AutoExport For CenterDB : StartDate = " & Format(startDate, "dd/MMM/yyyy") & ", EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Dim autoExportDateTime As String
        autoExportDateTime = POSUT.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(dbUtil, objCnn))
        If Not CalculateMemberRewardPointForExport.CalculateRewardPointSummaryAndHistoryDataForExportProcess(dbUtil, objCnn, objCenterCnn, startDate, endDate, True, writeLogFolder, resultText) Then Return False
        logText = "Export RewardPoint Summary and History For AutoExport For CenterDB : InsertAutoExportDataLog"
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        CalculateDataSQL.InsertAutoExportDataToCenterDBLog(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_REWARDPOINT, 0, autoExportDateTime)
        Return True
    End Function

    ''' <summary>
    ''' Redeem order detail export over the given dates, with the center flag True and the raw Date
    ''' values.
    ''' </summary>
    Public Shared Function CalculateRedeemDetailForExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal startDate As Date, ByVal endDate As Date, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim logText As String
        logText = "Export Redeem Detail For CenterDB : StartDate = " & Format(startDate, "dd/MMM/yyyy") & ", EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Return CalculateMemberRewardPointForExport.CalculateRedeemOrderDetailForExportProcess(dbUtil, objCnn, objCenterCnn, startDate, endDate, True, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Auto redeem detail export, following the member auto export step for step with its own
    ''' data-type code.
    ''' </summary>
    Public Shared Function CalculateRedeemDetailForExportForAutoExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim startDate, endDate As Date
        CalculateDataSQL.GetStartAndEndExportDateFromAutoExportToCenterDB(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_REDEEMDETAIL, 0, startDate, endDate)
        Dim logText As String
        logText = "Export Redeem Detail For AutoExport For CenterDB : StartDate = " & Format(startDate, "dd/MMM/yyyy") & ", EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Dim autoExportDateTime As String
        autoExportDateTime = POSUT.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(dbUtil, objCnn))
        If Not CalculateMemberRewardPointForExport.CalculateRedeemOrderDetailForExportProcess(dbUtil, objCnn, objCenterCnn, startDate, endDate, True, writeLogFolder, resultText) Then Return False
        logText = "Export Redeem Detail For AutoExport For CenterDB : InsertAutoExportDataLog"
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        CalculateDataSQL.InsertAutoExportDataToCenterDBLog(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_REDEEMDETAIL, 0, autoExportDateTime)
        Return True
    End Function

    ''' <summary>
    ''' Coupon and voucher usage for one shop and date range: voucher payments are fetched with the
    ''' final flag True and passed to the coupon process with isFrontTable False and the center flag
    ''' True.
    ''' </summary>
    Public Shared Function CalculateUseCouponVoucherForExportForAllDay_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal startDate As Date, ByVal endDate As Date, ByVal shopID As Integer, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim strStartDate, strEndDate As String

        strStartDate = POSUT.FormatDateForMySQL(startDate)
        strEndDate = POSUT.FormatDateForMySQL(endDate)
        Dim logText As String
        logText = "Export Use Coupon/ Voucher All Day For CenterDB : ShopID = " & shopID & ", StartDate = " & Format(startDate, "dd/MM/yyyy") & " , EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Dim dt As DataTable
        dt = CalculateDataSQL.GetAllPayByVoucherForCalculateData(dbUtil, objCnn, shopID, strStartDate, strEndDate, True)
        ' The coupon process takes its arguments in the same order as the sale process:
        ' connections, table, isFrontTable, center flag, folder, result.
        Return CalculateSaleForExport.CalculateUseCouponvoucherForExportProcess(dbUtil, objCnn, objCenterCnn, dt, False, True, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Fetches the voucher payments of the one transaction, so the coupon process receives the same
    ''' columns as from the all-day fetch.
    ''' </summary>
    Public Shared Function CalculateUseCouponVoucherForExportForOneTransaction_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isFrontTable As Boolean, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim logText As String
        ' The one-transaction fetch takes no trailing flag, unlike the all-day voucher fetch,
        ' while isFrontTable still reaches both the fetch and the process.
        logText = "Export Use Copon/ Voucher For One Transaction For CenterDB : TransactionID = " & transID & ", ComputerID = " & transComID
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Dim dt As DataTable
        dt = CalculateDataSQL.GetPayByVoucherForCalculateData(dbUtil, objCnn, transID, transComID, isFrontTable)
        Return CalculateSaleForExport.CalculateUseCouponvoucherForExportProcess(dbUtil, objCnn, objCenterCnn, dt, isFrontTable, True, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Auto coupon export for one shop. It uses the sale-style lookup with shopID but logs through
    ''' the general insert, only when rows were found, and it is the only method here that catches
    ''' exceptions.
    ''' </summary>
    Public Shared Function CalculateUseCouponVoucherForExportForAutoExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal shopID As Integer, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim strStartDate, strEndDate As String
        Dim startDate, endDate As Date
        ' Same lookup as the sale auto export, differing only in the data-type code passed.
        CalculateDataSQL.GetStartAndEndExportDateForSaleFromAutoExportToCenterDB(dbUtil, objCnn, shopID, EXPORTCENTERDB_DATATYPE_USECOUPONVOUCHER, startDate, endDate)
        If (startDate = Nothing) Then strStartDate = "" Else strStartDate = POSUT.FormatDateForMySQL(startDate)
        If (endDate = Nothing) Then strEndDate = "" Else strEndDate = POSUT.FormatDateForMySQL(endDate)
        Dim logText As String
        logText = "Export Use Coupon/ Voucher For AutoExport For CenterDB : StartDate = " & Format(startDate, "dd/MM/yyyy") & " , EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        ' The Try covers the fetch, the timestamp, the process and the log insert; the lookup and
        ' the first log line above lie outside it, so exceptions there still reach the caller.
        Try
            Dim dt As DataTable
            dt = CalculateDataSQL.GetAllPayByVoucherForCalculateData(dbUtil, objCnn, shopID, strStartDate, strEndDate, True)
            Dim autoExportDateTime As String
            autoExportDateTime = POSUT.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(dbUtil, objCnn))
            If Not CalculateSaleForExport.CalculateUseCouponvoucherForExportProcess(dbUtil, objCnn, objCenterCnn, dt, False, True, writeLogFolder, resultText) Then Return False
            If dt.Rows.Count <> 0 Then
                logText = "Export Use Coupon/ Voucher For AutoExport For CenterDB : InsertAutoExportDataLog"
                UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
                ' The entry is written with ID 0, not shopID, even though the range lookup was
                ' given the shop.
                CalculateDataSQL.InsertAutoExportDataToCenterDBLog(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_USECOUPONVOUCHER, 0, autoExportDateTime)
            End If
        Catch ex As Exception
            ' The exception's full text, including its stack trace, goes to the log folder and the
            ' method returns False; resultText is not set here, so it holds whatever the process
            ' left or its value on entry.
            logText = "Export Use Coupon/ Voucher For AutoExport Failed : " & ex.ToString
            UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Product master export over a date range, passing the Date values and the center flag True to
    ''' the process.
    ''' </summary>
    Public Shared Function CalculateProductMasterForExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal startDate As Date, ByVal endDate As Date, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim logText As String
        logText = "Export ProductMaster For CenterDB : StartDate = " & Format(startDate, "dd/MM/yyyy") & " , EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Return CalculateProductMaterialPayTypeForExport.CalculateProductForExportProcess(dbUtil, objCnn, objCenterCnn, startDate, endDate, True, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Auto product master export; the looked-up dates go straight to the process, and the entry
    ''' uses the product-master code with ID 0.
    ''' </summary>
    Public Shared Function CalculateProductMasterForAutoExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim startDate, endDate As Date
        CalculateDataSQL.GetStartAndEndExportDateFromAutoExportToCenterDB(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_PRODUCTMASTER, 0, startDate, endDate)
        Dim logText As String
        logText = "Export ProductData For AutoExport For CenterDB : StartDate = " & Format(startDate, "dd/MMM/yyyy") & ", EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        Dim autoExportDateTime As String
        autoExportDateTime = POSUT.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(dbUtil, objCnn))
        ' A False result returns before the log insert, so a failed run is not recorded.
        If Not CalculateProductMaterialPayTypeForExport.CalculateProductForExportProcess(dbUtil, objCnn, objCenterCnn, startDate, endDate, True, writeLogFolder, resultText) Then Return False
        logText = "Export ProductData For AutoExport For CenterDB : InsertAutoExportDataLog"
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        CalculateDataSQL.InsertAutoExportDataToCenterDBLog(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_PRODUCTMASTER, 0, autoExportDateTime)
        Return True
    End Function

    ''' <summary>
    ''' Material master export takes no dates; the process receives only the connections, the center
    ''' flag, the folder and resultText.
    ''' </summary>
    Public Shared Function CalculateMaterialMasterForExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim logText As String
        logText = "Export Material For CenterDB "
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Return CalculateProductMaterialPayTypeForExport.CalculateMaterialForExportProcess(dbUtil, objCnn, objCenterCnn, True, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Auto material export: the timestamp is taken before the process, and the entry is logged
    ''' only when the process returns True.
    ''' </summary>
    Public Shared Function CalculateMaterialMasterForAutoExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim startDate, endDate As Date
        CalculateDataSQL.GetStartAndEndExportDateFromAutoExportToCenterDB(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_MATERIALMASTER, 0, startDate, endDate)
        Dim logText As String
        logText = "Export MaterialData For AutoExport For CenterDB "
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        Dim autoExportDateTime As String
        autoExportDateTime = POSUT.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(dbUtil, objCnn))
        If Not CalculateProductMaterialPayTypeForExport.CalculateMaterialForExportProcess(dbUtil, objCnn, objCenterCnn, True, writeLogFolder, resultText) Then Return False
        logText = "Export MaterialData For AutoExport For CenterDB : InsertAutoExportDataLog"
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        CalculateDataSQL.InsertAutoExportDataToCenterDBLog(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_MATERIALMASTER, 0, autoExportDateTime)
        Return True
    End Function

    ''' <summary>
    ''' Payment type master export, again with no date range and the center flag True.
    ''' </summary>
    Public Shared Function CalculatePaymentTypeForExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim logText As String
        logText = "Export PaymentType For CenterDB "
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Return CalculateProductMaterialPayTypeForExport.CalculatePayTypeForExportProcess(dbUtil, objCnn, objCenterCnn, True, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Auto payment type export, with the same sequence as the material auto export under the
    ''' payment-master code.
    ''' </summary>
    Public Shared Function CalculatePaymentTypeForAutoExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim startDate, endDate As Date
        CalculateDataSQL.GetStartAndEndExportDateFromAutoExportToCenterDB(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_PAYMENTMASTER, 0, startDate, endDate)
        Dim logText As String
        logText = "Export PaymentType For AutoExport For CenterDB "
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        Dim autoExportDateTime As String
        autoExportDateTime = POSUT.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(dbUtil, objCnn))
        If Not CalculateProductMaterialPayTypeForExport.CalculatePayTypeForExportProcess(dbUtil, objCnn, objCenterCnn, True, writeLogFolder, resultText) Then Return False
        logText = "Export PaymentType For AutoExport For CenterDB : InsertAutoExportDataLog"
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        CalculateDataSQL.InsertAutoExportDataToCenterDBLog(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_PAYMENTMASTER, 0, autoExportDateTime)
        Return True
    End Function

    ''' <summary>
    ''' Dashboard product master export; unlike the other center methods it passes no center flag,
    ''' and the process receives the raw dates and the folder.
    ''' </summary>
    Public Shared Function CalculateDashBoardProductMasterForExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal startDate As Date, ByVal endDate As Date, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim logText As String
        logText = "Export Dash Board Product Master For CenterDB "
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Return CalculateDashBoardDataForExport.CalculateDashBoardMasterDataForExport(dbUtil, objCnn, objCenterCnn, startDate, endDate, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Auto dashboard product master export, using its own data-type code with ID 0 and logging
    ''' only on success.
    ''' </summary>
    Public Shared Function CalculateDashBoardProductMasterForAutoExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim startDate, endDate As Date
        CalculateDataSQL.GetStartAndEndExportDateFromAutoExportToCenterDB(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_DASHBOARD_PRODUCTMASTER, 0, startDate, endDate)
        Dim logText As String
        logText = "Export Dash Board Product Master For AutoExport For CenterDB "
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        Dim autoExportDateTime As String
        autoExportDateTime = POSUT.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(dbUtil, objCnn))
        If Not CalculateDashBoardDataForExport.CalculateDashBoardMasterDataForExport(dbUtil, objCnn, objCenterCnn, startDate, endDate, writeLogFolder, resultText) Then Return False
        logText = "Export Dash Board Product Master For AutoExport For CenterDB : InsertAutoExportDataLog"
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        CalculateDataSQL.InsertAutoExportDataToCenterDBLog(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_DASHBOARD_PRODUCTMASTER, 0, autoExportDateTime)
        Return True
    End Function

    ''' <summary>
    ''' Dashboard summary for a date range, limited to one shop or not through the string ID passed
    ''' to the process.
    ''' </summary>
    Public Shared Function CalculateDashBoardSummarySaleForAllDay_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal startDate As Date, ByVal endDate As Date, ByVal shopID As Integer, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim strInvID As String

        Dim logText As String
        logText = "Export Dash Board Summary Sale For CenterDB : ShopID = " & shopID & ", StartDate = " & Format(startDate, "dd/MM/yyyy") & " , EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        ' The implicit Integer-to-String conversion sets the filter: shopID 12 gives "12", while 0
        ' or a negative value gives "", the same value the auto variant passes; the process
        ' decides what "" means.
        If shopID > 0 Then strInvID = shopID Else strInvID = ""
        Return CalculateDashBoardDataForExport.CalculateDashBoardSummaryDataForExport(dbUtil, objCnn, objCenterCnn, startDate, endDate, strInvID, writeLogFolder, resultText)
    End Function
    ''' <summary>
    ''' Auto dashboard summary export over the looked-up range, with no shop filter.
    ''' </summary>
    Public Shared Function CalculateDashBoardSummarySaleForAutoExport_ForCenterDB(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim startDate, endDate As Date
        CalculateDataSQL.GetStartAndEndExportDateFromAutoExportToCenterDB(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_DASHBOARD_SUMMARYSALE, 0, startDate, endDate)
        Dim logText As String
        logText = "Export Dash Board Summary Sale For AutoExport For CenterDB : StartDate = " & Format(startDate, "dd/MM/yyyy") & " , EndDate = " & Format(endDate, "dd/MM/yyyy")
        UtilModule.WriteDataLogFile(writeLogFolder, logText, "")
        Dim autoExportDateTime As String
        autoExportDateTime = POSUT.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(dbUtil, objCnn))
        ' Dates are passed as Date values, so the process receives the raw dates.
        If Not CalculateDashBoardDataForExport.CalculateDashBoardSummaryDataForExport(dbUtil, objCnn, objCenterCnn, startDate, endDate, "", writeLogFolder, resultText) Then Return False
        logText = "Export Dash Board Summary Sale For AutoExport For CenterDB : InsertAutoExportLog"
        UtilModule.WriteDataLogFile(writeLogFolder, logText, " ")
        ' Reached only after the process succeeds; the entry uses the summary-sale code and ID 0
        ' with the timestamp taken before processing.
        CalculateDataSQL.InsertAutoExportDataToCenterDBLog(dbUtil, objCnn, EXPORTCENTERDB_DATATYPE_DASHBOARD_SUMMARYSALE, 0, autoExportDateTime)
        Return True
    End Function
End Class
