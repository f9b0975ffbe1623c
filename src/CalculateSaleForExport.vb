' Turns finished sale transactions into export rows with the VAT split out, and writes them to
' local Export_Sale_* tables or, in center mode, to Sale_* tables on a second connection; a
' separate routine exports coupon and voucher use to the center. CalculateDataForExportProcess
' walks the transaction rows and passes each to CalculateDataForExport, which builds one
' Export_CalOrderTransaction_Data. SetTransactionDataForExport fills its header totals, then the
' order, promotion and payment calculators fill its lists in that order, because the promotion
' step reads the order lines' discount VAT and the parent-link list the order step built. Rounding
' remainders are handed out through counters on shared bucket objects, so the last record of each
' bucket absorbs what earlier records left. Writes for one transaction run in a Serializable
' database transaction that deletes existing rows, inserts new ones in multi-row batches and
' commits only after the header row.
Imports System.Text
Imports POSTypeClass
Imports pRoMiSeUtil.pRoMiSeUtil
Imports POSDBSQLFront.POSUtilSQL
Imports MySql.Data.MySqlClient

Module CalculateSaleForExport

#Region "Calculate Sale Data For Cal Before VAT to export to Sale_OrderTransaction Table"

    ''' <summary>
    ''' Calculate Sale Data For Export Process
    ''' </summary>
    ''' <param name="dbUtil">The db util.</param>
    ''' <param name="objCnn">The obj CNN.</param>
    ''' <param name="dtTransactionForCalData">The dt transaction for cal data.</param>
    ''' <param name="isFrontTable">if set to <c>true</c> [is front table].</param>
    ''' <param name="resultText">The result text.</param>
    ''' <returns></returns>
    Friend Function CalculateDataForExportProcess(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal objCenterCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal dtTransactionForCalData As DataTable, ByVal isFrontTable As Boolean, ByVal forCenterDB As Boolean, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        ' Processes the rows of dtTransactionForCalData one at a time and stops at the first
        ' failure. Later rows are then left unexported, and the caller gets False with resultText
        ' naming the TransactionID and ComputerID that failed. In center mode each attempt is
        ' written to the log folder, and one log row of type 1 is inserted on the center
        ' connection: status 0 for a failure, or status 1 once every row has passed.
        Dim dateForCenterLog As String
        Dim middleWriteLogMessage As String
        Dim exportDate As String
        If forCenterDB Then
            ' exportDate is read once before the loop from the server of the target connection, so
            ' every log row of this run shares the same start time; dateForCenterLog is read again
            ' at each log write.
            exportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        Else
            exportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        End If
        For i As Integer = 0 To dtTransactionForCalData.Rows.Count - 1
            If forCenterDB Then
                middleWriteLogMessage = "Export Sale Data For TransactionID = " & dtTransactionForCalData.Rows(i).Item("TransactionID") & ", ComputerID = " & dtTransactionForCalData.Rows(i).Item("ComputerID")
                WriteDataLogFile(writeLogFolder, middleWriteLogMessage, "")
            End If
            Try
                ' A False return means CalculateDataForExport has already rolled back its own
                ' database transaction. resultText arrives holding the failed step and the error
                ' text, and the row keys are put in front of it here.
                If Not CalculateDataForExport(dbUtil, objCnn, objCenterCnn, dtTransactionForCalData.Rows(i), isFrontTable, forCenterDB, writeLogFolder, resultText) Then
                    resultText = "Calculate Data For Export Failed For TransactionID = " & dtTransactionForCalData.Rows(i).Item("TransactionID") & ", ComputerID = " & dtTransactionForCalData.Rows(i).Item("ComputerID") & " : " & resultText
                    If forCenterDB Then
                        WriteDataLogFile(writeLogFolder, resultText, " ")
                        dateForCenterLog = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
                        InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 1, exportDate, dateForCenterLog, resultText, 0)
                    End If
                    Return False
                End If
            Catch ex As Exception
                ' Exceptions raised before CalculateDataForExport opens its database transaction,
                ' such as a failing settings query or a missing source column, land here. They are
                ' reported in the same format, using the full exception text.
                resultText = "Calculate Data For Export Failed For TransactionID = " & dtTransactionForCalData.Rows(i).Item("TransactionID") & ", ComputerID = " & dtTransactionForCalData.Rows(i).Item("ComputerID") & " : " & ex.ToString
                If forCenterDB Then
                    WriteDataLogFile(writeLogFolder, resultText, " ")
                    dateForCenterLog = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
                    InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 1, exportDate, dateForCenterLog, resultText, 0)
                End If
                Return False
            End Try
        Next
        ' Reached only when every row returned True. A missing target table also counts as
        ' success, because CalculateDataForExport returns True in that case.
        If forCenterDB Then
            middleWriteLogMessage = "Export Sale Data For CenterDB : Success"
            WriteDataLogFile(writeLogFolder, middleWriteLogMessage, " ")
            dateForCenterLog = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
            InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 1, exportDate, dateForCenterLog, "", 1)
        End If
        ' Cleared so that a skipped-table message left by the last row does not reach the caller.
        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Calculate Data For Export To Sale_OrderTransaction  Table
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="rTransData"></param>
    ''' <param name="isFrontTable"></param>
    ''' <param name="resultText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CalculateDataForExport(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal objCenterCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal rTransData As DataRow, ByVal isFrontTable As Boolean, ByVal forCenterDB As Boolean, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        ' Calculates and stores one transaction. rTransData is the header row, and
        ' SetTransactionDataForExport overwrites its DBNull text columns with empty strings, so
        ' the caller's table is changed. Order, promotion, payment, shop config and SCD data are
        ' read through objCnn with isFrontTable; forCenterDB picks the connection, table names and
        ' row formats that receive the result. Returns True without writing when the target
        ' order-transaction table is missing. Returns False with resultText set when the header
        ' build fails or any delete or insert throws.
        Dim dtPaymentForCalData As DataTable 'Datatable variable for Payment Data
        Dim dtOrderTransForCalData As DataTable 'Datatable Variable for order transaction
        Dim dtOrderTransactionInfo As DataTable
        Dim dtOrderDetailInfo As DataTable 'Table for Order detail info
        Dim dtOrderLinkDetailInfo As DataTable 'Table for Order Link detail info
        Dim dtOrderPromotionInfo As DataTable 'table for order promotion info
        Dim dtOrderPromotionLinkInfo As DataTable 'Table for Order promotion Link Info
        Dim dtPayDetailInfo As DataTable 'Table for payment detail info
        Dim dtPayDetailByOrderInfo As DataTable 'Table for Pay detail by order info
        Dim dtSCDDiscountOrderDetail As DataTable

        ' Local mode reads the column layouts of the Export_Sale_* tables for the String/Add
        ' helpers. The payment layouts are empty DataTables because the local payment helpers are
        ' called without a layout.
        If Not forCenterDB Then
            If Not IsTableExist(dbUtil, objCnn, "Export_Sale_OrderTransaction") Then
                ' A missing local export table ends this transaction with True and a message, so
                ' the caller treats it as success and continues with the next row.
                resultText = "No Export_Sale_OrderTransaction Table"
                Return True
            End If
            ' The export-sale settings come from the same connection as the target tables, and
            ' only their first row is read.
            dtOrderTransForCalData = GetExportSaleSetting(dbUtil, objCnn)

            dtOrderTransactionInfo = GetTableInfo(dbUtil, objCnn, "Export_Sale_OrderTransaction")

            dtOrderDetailInfo = GetTableInfo(dbUtil, objCnn, "Export_Sale_OrderDetail")
            dtOrderPromotionInfo = GetTableInfo(dbUtil, objCnn, "Export_Sale_OrderPromotionDiscountLinkDetail")

            dtOrderLinkDetailInfo = GetTableInfo(dbUtil, objCnn, "Export_Sale_OrderLinkDetail")
            dtOrderPromotionLinkInfo = GetTableInfo(dbUtil, objCnn, "Export_Sale_OrderPromotionDiscountLinkDetail")

            dtPayDetailInfo = New DataTable()
            dtPayDetailByOrderInfo = New DataTable()
        Else
            ' Center mode checks and describes the Sale_* tables on objCenterCnn instead. It also
            ' needs both payment layouts, because the center payment helpers take them as
            ' arguments.
            If Not IsTableExist(dbUtil, objCenterCnn, "Sale_OrderTransaction") Then
                resultText = "No Sale_OrderTransaction Table"
                WriteDataLogFile(writeLogFolder, resultText, " ")
                Return True
            End If
            dtOrderTransForCalData = GetExportSaleSetting(dbUtil, objCenterCnn)

            dtOrderTransactionInfo = GetTableInfo(dbUtil, objCenterCnn, "Sale_OrderTransaction")

            dtOrderDetailInfo = GetTableInfo(dbUtil, objCenterCnn, "Sale_OrderDetail")
            dtOrderPromotionInfo = GetTableInfo(dbUtil, objCenterCnn, "Sale_OrderPromotionDiscountLinkDetail")

            dtOrderLinkDetailInfo = GetTableInfo(dbUtil, objCenterCnn, "Sale_OrderLinkDetail")
            dtOrderPromotionLinkInfo = GetTableInfo(dbUtil, objCenterCnn, "Sale_OrderPromotionDiscountLinkDetail")
            dtPayDetailInfo = GetTableInfo(dbUtil, objCenterCnn, "Sale_PaymentDetail")
            dtPayDetailByOrderInfo = GetTableInfo(dbUtil, objCenterCnn, "Sale_PaymentByOrderDetail")
        End If


        ' VAT rounding precision comes from the first settings row; no row, or a stored 0, falls
        ' back to 2 places. Every Format with GetDecimalPositionString(noDecimalDigit) below
        ' rounds to this many places.
        Dim noDecimalDigit As Integer = 0
        If dtOrderTransForCalData.Rows.Count = 0 Then
            noDecimalDigit = 0
        Else
            noDecimalDigit = dtOrderTransForCalData.Rows(0).Item("NoDecimalDigitForCalculateVAT")
        End If
        If noDecimalDigit = 0 Then noDecimalDigit = 2

        Dim convertToOriginalPayType As Integer = 0
        ' Without this column or a settings row, conversion stays off. When it is 1, the payment
        ' list exports a payment with a non-zero SmartCardType under that type instead of PayTypeID.
        If dtOrderTransForCalData.Columns.Contains("ConvertToOriginalPayTypeID") AndAlso dtOrderTransForCalData.Rows.Count > 0 Then
            convertToOriginalPayType = dtOrderTransForCalData.Rows(0).Item("ConvertToOriginalPayTypeID")
        Else
            convertToOriginalPayType = 0
        End If

        ' Shop configuration is looked up by the transaction's ShopID on objCnn, even in center
        ' mode. A priceIncludeServiceChargeType of 0 turns off the embedded-service-charge paths
        ' below; 1, 2 or 3 turn them on. With no config row, all three values keep their defaults.
        Dim priceIncludeServiceChargeType As Integer = 0
        Dim serviceChargePercentForPriceIncludeServiceCharge As Decimal = 0
        Dim productDeptNotIncludeServiceCharge As String = ""
        Dim dtShopConfig As DataTable = GetExportShopConfigSetting(dbUtil, objCnn, rTransData("ShopID"))
        If dtShopConfig.Rows.Count > 0 Then
            priceIncludeServiceChargeType = dtShopConfig.Rows(0).Item("PriceIncludeServiceCharge")
            serviceChargePercentForPriceIncludeServiceCharge = dtShopConfig.Rows(0).Item("ServiceChargePercent")
            ' A DBNull department list is replaced in the config row itself so the string
            ' assignment cannot fail. An empty list later means no department is exempt from
            ' service charge.
            If IsDBNull(dtShopConfig.Rows(0).Item("ProductDeptNotIncludeServiceCharge")) Then
                dtShopConfig.Rows(0).Item("ProductDeptNotIncludeServiceCharge") = ""
            End If
            productDeptNotIncludeServiceCharge = dtShopConfig.Rows(0).Item("ProductDeptNotIncludeServiceCharge")
        End If

        ' ServiceChargeType 1 bases the charge on total retail price and 2 on sale price. Any
        ' other value leaves the variable at the enum's default value.
        Dim shopServiceChargeType As ServiceChargeType
        Select Case rTransData.Item("ServiceChargeType")
            Case 1
                shopServiceChargeType = ServiceChargeType.PercentFromTotalRetailPrice
            Case 2
                shopServiceChargeType = ServiceChargeType.PercentFromSalePrice
        End Select
        ' IsServiceChargeIncludeVAT = 1 marks a service charge that already contains VAT. The flag
        ' travels into the service-charge buckets and decides whether line-level service-charge
        ' VAT is added.
        Dim isServiceChargeIncludeVAT As Integer = rTransData.Item("IsServiceChargeIncludeVAT")
        ' SCD discount rows are loaded only for VAT-exempt transactions; otherwise an empty table
        ' is passed. Every later lookup checks Rows.Count before calling Select on it.
        If rTransData.Item("TransactionExemptVAT") <> 0 Then
            dtSCDDiscountOrderDetail = GetSCDOrderDeteailForCalculateData(dbUtil, objCnn, rTransData.Item("TransactionID"), rTransData.Item("ComputerID"), isFrontTable)
        Else
            dtSCDDiscountOrderDetail = New DataTable
        End If

        Dim objExportOrderTransaction As New Export_CalOrderTransaction_Data
        ' The header must be built first, because the list calculators below read its VATPercent,
        ' ServiceChargePercent, TransactionVAT, TransactionExemptVAT and receipt totals.
        If Not SetTransactionDataForExport(dbUtil, objCnn, rTransData, dtSCDDiscountOrderDetail, priceIncludeServiceChargeType, serviceChargePercentForPriceIncludeServiceCharge, noDecimalDigit, isFrontTable, forCenterDB, objExportOrderTransaction, resultText) Then
            If forCenterDB Then WriteDataLogFile(writeLogFolder, resultText, " ")
            Return False
        End If

        Dim receiptDateStr As String
        ' receiptDateStr is the sale date as a MySQL date string, stored on every detail and
        ' header row written below.
        receiptDateStr = FormatDateForMySQL(objExportOrderTransaction.SaleDate)

        ' This payment table is shared by the order step and the payment-list step. Both rewrite
        ' its PayPriceLeft working column, and the payment-list step resets it from PayPrice
        ' before use.
        dtPaymentForCalData = GetPayDetailForCalculateData(dbUtil, objCnn, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, isFrontTable, forCenterDB)

        ' dataCalStep names the stage in progress; the catch blocks put it in front of the
        ' exception so the error text shows where the transaction failed.
        Dim dataCalStep As String = "Calculate Order/ Discount/ ServiceCharge List"
        ExportSale_CalculateListOfOrderDetail(dbUtil, objCnn, shopServiceChargeType, isServiceChargeIncludeVAT, isFrontTable, noDecimalDigit, priceIncludeServiceChargeType, serviceChargePercentForPriceIncludeServiceCharge, productDeptNotIncludeServiceCharge, forCenterDB, dtSCDDiscountOrderDetail, dtPaymentForCalData, objExportOrderTransaction)

        dataCalStep = "Calculate Promotion Discount Detail List "
        ' Promotion VAT targets are read from the order lines' DiscountPriceVAT, and promotion
        ' link rows need ParentLinkForCalculateList, so this call must follow the order step.
        ExportSale_CalculateListOfPromotionDetail(dbUtil, objCnn, isFrontTable, forCenterDB, noDecimalDigit, dtSCDDiscountOrderDetail, objExportOrderTransaction)

        dataCalStep = "Calculate Payment Detail List "
        ' The payment list is built from the same payment table after the order step has used its
        ' working columns.
        ExportSale_CalculateListOfPaymentDetail(dbUtil, objCnn, dtPaymentForCalData, forCenterDB, noDecimalDigit, convertToOriginalPayType, objExportOrderTransaction)

        ' Per-line SCD exempt amounts exist only after the order step, so their transaction totals
        ' are summed last.
        If Not objExportOrderTransaction.TransactionExemptVAT = 0 Then
            dataCalStep = "Set Transaction Exempt VAT For RetailPrice/ DiscountPrice"
            SetExemptVATForTotalRetailAndDiscountInTransaction(dbUtil, objCnn, objExportOrderTransaction)
        End If

        ' sysDateTimeStr is read once from objCnn's server and stamped on every row written for
        ' this transaction.
        Dim sysDateTimeStr As String = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))

        If Not forCenterDB Then

            ' Serializable isolation and a single database transaction make delete-then-insert
            ' atomic. A failure at any step rolls back to the rows that existed before, and
            ' running the export again for the same TransactionID and ComputerID replaces rows
            ' rather than duplicating them.
            Dim objCmdTrans As MySqlTransaction = objCnn.BeginTransaction(IsolationLevel.Serializable)

            Try
                dataCalStep = "Delete Current Transaction Data Into DB"
                ' Existing rows for this TransactionID and ComputerID are removed from all seven
                ' export tables before anything is inserted. The delete helpers take the table
                ' name, so the order and link tables share one helper, as do the two promotion
                ' tables.
                DeleteExportSale_OrderTransaction(dbUtil, objCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Export_Sale_OrderTransaction")

                dataCalStep = "Delete Current OrderData Into DB"
                DeleteExportSale_OrderDetail(dbUtil, objCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Export_Sale_OrderDetail")

                dataCalStep = "Delete Current OrderPaymentByOrderdata Into DB"
                DeleteExportSale_PaymentByOrderDetail(dbUtil, objCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Export_Sale_PaymentByOrderDetail")

                dataCalStep = "Delete Current OrderPromotionData Into DB"
                DeleteExportSale_PromotionDiscountDetail(dbUtil, objCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Export_Sale_OrderPromotionDiscountDetail")

                dataCalStep = "Delete Current OrderLinkData Into DB"
                DeleteExportSale_OrderDetail(dbUtil, objCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Export_Sale_OrderLinkDetail")

                dataCalStep = "Delete Current OrderPromotionLinkData Into DB"
                DeleteExportSale_PromotionDiscountDetail(dbUtil, objCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Export_Sale_OrderPromotionDiscountLinkDetail")

                dataCalStep = "Delete Current PaymentDetail Into DB"
                DeleteExportSale_PayDetail(dbUtil, objCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Export_Sale_PaymentDetail")

                Dim insertSql As StringBuilder
                Dim colString As String
                Dim maxRecord As Integer
                Dim i As Integer

                'Order Data

                dataCalStep = "Add OrderData Into DB"
                insertSql = New StringBuilder
                maxRecord = 0
                Dim openTimeStr As String
                ' OpenTime holds Nothing when the source column was DBNull. The literal NULL then
                ' goes into the SQL text in place of a formatted date.
                If objExportOrderTransaction.OpenTime = Nothing Then
                    openTimeStr = "NULL"
                Else
                    openTimeStr = FormatDateTimeForMySQL(objExportOrderTransaction.OpenTime)
                End If

                Dim paidTimeStr As String
                If objExportOrderTransaction.PaidTime = Nothing Then
                    paidTimeStr = "NULL"
                Else
                    paidTimeStr = FormatDateTimeForMySQL(objExportOrderTransaction.PaidTime)
                End If
                Dim orderDetailList As List(Of Export_CalOrderDetail_Data)
                Dim orderDetailInfo As DataTable
                Dim tableName As String
                ' Pass 0 writes OrderDetailList to the order table and pass 1 writes
                ' OrderLinkDetailList to the link table with the same row builder, switching the
                ' list, table name and column layout.
                For dataType As Integer = 0 To 1
                    If dataType = 0 Then
                        dataCalStep = "Add Export_Sale_OrderDetail Into DB"
                        orderDetailList = objExportOrderTransaction.OrderDetailList
                        tableName = "Export_Sale_OrderDetail"
                        orderDetailInfo = dtOrderDetailInfo
                    Else
                        dataCalStep = "Add Export_Sale_OrderLinkDetail Into DB"
                        orderDetailList = objExportOrderTransaction.OrderLinkDetailList
                        tableName = "Export_Sale_OrderLinkDetail"
                        orderDetailInfo = dtOrderLinkDetailInfo
                    End If
                    ' The loop runs one step past the last index so the final batch gets flushed.
                    ' Rows pile up as "(...), " groups, and a batch is sent when more than 30 are
                    ' waiting or at the extra step, after Mid drops the trailing comma and space.
                    ' With 70 rows, flushes happen at i = 31, 62 and 70 carrying 31, 31 and 8
                    ' rows; with no rows, nothing is sent.
                    For i = 0 To orderDetailList.Count
                        Dim executeInsert As Boolean = False

                        If i = 0 Then
                            executeInsert = False
                        Else
                            If maxRecord > 30 Then
                                executeInsert = True
                            Else
                                If i = orderDetailList.Count Then
                                    executeInsert = True
                                Else
                                    executeInsert = False
                                End If
                            End If
                        End If
                        If executeInsert Then
                            colString = insertSql.ToString
                            colString = Mid(colString, 1, Len(colString) - 2)
                            ' The helper receives the column layout and table name, so both passes
                            ' share it.
                            AddDataForExportSale_OrderDetail(dbUtil, objCnn, objCmdTrans, orderDetailInfo, colString, tableName)
                            insertSql = New StringBuilder
                            maxRecord = 0
                        End If
                        ' The extra iteration only flushes, and must exit before
                        ' orderDetailList(i) is read past the end of the list.
                        If i = orderDetailList.Count Then
                            Exit For
                        End If


                        With orderDetailList(i)
                            ' Each line is formatted by StringForExportSale_OrderDetail against
                            ' the table layout. The trailing ", " separates rows inside the batch.
                            insertSql.Append("(" & StringForExportSale_OrderDetail(orderDetailInfo, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, .OrderDetailID, .ProductID, .ProductCode, .ProductName, .ProductSetType, .SaleMode, .OrderStatusID, .Amount, .PricePerUnit, .VATType, .HasServiceCharge, .TotalRetailPrice, .TotalRetailPriceBeforeVAT, .TotalRetailPriceVAT, .TotalRetailPriceSCDExemptVAT, .DiscountPrice, .DiscountPriceBeforeVAT, .DiscountPriceVAT, .DiscountPriceSCDExemptVAT, .ServiceCharge, .ServiceChargeBeforeVAT, .ServiceChargeVAT, .SalePrice, .SalePriceBeforeVAT, .SalePriceVAT, .SalePriceSCDExemptVAT, .ParentOrderID, receiptDateStr, objExportOrderTransaction.ShopID) & "), ")
                        End With
                        maxRecord = maxRecord + 1
                    Next
                Next

                'Order payment Detail
                dataCalStep = "Add Export_Sale_PaymentByOrderDetail Into DB"
                insertSql = New StringBuilder
                maxRecord = 0
                ' Payment-by-order rows are batched per order line. One line can add several rows,
                ' so a flush can carry more than 31 rows. Lines with no allocations, such as void
                ' lines, which the order step skips, can leave the builder empty.
                For i = 0 To objExportOrderTransaction.OrderDetailList.Count
                    Dim executeInsert As Boolean = False

                    If i = 0 Then
                        executeInsert = False
                    Else
                        If maxRecord > 30 Then
                            executeInsert = True
                        Else
                            If i = objExportOrderTransaction.OrderDetailList.Count Then
                                executeInsert = True
                            Else
                                executeInsert = False
                            End If
                        End If
                    End If
                    If executeInsert Then
                        colString = insertSql.ToString
                        ' An empty builder is skipped, since Mid would otherwise be given a
                        ' negative length.
                        If colString <> "" Then
                            colString = Mid(colString, 1, Len(colString) - 2)

                            AddDataForExportSale_PaymentByOrderDetail(dbUtil, objCnn, objCmdTrans, colString)
                        End If
                        insertSql = New StringBuilder
                        maxRecord = 0
                    End If
                    If i = objExportOrderTransaction.OrderDetailList.Count Then
                        Exit For
                    End If
                    With objExportOrderTransaction.OrderDetailList(i)
                        For Each objPaymentByOrder As Export_CalPaymentDetail_Data In .PaymentByOrderDetailList
                            ' One row per payment allocation on this line, keyed by the line's
                            ' OrderDetailID and the payment's PayDetailID.
                            insertSql.Append("(" & StringForExportSale_PaymentByOrderDetail(objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, .OrderDetailID, objPaymentByOrder.PayDetailID, .ProductID, .ProductName, .ProductSetType, objPaymentByOrder.PayTypeID, objPaymentByOrder.PayPrice, objPaymentByOrder.PayPriceBeforeVAT, objPaymentByOrder.PayPriceVAT, objPaymentByOrder.CreditCardType, objPaymentByOrder.CreditCardNo, objPaymentByOrder.PaymentNote, receiptDateStr, objExportOrderTransaction.ShopID) & "), ")
                            maxRecord = maxRecord + 1
                        Next
                    End With
                Next

                'Order Promotion Detail And Order Promotion Link Detail

                Dim orderPromotionDetailList As List(Of Export_CalOrderPromotionDetail_Data)
                Dim orderPromoDetailInfo As DataTable
                ' Promotion rows go to the discount-detail table in pass 0 and to the link table
                ' in pass 1. The builder and counter are reset for each pass.
                For dataType As Integer = 0 To 1
                    If dataType = 0 Then
                        dataCalStep = "Add Export_Sale_OrderPromotionData Into DB"
                        orderPromotionDetailList = objExportOrderTransaction.OrderPromotionDetailList
                        tableName = "Export_Sale_OrderPromotionDiscountDetail"
                        orderPromoDetailInfo = dtOrderPromotionInfo
                    Else
                        dataCalStep = "Add Export_Sale_OrderPromotionLinkData Into DB"
                        orderPromotionDetailList = objExportOrderTransaction.OrderPromotionLinkDetailList
                        tableName = "Export_Sale_OrderPromotionDiscountLinkDetail"
                        orderPromoDetailInfo = dtOrderPromotionLinkInfo
                    End If
                    insertSql = New StringBuilder
                    maxRecord = 0

                    For i = 0 To orderPromotionDetailList.Count
                        Dim executeInsert As Boolean = False

                        If i = 0 Then
                            executeInsert = False
                        Else
                            If maxRecord > 30 Then
                                executeInsert = True
                            Else
                                If i = orderPromotionDetailList.Count Then
                                    executeInsert = True
                                Else
                                    executeInsert = False
                                End If
                            End If
                        End If
                        If executeInsert Then
                            colString = insertSql.ToString
                            colString = Mid(colString, 1, Len(colString) - 2)

                            AddDataForExportSale_PromotionDiscountDetail(dbUtil, objCnn, objCmdTrans, orderPromoDetailInfo, colString, tableName)
                            insertSql = New StringBuilder
                            maxRecord = 0
                        End If
                        If i = orderPromotionDetailList.Count Then
                            Exit For
                        End If
                        With orderPromotionDetailList(i)

                            insertSql.Append("(" & StringForExportSale_PromotionDiscountDetail(orderPromoDetailInfo, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, .OrderDetailID, .TypeID, .PriceGroupID, .DiscountPrice, .DiscountPriceBeforeVAT, .DiscountPriceVAT, .DiscountPriceSCDExemptVAT, receiptDateStr, objExportOrderTransaction.ShopID) & "), ")
                            maxRecord = maxRecord + 1
                        End With
                    Next
                Next

                'Payment Detail
                dataCalStep = "Add  Export_Sale_PaymentDetail Into DB"
                insertSql = New StringBuilder
                maxRecord = 0
                ' Payment rows use the same batching. Each row carries the before-VAT and VAT
                ' split made by ExportSale_CalculateListOfPaymentDetail.
                For i = 0 To objExportOrderTransaction.PaymentDetailList.Count
                    Dim executeInsert As Boolean = False

                    If i = 0 Then
                        executeInsert = False
                    Else
                        If maxRecord > 30 Then
                            executeInsert = True
                        Else
                            If i = objExportOrderTransaction.PaymentDetailList.Count Then
                                executeInsert = True
                            Else
                                executeInsert = False
                            End If
                        End If
                    End If
                    If executeInsert Then
                        colString = insertSql.ToString
                        colString = Mid(colString, 1, Len(colString) - 2)

                        AddDataForExportSale_PayDetail(dbUtil, objCnn, objCmdTrans, colString)
                        insertSql = New StringBuilder
                        maxRecord = 0
                    End If
                    If i = objExportOrderTransaction.PaymentDetailList.Count Then
                        Exit For
                    End If
                    With objExportOrderTransaction.PaymentDetailList(i)

                        insertSql.Append("(" & StringForExportSale_PaymentDetail(objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, .PayDetailID, .PayTypeID, .PayPrice, .PayPriceBeforeVAT, .PayPriceVAT, .CreditCardType, .CreditCardNo, .PaymentNote, receiptDateStr, objExportOrderTransaction.ShopID) & "), ")
                        maxRecord = maxRecord + 1
                    End With
                Next

                'Transaction
                dataCalStep = "Add Export_Sale_OrderTransaction Into DB"

                ' The header row is inserted after every detail table and is followed directly by
                ' the commit. A header row therefore only appears together with all its detail
                ' rows from the same database transaction.
                colString = "(" & StringForExportSale_OrderTransaction(dtOrderTransactionInfo, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, openTimeStr, paidTimeStr, objExportOrderTransaction.ReceiptNo, objExportOrderTransaction.TransactionName, objExportOrderTransaction.QueueName, objExportOrderTransaction.TransactionStatusID, objExportOrderTransaction.SaleMode, objExportOrderTransaction.NoCustomer, objExportOrderTransaction.TableID, objExportOrderTransaction.TableName, objExportOrderTransaction.ReferenceNo, objExportOrderTransaction.CloseComputerID, objExportOrderTransaction.VATPercent, objExportOrderTransaction.ServiceChargePercent, objExportOrderTransaction.ComputerRegisterNumber, objExportOrderTransaction.TotalRetailPrice, objExportOrderTransaction.TotalRetailPriceBeforeVAT, objExportOrderTransaction.TotalRetailPriceVAT, objExportOrderTransaction.TotalRetailPriceSCDExemptVAT, objExportOrderTransaction.DiscountPrice, objExportOrderTransaction.DiscountPriceBeforeVAT, objExportOrderTransaction.DiscountPriceVAT, objExportOrderTransaction.DiscountPriceSCDExemptVAT, objExportOrderTransaction.OtherIncome, objExportOrderTransaction.OtherIncomeBeforeVAT, objExportOrderTransaction.OtherIncomeVAT, objExportOrderTransaction.ServiceCharge, objExportOrderTransaction.ServiceChargeBeforeVAT, objExportOrderTransaction.ServiceChargeVAT, objExportOrderTransaction.ReceiptSalePrice, objExportOrderTransaction.ReceiptSalePriceBeforeVAT, objExportOrderTransaction.ReceiptSalePriceVAT, objExportOrderTransaction.TotalAmount, objExportOrderTransaction.TransactionExemptVAT, objExportOrderTransaction.TransactionVAT, objExportOrderTransaction.TransactionVATAble, receiptDateStr, objExportOrderTransaction.ShopID, sysDateTimeStr) & ") "
                ' The header has its own insert call rather than a batch, since there is exactly
                ' one header per transaction.
                AddDataForExportSale_OrderTransaction(dbUtil, objCnn, objCmdTrans, dtOrderTransactionInfo, colString)

                objCmdTrans.Commit()
                dataCalStep = "Success"
            Catch ex As Exception
                ' Rollback also restores the rows deleted above. The error is then recorded
                ' through InsertErrorDetail on objCnn, and False tells the caller to stop
                ' processing further rows.
                objCmdTrans.Rollback()
                resultText = dataCalStep & " : " & ex.ToString
                InsertErrorDetail(dbUtil, objCnn, "Calculate Data For Export Failed : " & resultText)
                Return False
            End Try
        Else
            ' Center mode writes the same figures to the Sale_* tables with wider rows: group,
            ' department, payment type, bank, shop and member names, a status text, and the void
            ' time and reason.
            Dim statusVoid As String = ""
            Dim terminalData As String = ""
            Dim objCmdTrans As MySqlTransaction = objCenterCnn.BeginTransaction(IsolationLevel.Serializable)

            Try
                dataCalStep = "Delete Current Transaction Data Into DB"
                DeleteExportSale_OrderTransaction(dbUtil, objCenterCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Sale_OrderTransaction")

                dataCalStep = "Delete Current OrderData Into DB"
                DeleteExportSale_OrderDetail(dbUtil, objCenterCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Sale_OrderDetail")

                dataCalStep = "Delete Current OrderPaymentByOrderdata Into DB"
                DeleteExportSale_PaymentByOrderDetail(dbUtil, objCenterCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Sale_PaymentByOrderDetail")

                dataCalStep = "Delete Current OrderPromotionData Into DB"
                DeleteExportSale_PromotionDiscountDetail(dbUtil, objCenterCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Sale_OrderPromotionDiscountDetail")

                dataCalStep = "Delete Current OrderLinkData Into DB"
                DeleteExportSale_OrderDetail(dbUtil, objCenterCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Sale_OrderLinkDetail")

                dataCalStep = "Delete Current OrderPromotionLinkData Into DB"
                DeleteExportSale_PromotionDiscountDetail(dbUtil, objCenterCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Sale_OrderPromotionDiscountLinkDetail")

                dataCalStep = "Delete Current PaymentDetail Into DB"
                DeleteExportSale_PayDetail(dbUtil, objCenterCnn, objCmdTrans, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, "Sale_PaymentDetail")

                Dim insertSql As StringBuilder
                Dim colString As String
                Dim maxRecord As Integer
                Dim i As Integer

                'Order Data
                dataCalStep = "Add OrderData Into DB"
                insertSql = New StringBuilder
                maxRecord = 0

                ' statusVoid turns the transaction status into the text stored on the header and
                ' on every payment row. Saved and unrecognised statuses give an empty string, both
                ' void statuses give VOID, and the two remaining statuses give OTHER and VOID
                ' OTHER.
                Select Case objExportOrderTransaction.TransactionStatusID
                    Case RecTransStatus.Save
                        statusVoid = ""
                    Case RecTransStatus.Void, RecTransStatus.CloseCheckAndVoid
                        statusVoid = "VOID"
                    Case RecTransStatus.Other
                        statusVoid = "OTHER"
                    Case RecTransStatus.VoidOther
                        statusVoid = "VOID OTHER"
                    Case Else
                        statusVoid = ""
                End Select

                Dim openTimeStr As String
                If objExportOrderTransaction.OpenTime = Nothing Then
                    openTimeStr = "NULL"
                Else
                    openTimeStr = FormatDateTimeForMySQL(objExportOrderTransaction.OpenTime)
                End If

                Dim paidTimeStr As String
                If objExportOrderTransaction.PaidTime = Nothing Then
                    paidTimeStr = "NULL"
                Else
                    paidTimeStr = FormatDateTimeForMySQL(objExportOrderTransaction.PaidTime)
                End If

                Dim voidTimeStr As String
                ' VoidTime is written only in center mode and follows the same NULL rule as the
                ' open and paid times.
                If objExportOrderTransaction.VoidTime = Nothing Then
                    voidTimeStr = "NULL"
                Else
                    voidTimeStr = FormatDateTimeForMySQL(objExportOrderTransaction.VoidTime)
                End If

                Dim orderDetailList As List(Of Export_CalOrderDetail_Data)
                Dim orderDetailInfo As DataTable
                Dim tableName As String
                For dataType As Integer = 0 To 1
                    If dataType = 0 Then
                        dataCalStep = "Add Sale_OrderDetail Into DB"
                        orderDetailList = objExportOrderTransaction.OrderDetailList
                        tableName = "Sale_OrderDetail"
                        orderDetailInfo = dtOrderDetailInfo
                    Else
                        dataCalStep = "Add Sale_OrderLinkDetail Into DB"
                        orderDetailList = objExportOrderTransaction.OrderLinkDetailList
                        tableName = "Sale_OrderLinkDetail"
                        orderDetailInfo = dtOrderLinkDetailInfo
                    End If
                    For i = 0 To orderDetailList.Count
                        Dim executeInsert As Boolean = False

                        If i = 0 Then
                            executeInsert = False
                        Else
                            If maxRecord > 30 Then
                                executeInsert = True
                            Else
                                If i = orderDetailList.Count Then
                                    executeInsert = True
                                Else
                                    executeInsert = False
                                End If
                            End If
                        End If
                        If executeInsert Then
                            colString = insertSql.ToString

                            colString = Mid(colString, 1, Len(colString) - 2)
                            AddDataForExportSale_OrderDetail_CenterDB(dbUtil, objCenterCnn, objCmdTrans, orderDetailInfo, colString, tableName)
                            insertSql = New StringBuilder
                            maxRecord = 0
                        End If
                        If i = orderDetailList.Count Then
                            Exit For
                        End If


                        With orderDetailList(i)
                            ' terminalData labels each line from its own status. The active and
                            ' non-active forms of void, promotion and normal share a label, and
                            ' any other status is stored as UNKNOWN.
                            Select Case .OrderStatusID
                                Case OrderStatus.Void, OrderStatus.NonActiveVoid
                                    terminalData = "VOID"
                                Case OrderStatus.Promotion, OrderStatus.NonActivePromotion
                                    terminalData = "PROMOTION"
                                Case OrderStatus.Normal, OrderStatus.NonActiveNormal
                                    terminalData = ""
                                Case Else
                                    terminalData = "UNKNOWN"
                            End Select
                            insertSql.Append("(" & StringForExportSale_OrderDetail_CenterDB(orderDetailInfo, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, .OrderDetailID, .ProductGroupID, .ProductGroupCode, .ProductGroupName, .ProductDeptID, .ProductDeptCode, .ProductDeptName, .ProductID, .ProductCode, .ProductName, .ProductSetType, .SaleMode, .OrderStatusID, terminalData, objExportOrderTransaction.TransactionStatusID, .Amount, .PricePerUnit, .VATType, .HasServiceCharge, .TotalRetailPrice, .TotalRetailPriceBeforeVAT, .TotalRetailPriceVAT, .TotalRetailPriceSCDExemptVAT, .DiscountPrice, .DiscountPriceBeforeVAT, .DiscountPriceSCDExemptVAT, .DiscountPriceVAT, .ServiceCharge, .ServiceChargeBeforeVAT, .ServiceChargeVAT, .SalePrice, .SalePriceBeforeVAT, .SalePriceVAT, .SalePriceSCDExemptVAT, .ParentOrderID, receiptDateStr, objExportOrderTransaction.ShopID, sysDateTimeStr) & "), ")
                        End With
                        maxRecord = maxRecord + 1
                    Next
                Next

                'Order payment Detail
                dataCalStep = "Add Sale_PaymentByOrderDetail Into DB"
                insertSql = New StringBuilder
                maxRecord = 0
                ' Same per-line payment batching as in local mode, using the center
                ' payment-by-order layout passed to the helpers.
                For i = 0 To objExportOrderTransaction.OrderDetailList.Count
                    Dim executeInsert As Boolean = False

                    If i = 0 Then
                        executeInsert = False
                    Else
                        If maxRecord > 30 Then
                            executeInsert = True
                        Else
                            If i = objExportOrderTransaction.OrderDetailList.Count Then
                                executeInsert = True
                            Else
                                executeInsert = False
                            End If
                        End If
                    End If
                    If executeInsert Then
                        colString = insertSql.ToString
                        If colString <> "" Then
                            colString = Mid(colString, 1, Len(colString) - 2)
                            AddDataForExportSale_PaymentByOrderDetail_CenterDB(dbUtil, objCenterCnn, objCmdTrans, dtPayDetailByOrderInfo, colString)
                        End If


                        insertSql = New StringBuilder
                        maxRecord = 0
                    End If
                    If i = objExportOrderTransaction.OrderDetailList.Count Then
                        Exit For
                    End If
                    With objExportOrderTransaction.OrderDetailList(i)
                        For Each objPaymentByOrder As Export_CalPaymentDetail_Data In .PaymentByOrderDetailList
                            ' Center allocation rows also carry the line's product code, quantity
                            ' and sale mode.
                            insertSql.Append("(" & StringForExportSale_PaymentByOrderDetail_CenterDB(dtPayDetailByOrderInfo, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, .OrderDetailID, objPaymentByOrder.PayDetailID, .ProductID, .ProductCode, .ProductName, .ProductSetType, .Amount, .SaleMode, objPaymentByOrder.PayTypeID, objPaymentByOrder.PayPrice, objPaymentByOrder.PayPriceBeforeVAT, objPaymentByOrder.PayPriceVAT, objPaymentByOrder.CreditCardType, objPaymentByOrder.CreditCardNo, objPaymentByOrder.PaymentNote, receiptDateStr, objExportOrderTransaction.ShopID, sysDateTimeStr) & "), ")
                            maxRecord = maxRecord + 1
                        Next

                    End With

                Next

                'Order Promotion Detail And Order Promotion Link Detail
                Dim orderPromotionDetailList As List(Of Export_CalOrderPromotionDetail_Data)
                Dim orderPromoDetailInfo As DataTable
                For dataType As Integer = 0 To 1
                    If dataType = 0 Then
                        dataCalStep = "Add Sale_OrderPromotionData Into DB"
                        orderPromotionDetailList = objExportOrderTransaction.OrderPromotionDetailList
                        tableName = "Sale_OrderPromotionDiscountDetail"
                        orderPromoDetailInfo = dtOrderPromotionInfo
                    Else
                        dataCalStep = "Add Sale_OrderPromotionLinkData Into DB"
                        orderPromotionDetailList = objExportOrderTransaction.OrderPromotionLinkDetailList
                        tableName = "Sale_OrderPromotionDiscountLinkDetail"
                        orderPromoDetailInfo = dtOrderPromotionLinkInfo
                    End If
                    insertSql = New StringBuilder
                    maxRecord = 0

                    For i = 0 To orderPromotionDetailList.Count
                        Dim executeInsert As Boolean = False

                        If i = 0 Then
                            executeInsert = False
                        Else
                            If maxRecord > 30 Then
                                executeInsert = True
                            Else
                                If i = orderPromotionDetailList.Count Then
                                    executeInsert = True
                                Else
                                    executeInsert = False
                                End If
                            End If
                        End If
                        If executeInsert Then
                            colString = insertSql.ToString
                            colString = Mid(colString, 1, Len(colString) - 2)
                            AddDataForExportSale_PromotionDiscountDetail_CenterDB(dbUtil, objCenterCnn, objCmdTrans, orderPromoDetailInfo, colString, tableName)
                            insertSql = New StringBuilder
                            maxRecord = 0
                        End If
                        If i = orderPromotionDetailList.Count Then
                            Exit For
                        End If
                        With orderPromotionDetailList(i)

                            ' Center promotion rows include PromotionName, which the local rows
                            ' leave out.
                            insertSql.Append("(" & StringForExportSale_PromotionDiscountDetail_CenterDB(orderPromoDetailInfo, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, .OrderDetailID, .TypeID, .PriceGroupID, .PromotionName, .DiscountPrice, .DiscountPriceBeforeVAT, .DiscountPriceVAT, .DiscountPriceSCDExemptVAT, receiptDateStr, objExportOrderTransaction.ShopID, sysDateTimeStr) & "), ")
                            maxRecord = maxRecord + 1
                        End With
                    Next
                Next

                'Payment Detail
                dataCalStep = "Add Sale_PaymentDetail Into DB"
                insertSql = New StringBuilder
                maxRecord = 0
                For i = 0 To objExportOrderTransaction.PaymentDetailList.Count
                    Dim executeInsert As Boolean = False

                    If i = 0 Then
                        executeInsert = False
                    Else
                        If maxRecord > 30 Then
                            executeInsert = True
                        Else
                            If i = objExportOrderTransaction.PaymentDetailList.Count Then
                                executeInsert = True
                            Else
                                executeInsert = False
                            End If
                        End If
                    End If
                    If executeInsert Then
                        colString = insertSql.ToString
                        colString = Mid(colString, 1, Len(colString) - 2)
                        AddDataForExportSale_PayDetail_CenterDB(dbUtil, objCenterCnn, objCmdTrans, dtPayDetailInfo, colString)
                        insertSql = New StringBuilder
                        maxRecord = 0
                    End If
                    If i = objExportOrderTransaction.PaymentDetailList.Count Then
                        Exit For
                    End If
                    ' Center payment rows carry the type, card and bank names and the original pay
                    ' type, plus the transaction status and statusVoid, so each payment shows
                    ' whether its receipt was voided.
                    With objExportOrderTransaction.PaymentDetailList(i)
                        insertSql.Append("(" & StringForExportSale_PaymentDetail_CenterDB(dtPayDetailInfo, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, .PayDetailID, .PayTypeID, .PayTypeName, .PayPrice, .PayPriceBeforeVAT, .PayPriceVAT, .CreditCardType, .CreditCardTypeName, .CreditCardNo, .BankName, .PaymentNote, .OriginalPayTypeID, .OriginalPayTypeName, receiptDateStr, objExportOrderTransaction.ShopID, objExportOrderTransaction.TransactionStatusID, statusVoid, sysDateTimeStr) & "), ")
                        maxRecord = maxRecord + 1
                    End With
                Next

                'Transaction
                dataCalStep = "Add Export_Sale_OrderTransaction Into DB"
                ' The center header adds the session, void time and reason, and the shop and
                ' member fields that SetTransactionDataForExport fills only in center mode. It is
                ' still the last insert before the commit.
                colString = "(" & StringForExportSale_OrderTransaction_CenterDB(dtOrderTransactionInfo, objExportOrderTransaction.TransactionID, objExportOrderTransaction.ComputerID, objExportOrderTransaction.ReceiptNo, objExportOrderTransaction.TransactionName, objExportOrderTransaction.QueueName, objExportOrderTransaction.TransactionStatusID, statusVoid, openTimeStr, paidTimeStr, voidTimeStr, objExportOrderTransaction.VoidReason, objExportOrderTransaction.SaleMode, objExportOrderTransaction.NoCustomer, objExportOrderTransaction.TableID, objExportOrderTransaction.TableName, objExportOrderTransaction.ReferenceNo, objExportOrderTransaction.SessionID, objExportOrderTransaction.CloseComputerID, objExportOrderTransaction.VATPercent, objExportOrderTransaction.ServiceChargePercent, objExportOrderTransaction.ComputerRegisterNumber, objExportOrderTransaction.TotalRetailPrice, objExportOrderTransaction.TotalRetailPriceBeforeVAT, objExportOrderTransaction.TotalRetailPriceVAT, objExportOrderTransaction.TotalRetailPriceSCDExemptVAT, objExportOrderTransaction.DiscountPrice, objExportOrderTransaction.DiscountPriceBeforeVAT, objExportOrderTransaction.DiscountPriceVAT, objExportOrderTransaction.DiscountPriceSCDExemptVAT, objExportOrderTransaction.OtherIncome, objExportOrderTransaction.OtherIncomeBeforeVAT, objExportOrderTransaction.OtherIncomeVAT, objExportOrderTransaction.ServiceCharge, objExportOrderTransaction.ServiceChargeBeforeVAT, objExportOrderTransaction.ServiceChargeVAT, objExportOrderTransaction.ReceiptSalePrice, objExportOrderTransaction.ReceiptSalePriceBeforeVAT, objExportOrderTransaction.ReceiptSalePriceVAT, objExportOrderTransaction.TotalAmount, objExportOrderTransaction.TransactionVAT, objExportOrderTransaction.TransactionVATAble, objExportOrderTransaction.TransactionExemptVAT, receiptDateStr, objExportOrderTransaction.ShopID, objExportOrderTransaction.ShopCode, objExportOrderTransaction.ShopName, objExportOrderTransaction.MemberID, objExportOrderTransaction.MemberCode, objExportOrderTransaction.MemberGroupCode, objExportOrderTransaction.MemberGroupName, objExportOrderTransaction.MemberFirstName, objExportOrderTransaction.MemberLastName, sysDateTimeStr) & ") "
                AddDataForExportSale_OrderTransaction_CenterDB(dbUtil, objCenterCnn, objCmdTrans, dtOrderTransactionInfo, colString)
                objCmdTrans.Commit()
                dataCalStep = "Success"
            Catch ex As Exception
                ' On failure the center transaction is rolled back. The error is recorded through
                ' objCnn and also appended to the log folder before False is returned.
                objCmdTrans.Rollback()
                resultText = dataCalStep & " : " & ex.ToString
                InsertErrorDetail(dbUtil, objCnn, "Calculate Data For Export To CenterDB Failed : " & resultText)
                WriteDataLogFile(writeLogFolder, resultText, " ")
                Return False
            End Try
        End If
        ' Reached only after a commit in either branch.
        resultText = ""
        Return True
    End Function

    Private Function SetTransactionDataForExport(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal rTransData As DataRow, ByVal dtSCDDiscountOrderDetail As DataTable, ByVal priceIncludeServiceChargeType As Integer, ByVal serviceChargePercentForPriceIncludeServiceCharge As Decimal, ByVal noDecimalDigit As Decimal, ByVal isFrontTable As Boolean, ByVal forCenterDB As Boolean, ByRef transData As Export_CalOrderTransaction_Data, ByRef resultText As String) As Boolean
        ' Builds the transaction header from rTransData. Text columns that may be DBNull are first
        ' replaced in the row itself, so the later String assignments cannot fail. The receipt
        ' figures become amount, before-VAT and VAT triples rounded to noDecimalDigit places.
        ' DiscountPrice comes out as the gap between retail, service charge and other income on
        ' one side and the receipt price on the other. Any exception is returned as False with its
        ' text instead of being thrown.
        transData = New Export_CalOrderTransaction_Data
        Try
            Dim calOrderTransDiscountStep As Decimal
            If IsDBNull(rTransData("DocumentTypeHeader")) Then rTransData("DocumentTypeHeader") = ""
            If IsDBNull(rTransData("TransactionName")) Then rTransData("TransactionName") = ""
            If IsDBNull(rTransData("QueueName")) Then rTransData("QueueName") = ""
            If IsDBNull(rTransData("ReferenceNo")) Then rTransData("ReferenceNo") = ""
            If IsDBNull(rTransData("TableName")) Then rTransData("TableName") = ""
            If IsDBNull(rTransData("ComputerRegisterNumber")) Then rTransData("ComputerRegisterNumber") = ""
            If IsDBNull(rTransData("VoidReason")) Then rTransData("VoidReason") = ""

            ' Shop and member columns are only expected in center-mode source rows, so their
            ' DBNull checks run only there.
            If forCenterDB Then
                If IsDBNull(rTransData("ProductLevelCode")) Then rTransData("ProductLevelCode") = ""
                If IsDBNull(rTransData("ProductLevelName")) Then rTransData("ProductLevelName") = ""
                If IsDBNull(rTransData("MemberCode")) Then rTransData("MemberCode") = ""
                If IsDBNull(rTransData("MemberGroupCode")) Then rTransData("MemberGroupCode") = ""
                If IsDBNull(rTransData("MemberGroupName")) Then rTransData("MemberGroupName") = ""
                If IsDBNull(rTransData("MemberFirstName")) Then rTransData("MemberFirstName") = ""
                If IsDBNull(rTransData("MemberLastName")) Then rTransData("MemberLastName") = ""
            End If

            ' TransactionID and ComputerID together identify the transaction in every table
            ' written later.
            transData.TransactionID = rTransData("TransactionID")
            transData.ComputerID = rTransData("ComputerID")
            ' GetReceiptHeader builds ReceiptNo from the document prefix, year, month and receipt
            ' ID columns.
            transData.ReceiptNo = GetReceiptHeader(rTransData("DocumentTypeHeader"), rTransData("ReceiptYear"), rTransData("ReceiptMonth"), rTransData("ReceiptID"))
            transData.TransactionName = rTransData("TransactionName")
            transData.QueueName = rTransData("QueueName")
            transData.TransactionStatusID = rTransData("TransactionStatusID")
            transData.SaleMode = rTransData("SaleMode")

            transData.NoCustomer = rTransData("NoCustomer")
            transData.TableID = rTransData("TableID")
            transData.TableName = rTransData("TableName")
            transData.ReferenceNo = rTransData("ReferenceNo")

            transData.SessionID = rTransData("SessionID")
            transData.CloseComputerID = rTransData("CloseComputerID")
            transData.ComputerRegisterNumber = rTransData("ComputerRegisterNumber")

            ' IsCalculateServiceCharge later switches line-level HasServiceCharge off when the
            ' transaction charges no service.
            transData.IsCalculateServiceCharge = rTransData("IsCalculateServiceCharge")

            ' The SCD exempt totals start at zero;
            ' SetExemptVATForTotalRetailAndDiscountInTransaction fills them from the order lines
            ' at the end.
            transData.TotalRetailPriceSCDExemptVAT = 0
            transData.DiscountPriceSCDExemptVAT = 0
            transData.TransactionExemptVAT = rTransData("TransactionExemptVAT")

            ' For exempt transactions, the DiscountPriceVAT of every SCD row with VATType 1 is
            ' taken off TransactionExemptVAT. For example, an exempt amount of 12.00 with SCD
            ' discount VAT of 2.00 leaves 10.00.
            If Not transData.TransactionExemptVAT = 0 Then
                Dim tmpTransactionVATFromOrderDiscount As Decimal = 0
                For i As Integer = 0 To dtSCDDiscountOrderDetail.Rows.Count - 1
                    If dtSCDDiscountOrderDetail.Rows(i).Item("VATType") = 1 Then
                        tmpTransactionVATFromOrderDiscount = tmpTransactionVATFromOrderDiscount + dtSCDDiscountOrderDetail.Rows(i).Item("DiscountPriceVAT")
                    End If
                Next
                transData.TransactionExemptVAT -= tmpTransactionVATFromOrderDiscount
            End If
            ' When the transaction has no service-charge percent but the shop embeds service
            ' charge with type 2 or 3, the shop's percent is used so the embedded charge can still
            ' be separated. Type 1 leaves the percent at 0.
            transData.VATPercent = rTransData("VATPercent")
            transData.ServiceChargePercent = rTransData("ServiceChargePercent")
            If transData.ServiceChargePercent = 0 And Not priceIncludeServiceChargeType = 0 Then
                Select Case priceIncludeServiceChargeType
                    Case 2, 3
                        transData.ServiceChargePercent = serviceChargePercentForPriceIncludeServiceCharge
                End Select
            End If

            ' Prices are summed per VAT type. VAT-included lines add TotalRetailPrice both to the
            ' total and to the VAT base. Lines of type NotCalVAT first add VAT on top of their
            ' retail price, then add the result to both. Exempt lines add retail price to the
            ' total only, and their SalePrice is collected so it can be taken out of the receipt
            ' VAT base.
            Dim dtPriceByVATType As DataTable = GetTransactionPriceByVATType(dbUtil, objCnn, transData.TransactionID, transData.ComputerID, isFrontTable)
            Dim tempPriceWithoutVATWithSalePrice As Decimal = 0, tempPriceIncludeVATWithSalePrice As Decimal = 0, tempExemptVATWithSalePrice As Decimal = 0
            Dim tmpExcludeVatForDiscount As Decimal = 0, tmpVATForDiscount As Decimal = 0
            transData.TransactionExcludeVAT = 0
            For i As Integer = 0 To dtPriceByVATType.Rows.Count - 1
                Select Case dtPriceByVATType.Rows(i).Item("VATType")
                    Case RetailVATType.NotCalVAT
                        tmpExcludeVatForDiscount = dtPriceByVATType.Rows(i).Item("TotalRetailPrice") + CalculateProductVATWithDecimalPosition(dtPriceByVATType.Rows(i).Item("TotalRetailPrice"), transData.VATPercent, noDecimalDigit)
                        tempPriceWithoutVATWithSalePrice = tempPriceWithoutVATWithSalePrice + tmpExcludeVatForDiscount
                        tempPriceIncludeVATWithSalePrice = tempPriceIncludeVATWithSalePrice + tmpExcludeVatForDiscount
                        transData.TransactionExcludeVAT = dtPriceByVATType.Rows(i).Item("SalePrice") + CalculateProductVATWithDecimalPosition(dtPriceByVATType.Rows(i).Item("SalePrice"), transData.VATPercent, noDecimalDigit)
                        transData.TransactionExcludeVAT = CalculateVATFor4Digit(transData.TransactionExcludeVAT, transData.VATPercent, noDecimalDigit)
                        transData.TransactionExcludeVAT = rTransData("TransactionExcludeVAT")
                    Case RetailVATType.IncludeVAT
                        tempPriceWithoutVATWithSalePrice = tempPriceWithoutVATWithSalePrice + dtPriceByVATType.Rows(i).Item("TotalRetailPrice")
                        tempPriceIncludeVATWithSalePrice = tempPriceIncludeVATWithSalePrice + dtPriceByVATType.Rows(i).Item("TotalRetailPrice")
                    Case RetailVATType.VATExempt
                        tempPriceWithoutVATWithSalePrice = tempPriceWithoutVATWithSalePrice + dtPriceByVATType.Rows(i).Item("TotalRetailPrice")
                        tempExemptVATWithSalePrice = tempExemptVATWithSalePrice + dtPriceByVATType.Rows(i).Item("SalePrice")
                End Select
            Next
            ' The total is rounded and VAT is computed by CalculateVATFor4Digit from the
            ' VAT-bearing part only. Before-VAT is the difference, so TotalRetailPrice equals its
            ' before-VAT part plus its VAT part exactly.
            tempPriceWithoutVATWithSalePrice = Format(tempPriceWithoutVATWithSalePrice, GetDecimalPositionString(noDecimalDigit))
            tmpVATForDiscount = CalculateVATFor4Digit(tempPriceIncludeVATWithSalePrice, transData.VATPercent, noDecimalDigit)
            calOrderTransDiscountStep = tempPriceWithoutVATWithSalePrice - tmpVATForDiscount
            transData.TotalRetailPrice = tempPriceWithoutVATWithSalePrice
            transData.TotalRetailPriceBeforeVAT = calOrderTransDiscountStep
            transData.TotalRetailPriceVAT = tmpVATForDiscount

            ' Each gross figure is the column plus its VAT column, and before-VAT is gross minus
            ' VAT. ServiceCharge 10.00 with ServiceChargeVAT 0.70, for instance, gives 10.70
            ' gross, 10.00 before VAT and 0.70 VAT.
            tempPriceWithoutVATWithSalePrice = Format(rTransData("OtherIncome") + rTransData("OtherIncomeVAT"), GetDecimalPositionString(noDecimalDigit))
            tmpVATForDiscount = Format(rTransData("OtherIncomeVAT"), GetDecimalPositionString(noDecimalDigit))
            calOrderTransDiscountStep = tempPriceWithoutVATWithSalePrice - tmpVATForDiscount
            transData.OtherIncome = tempPriceWithoutVATWithSalePrice
            transData.OtherIncomeBeforeVAT = calOrderTransDiscountStep
            transData.OtherIncomeVAT = tmpVATForDiscount

            tempPriceWithoutVATWithSalePrice = Format(rTransData("ServiceCharge") + rTransData("ServiceChargeVAT"), GetDecimalPositionString(noDecimalDigit))
            tmpVATForDiscount = Format(rTransData("ServiceChargeVAT"), GetDecimalPositionString(noDecimalDigit))
            calOrderTransDiscountStep = tempPriceWithoutVATWithSalePrice - tmpVATForDiscount
            transData.ServiceCharge = tempPriceWithoutVATWithSalePrice
            transData.ServiceChargeBeforeVAT = calOrderTransDiscountStep
            transData.ServiceChargeVAT = tmpVATForDiscount

            tempPriceWithoutVATWithSalePrice = Format(rTransData("ReceiptSalePrice"), GetDecimalPositionString(noDecimalDigit))
            'if calculate Service Charge not include VAT then minus with prepare data because ReceiptSalePrice is price that include Service Charge
            'if calculate Service Charge include VAT then not minus with prepare data because ReceiptSalePrice is price that not include Service Charge

            If transData.ServiceChargeVAT = 0 Then
                tempPriceWithoutVATWithSalePrice = tempPriceWithoutVATWithSalePrice - transData.ServiceCharge
            End If
            ' The receipt VAT base is adjusted before VAT is taken from it: TransactionExemptVAT
            ' is added back and exempt sale prices are removed.
            If Not transData.TransactionExemptVAT = 0 Then tempPriceWithoutVATWithSalePrice = tempPriceWithoutVATWithSalePrice + transData.TransactionExemptVAT
            If Not tempExemptVATWithSalePrice = 0 Then tempPriceWithoutVATWithSalePrice = tempPriceWithoutVATWithSalePrice - tempExemptVATWithSalePrice

            tmpVATForDiscount = CalculateVATFor4Digit(tempPriceWithoutVATWithSalePrice, transData.VATPercent, noDecimalDigit)

            ' ReceiptSalePrice itself goes back to the rounded column value, so only its VAT
            ' reflects the base adjustments, and before-VAT is the gross minus that VAT.
            tempPriceWithoutVATWithSalePrice = Format(rTransData("ReceiptSalePrice"), GetDecimalPositionString(noDecimalDigit))
            calOrderTransDiscountStep = tempPriceWithoutVATWithSalePrice - tmpVATForDiscount

            transData.ReceiptSalePrice = tempPriceWithoutVATWithSalePrice
            transData.ReceiptSalePriceBeforeVAT = calOrderTransDiscountStep
            transData.ReceiptSalePriceVAT = tmpVATForDiscount

            ' DiscountPrice is what separates the gross charges from the receipt. TotalRetailPrice
            ' 100.00, ServiceCharge 10.00, OtherIncome 0, ReceiptSalePrice 95.00 and no exempt VAT
            ' give 15.00. Its VAT is the matching difference of the VAT parts.
            tempPriceWithoutVATWithSalePrice = transData.TotalRetailPrice + transData.ServiceCharge + transData.OtherIncome - transData.ReceiptSalePrice - transData.TransactionExemptVAT
            tempPriceWithoutVATWithSalePrice = Format(tempPriceWithoutVATWithSalePrice, GetDecimalPositionString(noDecimalDigit))

            tmpVATForDiscount = transData.TotalRetailPriceVAT + transData.OtherIncomeVAT + transData.ServiceChargeVAT - transData.ReceiptSalePriceVAT

            ' Tiny negative results from rounding, above -0.005 for the amount and above -0.0005
            ' for the VAT, are set to zero rather than stored as negative discounts.
            If CDbl(tempPriceWithoutVATWithSalePrice) > -0.005 And tempPriceWithoutVATWithSalePrice < 0 Then tempPriceWithoutVATWithSalePrice = 0
            If CDbl(tmpVATForDiscount) > -0.0005 And tmpVATForDiscount < 0 Then tmpVATForDiscount = 0

            calOrderTransDiscountStep = tempPriceWithoutVATWithSalePrice - tmpVATForDiscount

            transData.DiscountPrice = tempPriceWithoutVATWithSalePrice
            transData.DiscountPriceBeforeVAT = calOrderTransDiscountStep
            transData.DiscountPriceVAT = tmpVATForDiscount

            ' When the receipt has no discount but a residue between -0.01 and 0.1 remains, the
            ' residue is moved into TotalRetailPrice and the discount is cleared. TotalRetailPrice
            ' 107.00 with ReceiptSalePrice 106.97 leaves a 0.03 residue, so TotalRetailPrice
            ' becomes 106.97 and DiscountPrice 0.
            If rTransData("ReceiptDiscount") = 0 And (CDbl(transData.DiscountPrice) >= -0.01 And CDbl(transData.DiscountPrice) <= 0.1) Then
                transData.TotalRetailPrice = transData.TotalRetailPrice - transData.DiscountPrice
                transData.TotalRetailPriceBeforeVAT = transData.TotalRetailPriceBeforeVAT - transData.DiscountPriceBeforeVAT
                transData.TotalRetailPriceVAT = transData.TotalRetailPriceVAT - transData.DiscountPriceVAT

                transData.DiscountPrice = 0
                transData.DiscountPriceBeforeVAT = 0
                transData.DiscountPriceVAT = 0
            End If

            transData.TotalAmount = rTransData.Item("ReceiptTotalAmount")

            transData.TransactionVAT = rTransData.Item("TransactionVAT")
            transData.TransactionVATAble = rTransData.Item("TransactionVATAble")

            transData.SaleDate = rTransData("SaleDate")
            transData.ShopID = rTransData("ShopID")

            ' Outside center mode the shop and member fields are set to empty values. Center mode
            ' takes the shop code and name from ProductLevelCode and ProductLevelName, and the
            ' member ID from MemberDiscountID.
            If Not forCenterDB Then
                transData.ShopCode = ""
                transData.ShopName = ""
                transData.MemberID = 0
                transData.MemberCode = ""
                transData.MemberGroupCode = ""
                transData.MemberGroupName = ""
                transData.MemberFirstName = ""
                transData.MemberLastName = ""
            Else
                transData.ShopCode = rTransData("ProductLevelCode")
                transData.ShopName = rTransData("ProductLevelName")
                transData.MemberID = rTransData("MemberDiscountID")
                transData.MemberCode = rTransData("MemberCode")
                transData.MemberGroupCode = rTransData("MemberGroupCode")
                transData.MemberGroupName = rTransData("MemberGroupName")
                transData.MemberFirstName = rTransData("MemberFirstName")
                transData.MemberLastName = rTransData("MemberLastName")
            End If

            ' DBNull times become Nothing, which the writers test for in order to emit SQL NULL.
            If IsDBNull(rTransData("OpenTime")) Then
                transData.OpenTime = Nothing
            Else
                transData.OpenTime = rTransData("OpenTime")
            End If

            If IsDBNull(rTransData("PaidTime")) Then
                transData.PaidTime = Nothing
            Else
                transData.PaidTime = rTransData("PaidTime")
            End If

            If IsDBNull(rTransData("VoidTime")) Then
                transData.VoidTime = Nothing
            Else
                transData.VoidTime = rTransData("VoidTime")
            End If
            transData.VoidReason = rTransData("VoidReason")

        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try
        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Sums the per-line SCD exempt VAT into the transaction totals, replacing any earlier values.
    ''' Each total, and TransactionExemptVAT itself, is snapped to the matching VAT figure when the
    ''' two differ by less than 0.0005, so amounts that should agree are not split by rounding dust.
    ''' A zero total is left as it is.
    ''' </summary>
    Private Sub SetExemptVATForTotalRetailAndDiscountInTransaction(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByRef transData As Export_CalOrderTransaction_Data)
        transData.TotalRetailPriceSCDExemptVAT = 0
        transData.DiscountPriceSCDExemptVAT = 0
        For Each objOrderDetail As Export_CalOrderDetail_Data In transData.OrderDetailList
            transData.TotalRetailPriceSCDExemptVAT += objOrderDetail.TotalRetailPriceSCDExemptVAT
            transData.DiscountPriceSCDExemptVAT += objOrderDetail.DiscountPriceSCDExemptVAT
        Next
        If Not transData.TotalRetailPriceSCDExemptVAT = 0 Then
            Dim tmpDiff As Decimal
            tmpDiff = Math.Abs(transData.TotalRetailPriceSCDExemptVAT - transData.TotalRetailPriceVAT)
            If CDbl(tmpDiff) < 0.0005 Then transData.TotalRetailPriceSCDExemptVAT = transData.TotalRetailPriceVAT
        End If

        If Not transData.DiscountPriceSCDExemptVAT = 0 Then
            Dim tmpDiff As Decimal
            tmpDiff = Math.Abs(transData.DiscountPriceSCDExemptVAT - transData.DiscountPriceVAT)
            If CDbl(tmpDiff) < 0.0005 Then transData.DiscountPriceSCDExemptVAT = transData.DiscountPriceVAT
        End If

        If Not transData.TransactionExemptVAT = 0 Then
            Dim tmpDiff As Decimal
            tmpDiff = Math.Abs(transData.TransactionExemptVAT - transData.ReceiptSalePriceVAT)
            If CDbl(tmpDiff) < 0.0005 Then transData.TransactionExemptVAT = transData.ReceiptSalePriceVAT
        End If
    End Sub

    Private Sub ExportSale_CalculateListOfOrderDetail(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal shopServiceChargeType As ServiceChargeType, ByVal isServiceChargeIncludeVAT As Integer, ByVal isFrontTable As Boolean, ByVal noDecimalDigit As Integer, ByVal priceIncludeServiceChargeType As Integer, ByVal serviceChargePercentForPriceIncludeServiceCharge As Decimal, ByVal productDeptCodeNotIncludeServiceCharge As String, ByVal forCenterDB As Boolean, ByVal dtSCDDiscountOrderDetail As DataTable, ByVal dtPaymentDetail As DataTable, ByRef transDetail As Export_CalOrderTransaction_Data)
        ' Builds OrderDetailList and OrderLinkDetailList and gives every line before-VAT, VAT,
        ' discount and service-charge figures whose per-VAT-type sums match the header.
        ' Per-VAT-type buckets are first filled with retail, discount, sale and service-charge
        ' bases. The bucket helpers then split each bucket against the header VAT, and the buckets
        ' are handed out line by line, with the last line of a bucket taking the remainder.
        ' Finally dtPaymentDetail is spread over the non-void lines as PaymentByOrderDetailList
        ' entries.
        Dim summaryServiceChargeList As New List(Of Export_CalServiceCharge_Data) 'List use to keep summary price by service charge
        Dim summaryPriceByVATList As New List(Of Export_CalByVATType_Data)
        Dim sumAllPriceByVATList As New List(Of Export_CalByVATType_Data)
        Dim sumDiscountByVATList As New List(Of Export_CalByVATType_Data)
        Dim splitProductDeptCode As String()
        Dim sumAllDiscount As Decimal
        Dim dblTemp1 As Decimal
        Dim priceForCalculateServiceCharge As Decimal

        Dim isExemptServiceCharge As Boolean

        Dim dblBalance As Decimal

        'Split product dept code for Service Charge Exempt
        If productDeptCodeNotIncludeServiceCharge = "" Then
            ReDim splitProductDeptCode(-1)
        Else
            splitProductDeptCode = Split(productDeptCodeNotIncludeServiceCharge, ",")
        End If
        transDetail.OrderDetailList = New List(Of Export_CalOrderDetail_Data)
        Dim dtOrderData As DataTable = GetOrderDeteailForCalculateData(dbUtil, objCnn, transDetail.TransactionID, transDetail.ComputerID, isFrontTable, forCenterDB)
        Dim objOrderDetail As Export_CalOrderDetail_Data
        For i As Integer = 0 To dtOrderData.Rows.Count - 1
            '1. Calculate Summary Data For Order Detail Table : SaleMode = 0 , RetailPrice = > 0
            Select Case dtOrderData.Rows(i).Item("ProductSetType")
                Case Is < 0
                    dblTemp1 = dtOrderData.Rows(i).Item("Price")
                    priceForCalculateServiceCharge = dtOrderData.Rows(i).Item("TotalPrice")
                Case Else
                    dblTemp1 = dtOrderData.Rows(i).Item("RetailPrice")
                    priceForCalculateServiceCharge = dtOrderData.Rows(i).Item("TotalRetailPrice")
            End Select
            ' dblBalance is the line discount, total minus SalePrice. On a discounted VAT-included
            ' line with an SCD row, that row's DiscountPriceVAT is added to the discount and
            ' removed from SalePrice in the source row. Total 112.00, SalePrice 100.00 and SCD VAT
            ' 12.00 give a discount of 24.00 and a SalePrice of 88.00. Only the first matching SCD
            ' row is used.
            dblBalance = priceForCalculateServiceCharge - dtOrderData.Rows(i).Item("SalePrice")
            If Not dblBalance = 0 And dtOrderData.Rows(i).Item("VATType") = 1 Then
                If dtSCDDiscountOrderDetail.Rows.Count > 0 Then
                    Dim discountDetailOfOrderDetailID() As DataRow = dtSCDDiscountOrderDetail.Select("OrderDetailID = " & dtOrderData.Rows(i).Item("OrderDetailID"))
                    If discountDetailOfOrderDetailID.Length > 0 Then
                        dblBalance = dblBalance + discountDetailOfOrderDetailID(0).Item("DiscountPriceVAT")
                        dtOrderData.Rows(i).Item("SalePrice") = dtOrderData.Rows(i).Item("SalePrice") - discountDetailOfOrderDetailID(0).Item("DiscountPriceVAT")
                    End If
                End If
            End If
            ' DBNull defaults for values passed to NewCalOrderDetail. OrderLinkID 0 marks a line
            ' without a parent link.
            If IsDBNull(dtOrderData.Rows(i).Item("ProductName")) Then dtOrderData.Rows(i).Item("ProductName") = ""
            If IsDBNull(dtOrderData.Rows(i).Item("ProductCode")) Then dtOrderData.Rows(i).Item("ProductCode") = 0
            If IsDBNull(dtOrderData.Rows(i).Item("ProductGroupID")) Then dtOrderData.Rows(i).Item("ProductGroupID") = 0
            If IsDBNull(dtOrderData.Rows(i).Item("ProductGroupCode")) Then dtOrderData.Rows(i).Item("ProductGroupCode") = ""
            If IsDBNull(dtOrderData.Rows(i).Item("ProductGroupName")) Then dtOrderData.Rows(i).Item("ProductGroupName") = ""
            If IsDBNull(dtOrderData.Rows(i).Item("ProductDeptID")) Then dtOrderData.Rows(i).Item("ProductDeptID") = 0
            If IsDBNull(dtOrderData.Rows(i).Item("ProductDeptCode")) Then dtOrderData.Rows(i).Item("ProductDeptCode") = ""
            If IsDBNull(dtOrderData.Rows(i).Item("ProductDeptName")) Then dtOrderData.Rows(i).Item("ProductDeptName") = ""
            If IsDBNull(dtOrderData.Rows(i).Item("OrderLinkID")) Then dtOrderData.Rows(i).Item("OrderLinkID") = 0

            '2. Calculate order service charge
            Select Case priceIncludeServiceChargeType
                Case 1, 3
                    If productDeptCodeNotIncludeServiceCharge = "" Then
                        If transDetail.IsCalculateServiceCharge = 0 Then
                            dtOrderData.Rows(i).Item("HasServiceCharge") = 0
                        Else
                            dtOrderData.Rows(i).Item("HasServiceCharge") = 1
                        End If
                    Else
                        isExemptServiceCharge = False
                        For k As Integer = 0 To splitProductDeptCode.Length - 1
                            If UCase(Trim(dtOrderData.Rows(i).Item("ProductDeptCode"))) = UCase(Trim(splitProductDeptCode(k))) Then
                                isExemptServiceCharge = True
                                Exit For
                            End If
                        Next
                        If Not isExemptServiceCharge Then
                            If transDetail.IsCalculateServiceCharge = 0 Then
                                dtOrderData.Rows(i).Item("HasServiceCharge") = 0
                            Else
                                dtOrderData.Rows(i).Item("HasServiceCharge") = 1
                            End If
                        End If
                    End If
                Case Else
                    If transDetail.IsCalculateServiceCharge = 0 Then
                        dtOrderData.Rows(i).Item("HasServiceCharge") = 0
                    End If
            End Select

            ' Each line is added with its discount and SalePrice. Its before-VAT and VAT parts
            ' stay zero until the distribution passes below.
            transDetail.OrderDetailList.Add(Export_CalOrderDetail_Data.NewCalOrderDetail(dtOrderData.Rows(i).Item("OrderDetailID"), dtOrderData.Rows(i).Item("ProductGroupID"), dtOrderData.Rows(i).Item("ProductGroupCode"), dtOrderData.Rows(i).Item("ProductGroupName"), dtOrderData.Rows(i).Item("ProductDeptID"), dtOrderData.Rows(i).Item("ProductDeptCode"), dtOrderData.Rows(i).Item("ProductDeptName"), dtOrderData.Rows(i).Item("ProductID"), dtOrderData.Rows(i).Item("ProductCode"), dtOrderData.Rows(i).Item("ProductName"), dtOrderData.Rows(i).Item("ProductSetType"), dtOrderData.Rows(i).Item("SaleMode"), dtOrderData.Rows(i).Item("OrderStatusID"), dtOrderData.Rows(i).Item("OrderLinkID"), dtOrderData.Rows(i).Item("Amount"), dblTemp1, dtOrderData.Rows(i).Item("VATType"), dtOrderData.Rows(i).Item("HasServiceCharge"), priceForCalculateServiceCharge, dblBalance, 0, dtOrderData.Rows(i).Item("SalePrice"), 0))

            ' The line is counted into three per-VAT-type buckets: total price, discount (only
            ' when non-zero) and sale price. It also goes into the service-charge bucket when it
            ' carries service charge. These buckets later hold the amounts still to be handed out.
            Export_CalByVATType_Data.NewOrUpdateCalByVATType(sumAllPriceByVATList, dtOrderData.Rows(i).Item("VATType"), priceForCalculateServiceCharge)

            If Not dblBalance = 0 Then Export_CalByVATType_Data.NewOrUpdateCalByVATType(sumDiscountByVATList, dtOrderData.Rows(i).Item("VATType"), dblBalance)

            Export_CalByVATType_Data.NewOrUpdateCalByVATType(summaryPriceByVATList, dtOrderData.Rows(i).Item("VATType"), dtOrderData.Rows(i).Item("SalePrice"))
            If dtOrderData.Rows(i).Item("HasServiceCharge") = 1 Then
                Export_CalServiceCharge_Data.NewOrUpdateCalServiceCharge(summaryServiceChargeList, transDetail.ServiceChargePercent, shopServiceChargeType, isServiceChargeIncludeVAT, dtOrderData.Rows(i).Item("VATType"), priceForCalculateServiceCharge, dtOrderData.Rows(i).Item("SalePrice"))
            End If

            'Calculate Link Data (No Discount,Service Charge ,... For Children Link)
            If Not dtOrderData.Rows(i).Item("OrderLinkID") = 0 Then

                dblTemp1 = dtOrderData.Rows(i).Item("RetailPrice")
                priceForCalculateServiceCharge = dtOrderData.Rows(i).Item("TotalRetailPrice")
                dblBalance = 0

                transDetail.OrderLinkDetailList.Add(Export_CalOrderDetail_Data.NewCalOrderDetail(dtOrderData.Rows(i).Item("OrderDetailID"), dtOrderData.Rows(i).Item("ProductGroupID"), dtOrderData.Rows(i).Item("ProductGroupCode"), dtOrderData.Rows(i).Item("ProductGroupName"), dtOrderData.Rows(i).Item("ProductDeptID"), dtOrderData.Rows(i).Item("ProductDeptCode"), dtOrderData.Rows(i).Item("ProductDeptName"), dtOrderData.Rows(i).Item("ProductID"), dtOrderData.Rows(i).Item("ProductCode"), dtOrderData.Rows(i).Item("ProductName"), dtOrderData.Rows(i).Item("ProductSetType"), dtOrderData.Rows(i).Item("SaleMode"), dtOrderData.Rows(i).Item("OrderStatusID"), dtOrderData.Rows(i).Item("OrderLinkID"), dtOrderData.Rows(i).Item("Amount"), dblTemp1, dtOrderData.Rows(i).Item("VATType"), dtOrderData.Rows(i).Item("HasServiceCharge"), priceForCalculateServiceCharge, dblBalance, 0, dtOrderData.Rows(i).Item("SalePrice"), priceForCalculateServiceCharge))
                Export_ParentLinkPriceDetail_Data.NewOrUpdateParentLinkDetail(transDetail.ParentLinkForCalculateList, dtOrderData.Rows(i).Item("OrderLinkID"), priceForCalculateServiceCharge)
            End If

        Next
        ' When the header has no discount, the retail buckets are split against the receipt VAT
        ' minus service-charge and other-income VAT. With a discount, -1 is passed for both totals
        ' instead. The sale buckets below use the receipt VAT in both cases.
        If transDetail.DiscountPrice = 0 Then
            sumAllDiscount = transDetail.ReceiptSalePriceVAT - transDetail.ServiceChargeVAT - transDetail.OtherIncomeVAT
            Export_CalByVATType_Data.CalculateBeforeVATANDVATInList(sumAllPriceByVATList, transDetail.VATPercent, noDecimalDigit, sumAllDiscount, transDetail.TransactionExcludeVAT)
        Else
            sumAllDiscount = -1
            Export_CalByVATType_Data.CalculateBeforeVATANDVATInList(sumAllPriceByVATList, transDetail.VATPercent, noDecimalDigit, sumAllDiscount, sumAllDiscount)
        End If

        sumAllDiscount = transDetail.ReceiptSalePriceVAT - transDetail.ServiceChargeVAT - transDetail.OtherIncomeVAT
        Export_CalByVATType_Data.CalculateBeforeVATANDVATInList(summaryPriceByVATList, transDetail.VATPercent, noDecimalDigit, sumAllDiscount, transDetail.TransactionExcludeVAT)

        'Calculate Order Transaction Discount
        Dim tmpTotalDiscountVAT As Decimal = 0
        Dim tmpTotalExcludeDiscountVAT As Decimal = 0
        For Each objCal As Export_CalByVATType_Data In sumAllPriceByVATList
            tmpTotalDiscountVAT += objCal.PriceVAT
            If objCal.VATType = RetailVATType.NotCalVAT Then tmpTotalExcludeDiscountVAT += objCal.PriceVAT
        Next
        sumAllDiscount = tmpTotalDiscountVAT - (transDetail.ReceiptSalePriceVAT - transDetail.ServiceChargeVAT - transDetail.OtherIncomeVAT) - transDetail.TransactionExemptVAT
        tmpTotalExcludeDiscountVAT = tmpTotalExcludeDiscountVAT - transDetail.TransactionExcludeVAT
        Export_CalByVATType_Data.CalculateBeforeVATANDVATInList(sumDiscountByVATList, transDetail.VATPercent, noDecimalDigit, sumAllDiscount, tmpTotalExcludeDiscountVAT)

        ' When prices embed service charge, the charge is moved from retail to service charge on
        ' the header before the service-charge buckets are split against it.
        If Not priceIncludeServiceChargeType = 0 Then
            CalculateTransactionServiceChargeForPriceIncludeServiceCharge(summaryServiceChargeList, priceIncludeServiceChargeType, noDecimalDigit, transDetail)

        End If

        Export_CalServiceCharge_Data.CalculateTotalServiceChargeBeforeVATANDVATInList(summaryServiceChargeList, transDetail.VATPercent, noDecimalDigit, priceIncludeServiceChargeType, transDetail)

        Dim objChange As Export_CalOrderDetail_Data
        Dim sumAllOrderDetailAmount As Decimal = 0, sumAllPriceWithServiceCharge As Decimal = 0
        ' Lines without a discount are processed in the first pass and discounted lines in the
        ' second. The bucket helpers give a bucket's remainder to the line whose CalculateRecord
        ' reaches TotalRecord, so this order lets a discounted line take the rounding remainder
        ' whenever its VAT type has one.
        For i1 As Integer = 0 To 1
            For i As Integer = 0 To transDetail.OrderDetailList.Count - 1
                objChange = transDetail.OrderDetailList(i)
                Dim executeUpdate As Boolean = False
                If i1 = 0 Then
                    If objChange.DiscountPrice = 0 Then executeUpdate = True
                Else
                    If Not objChange.DiscountPrice = 0 Then executeUpdate = True
                End If
                If executeUpdate Then
                    ' Retail parts come from the retail bucket and sale parts from the sale bucket
                    ' of the line's VAT type. For NotCalVAT lines the helper also raises the
                    ' amount by its VAT.
                    CalculateOrderPriceBeforeVATAndVATFromVATDataList(sumAllPriceByVATList, objChange.VATType, transDetail.VATPercent, objChange.TotalRetailPrice, objChange.TotalRetailPriceBeforeVAT, objChange.TotalRetailPriceVAT, noDecimalDigit)

                    CalculateOrderPriceBeforeVATAndVATFromVATDataList(summaryPriceByVATList, objChange.VATType, transDetail.VATPercent, objChange.SalePrice, objChange.SalePriceBeforeVAT, objChange.SalePriceVAT, noDecimalDigit)

                    ' The discount parts are recomputed as retail minus sale for the amount,
                    ' before-VAT and VAT, so the three columns stay consistent with the two
                    ' distributed prices.
                    If Not objChange.DiscountPrice = 0 Then
                        objChange.DiscountPrice = objChange.TotalRetailPrice - objChange.SalePrice
                        objChange.DiscountPriceBeforeVAT = objChange.TotalRetailPriceBeforeVAT - objChange.SalePriceBeforeVAT
                        objChange.DiscountPriceVAT = objChange.TotalRetailPriceVAT - objChange.SalePriceVAT
                    End If

                    ' Lines with an SCD discount row report their whole VAT as SCD-exempt VAT.
                    If dtSCDDiscountOrderDetail.Rows.Count > 0 Then
                        Dim discountDetailOfOrderDetailID() As DataRow = dtSCDDiscountOrderDetail.Select("OrderDetailID = " & objChange.OrderDetailID)
                        If discountDetailOfOrderDetailID.Length > 0 Then
                            objChange.TotalRetailPriceSCDExemptVAT = objChange.TotalRetailPriceVAT
                            objChange.DiscountPriceSCDExemptVAT = objChange.DiscountPriceVAT
                            objChange.SalePriceSCDExemptVAT = objChange.SalePriceVAT
                        End If
                    End If
                    ' Service charge per line comes from the bucket of its VAT type. When prices
                    ' embed service charge, the charge is then removed from both the sale and
                    ' retail parts, and the per-unit prices are recomputed by dividing the reduced
                    ' retail figures by Amount.
                    If objChange.HasServiceCharge = 1 Then
                        CalculateOrderPriceServiceChargeFromList(summaryServiceChargeList, objChange.VATType, transDetail.VATPercent, objChange.TotalRetailPriceBeforeVAT, objChange.SalePriceBeforeVAT, priceIncludeServiceChargeType, objChange.ServiceCharge, objChange.ServiceChargeBeforeVAT, objChange.ServiceChargeVAT, noDecimalDigit)
                        If Not priceIncludeServiceChargeType = 0 Then
                            objChange.SalePrice = objChange.SalePrice - objChange.ServiceCharge
                            objChange.SalePriceBeforeVAT = objChange.SalePriceBeforeVAT - objChange.ServiceChargeBeforeVAT
                            objChange.SalePriceVAT = objChange.SalePriceVAT - objChange.ServiceChargeVAT

                            objChange.TotalRetailPrice = objChange.TotalRetailPrice - objChange.ServiceCharge
                            objChange.TotalRetailPriceBeforeVAT = objChange.TotalRetailPriceBeforeVAT - objChange.ServiceChargeBeforeVAT
                            objChange.TotalRetailPriceVAT = objChange.TotalRetailPriceVAT - objChange.ServiceChargeVAT

                            objChange.PricePerUnit = objChange.TotalRetailPrice / objChange.Amount
                            objChange.PricePerUnitBeforeVAT = objChange.TotalRetailPriceBeforeVAT / objChange.Amount
                            objChange.PricePerUnitVAT = objChange.TotalRetailPriceVAT / objChange.Amount
                        End If
                    End If
                    ' Lines whose status is anything other than exactly Void add their sale price
                    ' plus service charge to the total used for payment shares, and their quantity
                    ' to the count.
                    Select Case objChange.OrderStatusID
                        Case OrderStatus.Void
                        Case Else
                            sumAllPriceWithServiceCharge = sumAllPriceWithServiceCharge + objChange.ServiceCharge + objChange.SalePrice
                            sumAllOrderDetailAmount = sumAllOrderDetailAmount + objChange.Amount
                    End Select
                End If
            Next
        Next

        'Calculate Order Detail For Link Order
        If transDetail.ParentLinkForCalculateList.Count > 0 Then
            CalculateDataForOrderInLinkDetail(transDetail, noDecimalDigit)
        End If

        '=======================================================
        'Calculate Payment Detail by each order detail
        Dim dblPayVAT As Decimal
        Dim dblPayDiff As Decimal
        Dim dblServiceChargePrice As Decimal
        Dim dblOrderPayPrice As Decimal
        Dim dtlOrderPayPriceVAT As Decimal
        Dim payTypeID As Integer

        'Set Payment Price Left To payment price
        Dim remainTransactionVAT As Decimal = Format(transDetail.TransactionVAT, GetDecimalPositionString(noDecimalDigit))

        For i As Integer = 0 To dtPaymentDetail.Rows.Count - 1
            If IsDBNull(dtPaymentDetail.Rows(i).Item("CreditCardNo")) Then dtPaymentDetail.Rows(i).Item("CreditCardNo") = ""
            If IsDBNull(dtPaymentDetail.Rows(i).Item("PaidByName")) Then dtPaymentDetail.Rows(i).Item("PaidByName") = ""

            If IsDBNull(dtPaymentDetail.Rows(i).Item("PayTypeName")) Then dtPaymentDetail.Rows(i).Item("PayTypeName") = ""
            If IsDBNull(dtPaymentDetail.Rows(i).Item("CreditCardNo")) Then dtPaymentDetail.Rows(i).Item("CreditCardNo") = ""
            If IsDBNull(dtPaymentDetail.Rows(i).Item("CreditCardType")) Then dtPaymentDetail.Rows(i).Item("CreditCardType") = ""
            If IsDBNull(dtPaymentDetail.Rows(i).Item("BankName")) Then dtPaymentDetail.Rows(i).Item("BankName") = ""
            If IsDBNull(dtPaymentDetail.Rows(i).Item("OriginalPayTypeName")) Then dtPaymentDetail.Rows(i).Item("OriginalPayTypeName") = ""
            If IsDBNull(dtPaymentDetail.Rows(i).Item("PaidByName")) Then dtPaymentDetail.Rows(i).Item("PaidByName") = ""

            ' PayPriceLeft and PayPriceVATLeft are working columns that track how much of each
            ' payment is still to be allocated to lines.
            dtPaymentDetail.Rows(i).Item("PayPriceLeft") = Format(dtPaymentDetail.Rows(i).Item("PayPrice"), GetDecimalPositionString(noDecimalDigit))
            dblPayDiff = Format(dtPaymentDetail.Rows(i).Item("PayPrice"), GetDecimalPositionString(noDecimalDigit))

            If dtPaymentDetail.Rows(i).Item("IsCalculateVAT") = 1 Then
                If i = dtPaymentDetail.Rows.Count - 1 Then
                    dblPayVAT = Format(remainTransactionVAT, GetDecimalPositionString(noDecimalDigit))
                Else
                    dblPayVAT = CalculateVATFor4Digit(dblPayDiff, transDetail.VATPercent, noDecimalDigit)
                End If

                remainTransactionVAT = remainTransactionVAT - dblPayVAT

                If remainTransactionVAT < 0 Then remainTransactionVAT = 0
            Else
                dblPayVAT = 0
            End If

            dtPaymentDetail.Rows(i).Item("PayPriceVATLeft") = dblPayVAT
        Next
        ' Each non-void line draws from every payment. The last line takes whatever is left of
        ' each payment, including its VAT. For other lines, the last payment covers the rest of
        ' the line up to what it still holds, and earlier payments give PayPrice × line total ÷
        ' sumAllPriceWithServiceCharge, capped at their remainder. With payments of 60 and 40 over
        ' lines of 70 and 30, the first line takes 42 and 28, and the second takes 18 and 12.
        For i As Integer = 0 To transDetail.OrderDetailList.Count - 1
            objOrderDetail = transDetail.OrderDetailList(i)

            Select Case objOrderDetail.OrderStatusID
                Case OrderStatus.Void
                    'Dont pay all status void
                Case Else
                    dblServiceChargePrice = objOrderDetail.ServiceCharge + objOrderDetail.SalePrice

                    'Process Calculate Payment Detail for Order Detail
                    For k As Integer = 0 To dtPaymentDetail.Rows.Count - 1
                        If i = transDetail.OrderDetailList.Count - 1 Then
                            dblOrderPayPrice = dtPaymentDetail.Rows(k).Item("PayPriceLeft")
                            dblServiceChargePrice = 0
                        Else
                            If k = dtPaymentDetail.Rows.Count - 1 Then
                                'Pay All Balance
                                dblOrderPayPrice = dblServiceChargePrice
                                If dblOrderPayPrice > dtPaymentDetail.Rows(k).Item("PayPriceLeft") Then dblOrderPayPrice = dtPaymentDetail.Rows(k).Item("PayPriceLeft")
                                dblServiceChargePrice = 0
                            Else
                                Dim totalSalePriceOrderDetail As Decimal
                                totalSalePriceOrderDetail = objOrderDetail.ServiceCharge + objOrderDetail.SalePrice
                                ' With no non-void value to share against, the earlier payments
                                ' allocate 0 to the line.
                                If sumAllPriceWithServiceCharge = 0 Then
                                    dblOrderPayPrice = 0
                                Else
                                    Dim decimalFormatString As String
                                    decimalFormatString = GetDecimalPositionString(noDecimalDigit)
                                    ' The share uses the payment's full PayPrice rather than what
                                    ' is left, so shares stay proportional to the original
                                    ' payment; the cap keeps a payment's remainder from going
                                    ' negative.
                                    dblOrderPayPrice = Format(dtPaymentDetail.Rows(k).Item("PayPrice") * totalSalePriceOrderDetail / sumAllPriceWithServiceCharge, decimalFormatString)
                                    If dblOrderPayPrice > dtPaymentDetail.Rows(k).Item("PayPriceLeft") Then
                                        dblOrderPayPrice = dtPaymentDetail.Rows(k).Item("PayPriceLeft")
                                    End If
                                End If
                                dblServiceChargePrice = dblServiceChargePrice - dblOrderPayPrice
                            End If
                        End If

                        dtPaymentDetail.Rows(k).Item("PayPriceLeft") = dtPaymentDetail.Rows(k).Item("PayPriceLeft") - dblOrderPayPrice
                        ' VAT per allocation: the last line takes the payment's VAT left, and
                        ' other lines compute it from their allocated amount when the payment
                        ' carries VAT.
                        If i = transDetail.OrderDetailList.Count - 1 Then
                            dtlOrderPayPriceVAT = dtPaymentDetail.Rows(k).Item("PayPriceVATLeft")
                        Else
                            If dtPaymentDetail.Rows(k).Item("IsCalculateVAT") = 1 Then
                                dtlOrderPayPriceVAT = CalculateVATFor4Digit(dblOrderPayPrice, transDetail.VATPercent, noDecimalDigit)
                            Else
                                dtlOrderPayPriceVAT = 0
                            End If
                        End If

                        dtPaymentDetail.Rows(k).Item("PayPriceVATLeft") = dtPaymentDetail.Rows(k).Item("PayPriceVATLeft") - dtlOrderPayPriceVAT

                        dblPayDiff = Format(dblOrderPayPrice - dtlOrderPayPriceVAT, GetDecimalPositionString(noDecimalDigit))
                        ' A non-zero SmartCardType replaces PayTypeID on the per-line allocation
                        ' here, whatever the ConvertToOriginalPayTypeID setting is.
                        If Not dtPaymentDetail.Rows(k).Item("SmartCardType") = 0 Then
                            payTypeID = dtPaymentDetail.Rows(k).Item("SmartCardType")
                        Else
                            payTypeID = dtPaymentDetail.Rows(k).Item("PayTypeID")
                        End If

                        ' The allocation stores the allocated amount, its before-VAT part (amount
                        ' minus VAT, rounded) and its VAT.
                        objOrderDetail.PaymentByOrderDetailList.Add(Export_CalPaymentDetail_Data.NewCalPaymentDetail(dtPaymentDetail.Rows(k).Item("PayDetailID"), payTypeID, dtPaymentDetail.Rows(k).Item("PayTypeName"), dblOrderPayPrice, dblPayDiff, dtlOrderPayPriceVAT, dtPaymentDetail.Rows(k).Item("CreditCardTypeID"), dtPaymentDetail.Rows(k).Item("CreditCardType"), dtPaymentDetail.Rows(k).Item("CreditCardNo"), dtPaymentDetail.Rows(k).Item("BankName"), dtPaymentDetail.Rows(k).Item("PaidByName"), dtPaymentDetail.Rows(k).Item("OriginalPayTypeID"), dtPaymentDetail.Rows(k).Item("OriginalPayTypeName")))
                    Next

            End Select
        Next
    End Sub

    Private Sub ExportSale_CalculateListOfPromotionDetail(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal isFrontTable As Boolean, ByVal forCenterDB As Boolean, ByVal noDecimalDigit As Integer, ByVal dtSCDDiscountOrder As DataTable, ByRef transDetail As Export_CalOrderTransaction_Data)
        ' Builds OrderPromotionDetailList from the transaction's promotion and discount rows. Each
        ' discount is split into before-VAT and VAT so that the discount VAT adds up to the
        ' DiscountPriceVAT already given to the order lines. Discounts on parent orders are then
        ' copied to the parent's child lines in OrderPromotionLinkDetailList and shared among
        ' them.
        Dim sumDiscountByVATList As New List(Of Export_CalByVATType_Data)
        Dim dblTemp1 As Decimal

        Dim promotionDetailList As DataTable
        transDetail.OrderPromotionDetailList = New List(Of Export_CalOrderPromotionDetail_Data)
        promotionDetailList = GetOrderPromotionDetailForCalculateData(dbUtil, objCnn, transDetail.TransactionID, transDetail.ComputerID, isFrontTable, forCenterDB)

        For i As Integer = 0 To promotionDetailList.Rows.Count - 1
            ' A VAT-included promotion with an SCD row for the same OrderDetailID and PriceGroupID
            ' has that row's DiscountPriceVAT added, matching how the order step enlarged the line
            ' discount.
            dblTemp1 = promotionDetailList.Rows(i).Item("DiscountPrice")
            If promotionDetailList.Rows(i).Item("VATType") = 1 Then
                If Not dtSCDDiscountOrder.Rows.Count = 0 Then
                    Dim discountDetailOfOrderDetailID() As DataRow = dtSCDDiscountOrder.Select("OrderDetailID = " & promotionDetailList.Rows(i).Item("OrderDetailID") & " AND PriceGroupID = " & promotionDetailList.Rows(i).Item("PriceGroupID"))
                    If Not discountDetailOfOrderDetailID.Length = 0 Then dblTemp1 = dblTemp1 + discountDetailOfOrderDetailID(0).Item("DiscountPriceVAT")
                End If
            End If

            ' Discounts are grouped into buckets by VAT type for the split below.
            Export_CalByVATType_Data.NewOrUpdateCalByVATType(sumDiscountByVATList, promotionDetailList.Rows(i).Item("VATType"), dblTemp1)
            If IsDBNull(promotionDetailList.Rows(i).Item("PromotionName")) Then promotionDetailList.Rows(i).Item("PromotionName") = ""
            transDetail.OrderPromotionDetailList.Add(Export_CalOrderPromotionDetail_Data.NewCalPromoDetail(promotionDetailList.Rows(i).Item("OrderDetailID"), 0, promotionDetailList.Rows(i).Item("TypeID"), promotionDetailList.Rows(i).Item("PriceGroupID"), promotionDetailList.Rows(i).Item("PromotionName"), promotionDetailList.Rows(i).Item("VATType"), dblTemp1))
        Next

        ' The split targets are taken from the order lines, so promotion VAT and line discount VAT
        ' agree for the transaction.
        Dim sumAllDiscountVAT As Decimal = 0, sumDiscountVATForExcludeVAT As Decimal = 0
        For Each objCalData As Export_CalOrderDetail_Data In transDetail.OrderDetailList
            sumAllDiscountVAT += objCalData.DiscountPriceVAT
            If objCalData.VATType = RetailVATType.NotCalVAT Then sumDiscountVATForExcludeVAT += objCalData.DiscountPriceVAT
        Next

        Export_CalByVATType_Data.CalculateBeforeVATANDVATInList(sumDiscountByVATList, transDetail.VATPercent, noDecimalDigit, sumAllDiscountVAT, sumDiscountVATForExcludeVAT)

        For i As Integer = 0 To transDetail.OrderPromotionDetailList.Count - 1
            With transDetail.OrderPromotionDetailList(i)
                ' Same last-record remainder rule as the order lines, applied to the discount
                ' buckets.
                CalculateOrderPriceBeforeVATAndVATFromVATDataList(sumDiscountByVATList, .VATType, transDetail.VATPercent, .DiscountPrice, .DiscountPriceBeforeVAT, .DiscountPriceVAT, noDecimalDigit)
                If Not dtSCDDiscountOrder.Rows.Count = 0 Then
                    Dim discountDetailOfOrderDetailID() As DataRow = dtSCDDiscountOrder.Select("OrderDetailID = " & .OrderDetailID & " AND PriceGroupID = " & .PriceGroupID)
                    If Not discountDetailOfOrderDetailID.Length = 0 Then .DiscountPriceSCDExemptVAT = .DiscountPriceVAT
                End If
                ' For a promotion on a parent order, one link row per child of that parent is
                ' created, with the child's price as a placeholder DiscountPrice. The pass below
                ' replaces it with the child's share.
                If transDetail.ParentLinkForCalculateList.Count > 0 Then
                    For Each objParentLinkData As Export_ParentLinkPriceDetail_Data In transDetail.ParentLinkForCalculateList
                        If objParentLinkData.ParentOrderID = .OrderDetailID Then
                            For Each objOrderLinkDetail As Export_CalOrderDetail_Data In transDetail.OrderLinkDetailList
                                If objOrderLinkDetail.ParentOrderID = objParentLinkData.ParentOrderID Then
                                    transDetail.OrderPromotionLinkDetailList.Add(Export_CalOrderPromotionDetail_Data.NewCalPromoDetail(objOrderLinkDetail.OrderDetailID, .OrderDetailID, .TypeID, .PriceGroupID, .PromotionName, .VATType, objOrderLinkDetail.ChildPriceForCalculate))
                                End If
                            Next
                        End If
                    Next
                End If
            End With
        Next

        'Calculate Order Link For Promotion/ Discount in Link Order Detail 
        'Search parentOrderID in OrderPromotionDetailList
        'Update Data to OrderPromotionLinkDetailList
        If transDetail.ParentLinkForCalculateList.Count > 0 Then
            Dim objOrderPromotion As Export_CalOrderPromotionDetail_Data
            objOrderPromotion = New Export_CalOrderPromotionDetail_Data
            For Each objParentLink As Export_ParentLinkPriceDetail_Data In transDetail.ParentLinkForCalculateList
                For Each objOrderPromotion In transDetail.OrderPromotionDetailList
                    If objOrderPromotion.OrderDetailID = objParentLink.ParentOrderID Then
                        objParentLink.CalculateChildRecord = 0
                        objParentLink.DiscountPriceLeft = objOrderPromotion.DiscountPrice
                        objParentLink.DiscountPriceBeforeVATLeft = objOrderPromotion.DiscountPriceBeforeVAT
                        objParentLink.DiscountPriceVATLeft = objOrderPromotion.DiscountPriceVAT
                        objParentLink.DiscountPriceSCDExemptVATLeft = objOrderPromotion.DiscountPriceSCDExemptVAT

                        For Each objOrderLinkPromotionDetial As Export_CalOrderPromotionDetail_Data In transDetail.OrderPromotionLinkDetailList
                            ' Only link rows of this parent and price group with a non-zero
                            ' placeholder take part; rows for children priced 0 keep 0.
                            If ((objOrderLinkPromotionDetial.ParentOrderDetailID = objParentLink.ParentOrderID) And (objOrderLinkPromotionDetial.PriceGroupID = objOrderPromotion.PriceGroupID) And Not objOrderLinkPromotionDetial.DiscountPrice = 0) Then
                                objParentLink.CalculateChildRecord += 1
                                If objParentLink.CalculateChildRecord = objParentLink.TotalChildRecord Then
                                    'Update Remain Data
                                    objOrderLinkPromotionDetial.DiscountPrice = objParentLink.DiscountPriceLeft
                                    objOrderLinkPromotionDetial.DiscountPriceBeforeVAT = objParentLink.DiscountPriceBeforeVATLeft
                                    objOrderLinkPromotionDetial.DiscountPriceVAT = objParentLink.DiscountPriceVATLeft
                                    objOrderLinkPromotionDetial.DiscountPriceSCDExemptVAT = objParentLink.DiscountPriceSCDExemptVATLeft
                                Else
                                    Dim tmpRateWithParent As Decimal
                                    If Not objParentLink.TotalPrice = 0 Then
                                        tmpRateWithParent = objOrderLinkPromotionDetial.DiscountPrice / objParentLink.TotalPrice
                                    Else
                                        tmpRateWithParent = 0
                                    End If
                                    objOrderLinkPromotionDetial.DiscountPrice = Format(objOrderPromotion.DiscountPrice * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                    objOrderLinkPromotionDetial.DiscountPriceBeforeVAT = Format(objOrderPromotion.DiscountPriceBeforeVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                    objOrderLinkPromotionDetial.DiscountPriceVAT = Format(objOrderPromotion.DiscountPriceVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                    objOrderLinkPromotionDetial.DiscountPriceSCDExemptVAT = Format(objOrderPromotion.DiscountPriceSCDExemptVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                End If
                                'Minus remain price
                                objParentLink.DiscountPriceLeft = objParentLink.DiscountPriceLeft - objOrderLinkPromotionDetial.DiscountPrice
                                objParentLink.DiscountPriceBeforeVATLeft = objParentLink.DiscountPriceBeforeVATLeft - objOrderLinkPromotionDetial.DiscountPriceBeforeVAT
                                objParentLink.DiscountPriceVATLeft = objParentLink.DiscountPriceVATLeft - objOrderLinkPromotionDetial.DiscountPriceVAT
                                objParentLink.DiscountPriceSCDExemptVATLeft = objParentLink.DiscountPriceSCDExemptVATLeft - objOrderLinkPromotionDetial.DiscountPriceSCDExemptVAT
                            End If

                        Next
                    End If
                Next
            Next
        End If

    End Sub

    Private Sub ExportSale_CalculateListOfPaymentDetail(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal dtPaymentDetail As DataTable, ByVal forCenterDB As Boolean, ByVal noDecimalDigit As Integer, ByVal convertToOriginalPayType As Integer, ByRef transDetail As Export_CalOrderTransaction_Data)
        ' Builds PaymentDetailList with one entry per payment row, splitting each payment the same
        ' way as the per-line allocation. VAT-bearing payments get computed VAT, the last row
        ' takes the remaining TransactionVAT, and other payments get 0. PayPriceLeft is first
        ' reset to PayPrice, undoing its use during the per-line allocation.
        Dim remainTransactionVAT As Decimal
        Dim dblPayVAT As Decimal
        Dim dblPayDiff As Decimal
        Dim payTypeID As Integer

        'Set Payment Price Left To payment price
        For i As Integer = 0 To dtPaymentDetail.Rows.Count - 1
            dtPaymentDetail.Rows(i).Item("PayPriceLeft") = dtPaymentDetail.Rows(i).Item("PayPrice")
        Next
        remainTransactionVAT = Format(transDetail.TransactionVAT, GetDecimalPositionString(noDecimalDigit))
        transDetail.PaymentDetailList = New List(Of Export_CalPaymentDetail_Data)
        For i As Integer = 0 To dtPaymentDetail.Rows.Count - 1
            'Add Payment Detail and Calculate Payment VAT
            Dim dblPayPrice As Decimal = Format(dtPaymentDetail.Rows(i).Item("PayPrice"), GetDecimalPositionString(noDecimalDigit))
            If dtPaymentDetail.Rows(i).Item("IsCalculateVAT") = 1 Then
                If i = dtPaymentDetail.Rows.Count - 1 Then
                    dblPayVAT = Format(remainTransactionVAT, GetDecimalPositionString(noDecimalDigit))
                Else
                    dblPayVAT = CalculateVATFor4Digit(dblPayPrice, transDetail.VATPercent, noDecimalDigit)
                End If
                remainTransactionVAT = remainTransactionVAT - dblPayVAT
                If remainTransactionVAT < 0 Then remainTransactionVAT = 0
            Else
                dblPayVAT = 0
            End If
            dblPayDiff = Format(dblPayPrice - dblPayVAT, GetDecimalPositionString(noDecimalDigit))

            If convertToOriginalPayType = 1 Then
                If Not dtPaymentDetail.Rows(i).Item("SmartCardType") = 0 Then
                    payTypeID = dtPaymentDetail.Rows(i).Item("SmartCardType")
                Else
                    payTypeID = dtPaymentDetail.Rows(i).Item("PayTypeID")
                End If
            Else
                payTypeID = dtPaymentDetail.Rows(i).Item("PayTypeID")
            End If


            If IsDBNull(dtPaymentDetail.Rows(i).Item("PayTypeName")) Then dtPaymentDetail.Rows(i).Item("PayTypeName") = ""
            If IsDBNull(dtPaymentDetail.Rows(i).Item("CreditCardNo")) Then dtPaymentDetail.Rows(i).Item("CreditCardNo") = ""
            If IsDBNull(dtPaymentDetail.Rows(i).Item("CreditCardType")) Then dtPaymentDetail.Rows(i).Item("CreditCardType") = ""
            If IsDBNull(dtPaymentDetail.Rows(i).Item("BankName")) Then dtPaymentDetail.Rows(i).Item("BankName") = ""
            If IsDBNull(dtPaymentDetail.Rows(i).Item("OriginalPayTypeName")) Then dtPaymentDetail.Rows(i).Item("OriginalPayTypeName") = ""
            If IsDBNull(dtPaymentDetail.Rows(i).Item("PaidByName")) Then dtPaymentDetail.Rows(i).Item("PaidByName") = ""
            transDetail.PaymentDetailList.Add(Export_CalPaymentDetail_Data.NewCalPaymentDetail(dtPaymentDetail.Rows(i).Item("PayDetailID"), payTypeID, dtPaymentDetail.Rows(i).Item("PayTypeName"), dblPayPrice, dblPayDiff, dblPayVAT, dtPaymentDetail.Rows(i).Item("CreditCardTypeID"), dtPaymentDetail.Rows(i).Item("CreditCardType"), dtPaymentDetail.Rows(i).Item("CreditCardNo"), dtPaymentDetail.Rows(i).Item("BankName"), dtPaymentDetail.Rows(i).Item("PaidByName"), dtPaymentDetail.Rows(i).Item("OriginalPayTypeID"), dtPaymentDetail.Rows(i).Item("OriginalPayTypeName")))
        Next
    End Sub

    Private Sub CalculateOrderPriceBeforeVATAndVATFromVATDataList(ByVal summaryByVATList As List(Of Export_CalByVATType_Data), ByVal VATType As Integer, ByVal VATPercent As Decimal, ByRef totalPrice As Decimal, ByRef priceBeforeVAT As Decimal, ByRef priceVAT As Decimal, ByVal noDecimalDigit As Integer)
        'Calculate Price Before VAT
        If totalPrice = 0 Then
            ' A zero amount gets zero parts and does not count against the bucket, so
            ' CalculateRecord advances only for non-zero amounts.
            priceBeforeVAT = 0
            priceVAT = 0
        Else
            ' Gives a line its share of the bucket for its VAT type. The bucket holds the
            ' before-VAT and VAT still unassigned. The record that brings CalculateRecord up to
            ' TotalRecord takes all of it and empties it, so the shares add up to the bucket.
            ' Earlier records compute their own split and subtract it: exempt amounts carry no
            ' VAT, NotCalVAT amounts get VAT added so totalPrice grows, and VAT-included amounts
            ' have VAT taken out.
            Dim CalByVATTypeData As Export_CalByVATType_Data
            CalByVATTypeData = Export_CalByVATType_Data.GetCalByVATData(summaryByVATList, VATType)
            With CalByVATTypeData
                .CalculateRecord += 1

                If .CalculateRecord = .TotalRecord Then
                    priceBeforeVAT = .PriceBeforeVAT
                    priceVAT = .PriceVAT
                    Select Case VATType
                        Case RetailVATType.NotCalVAT
                            ' For NotCalVAT the amount is rebuilt from the parts so that it
                            ' includes the VAT; other types keep their amount.
                            totalPrice = priceBeforeVAT + priceVAT
                    End Select
                    CalByVATTypeData.PriceBeforeVAT = 0
                    CalByVATTypeData.PriceVAT = 0
                Else
                    Select Case VATType
                        Case RetailVATType.VATExempt
                            priceBeforeVAT = totalPrice
                            priceVAT = 0
                        Case RetailVATType.NotCalVAT
                            priceVAT = CalculateProductVATWithDecimalPosition(totalPrice, VATPercent, noDecimalDigit)
                            priceBeforeVAT = totalPrice
                            totalPrice = priceBeforeVAT + priceVAT
                        Case RetailVATType.IncludeVAT
                            priceVAT = CalculateVATFor4Digit(totalPrice, VATPercent, noDecimalDigit)
                            priceBeforeVAT = totalPrice - priceVAT
                    End Select
                    ' After the subtraction the bucket holds only what is still to be handed out.
                    .PriceBeforeVAT = .PriceBeforeVAT - priceBeforeVAT
                    .PriceVAT = .PriceVAT - priceVAT
                End If
            End With
        End If
    End Sub

    Private Sub CalculateTransactionServiceChargeForPriceIncludeServiceCharge(ByVal calByProductGroupList As List(Of Export_CalServiceCharge_Data), ByVal includeServiceChargeType As Integer, ByVal noDecimalDigit As Integer, ByRef transDetail As Export_CalOrderTransaction_Data)
        ' Separates the service charge embedded in prices from the header's retail totals. Each
        ' service-charge bucket contributes its sale or retail price according to its
        ' service-charge type, and the embedded charge is sum × percent ÷ (100 + percent): 110.00
        ' at 10% gives 10.00. VAT is added, the gross is rounded and split again, and the result
        ' moves from the header's retail price to its service charge.
        If includeServiceChargeType = PriceIncludeServiceChargeType.NotCalculate Then Exit Sub
        ' Without a percent there is nothing to extract, and the header stays unchanged.
        If transDetail.ServiceChargePercent = 0 Then Exit Sub

        Dim sumPrice As Decimal = 0
        Dim newPrice As Decimal
        For i As Integer = 0 To calByProductGroupList.Count - 1
            Dim priceWithVAT As Decimal
            With calByProductGroupList(i)
                Select Case .VATType
                    Case RetailVATType.NotCalVAT
                        Select Case .ServicechargeType
                            Case ServiceChargeType.PercentFromSalePrice
                                priceWithVAT = .SalePrice
                            Case ServiceChargeType.PercentFromTotalRetailPrice
                                priceWithVAT = .TotalRetailPrice
                        End Select
                    Case RetailVATType.IncludeVAT
                        Select Case .ServicechargeType
                            Case ServiceChargeType.PercentFromSalePrice
                                ' For VAT-included buckets, the price is first reduced by
                                ' CalculateProductPriceExcludeVATWithDecimalPosition before the
                                ' charge is taken from it.
                                priceWithVAT = CalculateProductPriceExcludeVATWithDecimalPosition(.SalePrice, transDetail.VATPercent, noDecimalDigit)
                            Case ServiceChargeType.PercentFromTotalRetailPrice
                                priceWithVAT = CalculateProductPriceExcludeVATWithDecimalPosition(.TotalRetailPrice, transDetail.VATPercent, noDecimalDigit)
                        End Select
                    Case RetailVATType.VATExempt
                        Select Case .ServicechargeType
                            Case ServiceChargeType.PercentFromSalePrice 'Only SalePrice have service charge
                                priceWithVAT = .SalePrice
                            Case ServiceChargeType.PercentFromTotalRetailPrice 'Only TotalRetailPrice have service charge
                                priceWithVAT = .TotalRetailPrice
                        End Select
                End Select
                sumPrice += priceWithVAT
            End With
        Next

        newPrice = Format((sumPrice * transDetail.ServiceChargePercent) / (100 + transDetail.ServiceChargePercent), GetDecimalPositionString(noDecimalDigit))
        Dim newPriceVAT As Decimal = CalculateProductVATWithDecimalPosition(newPrice, transDetail.VATPercent, noDecimalDigit)

        Dim newTotalPrice As Decimal = Format(newPrice + newPriceVAT, GetDecimalPositionString(noDecimalDigit))
        ' VAT is recomputed from the rounded gross, so the stored before-VAT and VAT parts add up
        ' to newTotalPrice exactly.
        newPriceVAT = CalculateVATFor4Digit(newTotalPrice, transDetail.VATPercent, noDecimalDigit)
        newPrice = newTotalPrice - newPriceVAT
        With transDetail
            ' Service charge grows and retail price shrinks by the same three parts, so their sum
            ' on the header is unchanged.
            .ServiceCharge += newTotalPrice
            .ServiceChargeVAT += newPriceVAT
            .ServiceChargeBeforeVAT += newPrice

            .TotalRetailPrice -= newTotalPrice
            .TotalRetailPriceBeforeVAT -= newPrice
            .TotalRetailPriceVAT -= newPriceVAT
        End With
    End Sub

    Private Sub CalculateOrderPriceServiceChargeFromList(ByVal summaryServiceChargeList As List(Of Export_CalServiceCharge_Data), ByVal VATType As Integer, ByVal VATPercent As Decimal, ByVal totalRetailPriceWithOutVAT As Decimal, ByVal salePriceWithOutVAT As Decimal, ByVal includeServiceChargeType As Integer, ByRef serviceChargePrice As Decimal, ByRef serviceChargeBeforeVAT As Decimal, ByRef serviceChargeVAT As Decimal, ByVal noDecimalDigit As Integer)
        ' Gives one line its service charge from the bucket for its VAT type, with the last record
        ' taking the remainder as in the price buckets. A line whose two bases are both zero gets
        ' no charge and does not advance the counter.
        Dim productPrice As Decimal
        If (totalRetailPriceWithOutVAT = 0 And salePriceWithOutVAT = 0) Then
            serviceChargePrice = 0
            serviceChargeBeforeVAT = 0
            serviceChargeVAT = 0
        Else
            Dim CalSCData As Export_CalServiceCharge_Data
            CalSCData = Export_CalServiceCharge_Data.GetCalByServiceChargeDataFromList(summaryServiceChargeList, VATType)
            With CalSCData
                .CalculateRecord += 1

                If .CalculateRecord = .TotalRecord Then
                    serviceChargePrice = .ServiceCharge
                    serviceChargeBeforeVAT = .ServiceChargeBeforeVAT
                    ' The last record takes the rest of the bucket, and its VAT part is reported
                    ' as 0 when the charge includes VAT.
                    If Not .IsServiceChargeIncludeVAT = 1 Then
                        serviceChargeVAT = .ServiceChargeVAT
                    Else
                        serviceChargeVAT = 0
                    End If
                    CalSCData.ServiceCharge = 0
                    CalSCData.ServiceChargeBeforeVAT = 0
                    CalSCData.ServiceChargeVAT = 0
                Else
                    ' Earlier records compute their own charge from the sale or retail before-VAT
                    ' base: base × percent ÷ 100 without embedded charge, or base × percent ÷ (100
                    ' + percent) with it. A base of 200.00 at 10% gives 20.00 or 18.18.
                    Select Case .ServicechargeType
                        Case ServiceChargeType.PercentFromSalePrice
                            productPrice = salePriceWithOutVAT
                        Case ServiceChargeType.PercentFromTotalRetailPrice
                            productPrice = totalRetailPriceWithOutVAT
                    End Select

                    Select Case includeServiceChargeType
                        Case PriceIncludeServiceChargeType.NotCalculate
                            serviceChargeBeforeVAT = Format((productPrice * .ShopServiceChargePercent) / 100, GetDecimalPositionString(noDecimalDigit))
                        Case Else
                            serviceChargeBeforeVAT = Format((productPrice * .ShopServiceChargePercent) / (100 + .ShopServiceChargePercent), GetDecimalPositionString(noDecimalDigit))
                    End Select
                    ' VAT is added unless the bucket's charge already includes it. The gross is
                    ' rounded and re-split, so before-VAT plus VAT equals serviceChargePrice
                    ' exactly, and the bucket is reduced by the three parts.
                    If Not .IsServiceChargeIncludeVAT = 1 Then
                        serviceChargeVAT = CalculateProductVATWithDecimalPosition(serviceChargeBeforeVAT, VATPercent, noDecimalDigit)
                    Else
                        serviceChargeVAT = 0
                    End If
                    serviceChargePrice = Format(serviceChargeBeforeVAT + serviceChargeVAT, GetDecimalPositionString(noDecimalDigit))


                    If Not .IsServiceChargeIncludeVAT = 1 Then
                        serviceChargeBeforeVAT = CalculateProductPriceExcludeVATWithDecimalPosition(serviceChargePrice, VATPercent, noDecimalDigit)
                    Else
                        serviceChargeBeforeVAT = serviceChargePrice
                    End If
                    serviceChargeVAT = serviceChargePrice - serviceChargeBeforeVAT
                    CalSCData.ServiceCharge -= serviceChargePrice
                    CalSCData.ServiceChargeBeforeVAT -= serviceChargeBeforeVAT
                    CalSCData.ServiceChargeVAT -= serviceChargeVAT

                End If
            End With
        End If
    End Sub

    Private Sub CalculateDataForOrderInLinkDetail(ByRef transDetail As Export_CalOrderTransaction_Data, ByVal noDecimalDigit As Decimal)
        ' Shares each parent order's final figures among its linked child rows. Each parent figure
        ' is copied into the Left fields of its parent-link entry. Children with a non-zero price
        ' get parent figure × child price ÷ parent TotalPrice, rounded, and the child where
        ' CalculateChildRecord reaches TotalChildRecord takes what is left, so the children add up
        ' to the parent. A parent not found among the lines leaves its children unchanged.
        If transDetail.OrderLinkDetailList.Count = 0 Then Exit Sub
        Dim orderDetailTemp As Export_CalOrderDetail_Data
        orderDetailTemp = New Export_CalOrderDetail_Data
        Dim findParent As Boolean
        For Each objParentLinkData As Export_ParentLinkPriceDetail_Data In transDetail.ParentLinkForCalculateList
            findParent = False
            ' orderDetailTemp is the loop variable, so after Exit For it still refers to the
            ' matching parent, which the pro-rata branch below reads.
            For Each orderDetailTemp In transDetail.OrderDetailList
                If orderDetailTemp.OrderDetailID = objParentLinkData.ParentOrderID Then
                    objParentLinkData.TotalRetailPriceLeft = orderDetailTemp.TotalRetailPrice
                    objParentLinkData.TotalRetailPriceBeforeVATLeft = orderDetailTemp.TotalRetailPriceBeforeVAT
                    objParentLinkData.TotalRetailPriceVATLeft = orderDetailTemp.TotalRetailPriceVAT
                    objParentLinkData.TotalRetailPriceSCDExemptVATLeft = orderDetailTemp.TotalRetailPriceSCDExemptVAT
                    objParentLinkData.DiscountPriceLeft = orderDetailTemp.DiscountPrice
                    objParentLinkData.DiscountPriceBeforeVATLeft = orderDetailTemp.DiscountPriceBeforeVAT
                    objParentLinkData.DiscountPriceVATLeft = orderDetailTemp.DiscountPriceVAT
                    objParentLinkData.DiscountPriceSCDExemptVATLeft = orderDetailTemp.DiscountPriceSCDExemptVAT
                    objParentLinkData.ServiceChargeLeft = orderDetailTemp.ServiceCharge
                    objParentLinkData.ServiceChargeBeforeVATLeft = orderDetailTemp.ServiceChargeBeforeVAT
                    objParentLinkData.ServiceChargeVATLeft = orderDetailTemp.ServiceChargeVAT
                    objParentLinkData.SalePriceLeft = orderDetailTemp.SalePrice
                    objParentLinkData.SalePriceBeforeVATLeft = orderDetailTemp.SalePriceBeforeVAT
                    objParentLinkData.SalePriceVATLeft = orderDetailTemp.SalePriceVAT
                    objParentLinkData.SalePriceSCDExemptVATLeft = orderDetailTemp.SalePriceSCDExemptVAT
                    findParent = True
                    Exit For
                End If
            Next
            If findParent Then
                For Each objOrderLinkDetail As Export_CalOrderDetail_Data In transDetail.OrderLinkDetailList
                    If ((objOrderLinkDetail.ParentOrderID = objParentLinkData.ParentOrderID) And (Not objOrderLinkDetail.ChildPriceForCalculate = 0)) Then
                        With objOrderLinkDetail
                            Dim tmpRateWithParent As Decimal
                            objParentLinkData.CalculateChildRecord += 1
                            If objParentLinkData.CalculateChildRecord = objParentLinkData.TotalChildRecord Then
                                .TotalRetailPrice = objParentLinkData.TotalRetailPriceLeft
                                .TotalRetailPriceBeforeVAT = objParentLinkData.TotalRetailPriceBeforeVATLeft
                                .TotalRetailPriceVAT = objParentLinkData.TotalRetailPriceVATLeft
                                .TotalRetailPriceSCDExemptVAT = objParentLinkData.TotalRetailPriceSCDExemptVATLeft
                                .DiscountPrice = objParentLinkData.DiscountPriceLeft
                                .DiscountPriceBeforeVAT = objParentLinkData.DiscountPriceBeforeVATLeft
                                .DiscountPriceVAT = objParentLinkData.DiscountPriceVATLeft
                                .DiscountPriceSCDExemptVAT = objParentLinkData.DiscountPriceSCDExemptVATLeft
                                .ServiceCharge = objParentLinkData.ServiceChargeLeft
                                .ServiceChargeBeforeVAT = objParentLinkData.ServiceChargeBeforeVATLeft
                                .ServiceChargeVAT = objParentLinkData.ServiceChargeVATLeft
                                .SalePrice = objParentLinkData.SalePriceLeft
                                .SalePriceBeforeVAT = objParentLinkData.SalePriceBeforeVATLeft
                                .SalePriceVAT = objParentLinkData.SalePriceVATLeft
                                .SalePriceSCDExemptVAT = objParentLinkData.SalePriceSCDExemptVATLeft
                            Else
                                ' A parent TotalPrice of 0 gives every non-last child zero shares,
                                ' and the last child then takes all of the parent's figures.
                                If Not objParentLinkData.TotalPrice = 0 Then
                                    tmpRateWithParent = .ChildPriceForCalculate / objParentLinkData.TotalPrice
                                Else
                                    tmpRateWithParent = 0
                                End If
                                ' Each parent figure is scaled by the same rate and rounded on its
                                ' own.
                                .TotalRetailPrice = Format(orderDetailTemp.TotalRetailPrice * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .TotalRetailPriceBeforeVAT = Format(orderDetailTemp.TotalRetailPriceBeforeVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .TotalRetailPriceVAT = Format(orderDetailTemp.TotalRetailPriceVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .TotalRetailPriceSCDExemptVAT = Format(orderDetailTemp.TotalRetailPriceSCDExemptVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .DiscountPrice = Format(orderDetailTemp.DiscountPrice * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .DiscountPriceBeforeVAT = Format(orderDetailTemp.DiscountPriceBeforeVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .DiscountPriceVAT = Format(orderDetailTemp.DiscountPriceVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .DiscountPriceSCDExemptVAT = Format(orderDetailTemp.DiscountPriceSCDExemptVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .ServiceCharge = Format(orderDetailTemp.ServiceCharge * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .ServiceChargeBeforeVAT = Format(orderDetailTemp.ServiceChargeBeforeVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .ServiceChargeVAT = Format(orderDetailTemp.ServiceChargeVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .SalePrice = Format(orderDetailTemp.SalePrice * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .SalePriceBeforeVAT = Format(orderDetailTemp.SalePriceBeforeVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .SalePriceVAT = Format(orderDetailTemp.SalePriceVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                                .SalePriceSCDExemptVAT = Format(orderDetailTemp.SalePriceSCDExemptVAT * tmpRateWithParent, GetDecimalPositionString(noDecimalDigit))
                            End If

                            objParentLinkData.TotalRetailPriceLeft = objParentLinkData.TotalRetailPriceLeft - .TotalRetailPrice
                            objParentLinkData.TotalRetailPriceBeforeVATLeft = objParentLinkData.TotalRetailPriceBeforeVATLeft - .TotalRetailPriceBeforeVAT
                            objParentLinkData.TotalRetailPriceVATLeft = objParentLinkData.TotalRetailPriceVATLeft - .TotalRetailPriceVAT
                            objParentLinkData.TotalRetailPriceSCDExemptVATLeft = objParentLinkData.TotalRetailPriceSCDExemptVATLeft - .TotalRetailPriceSCDExemptVAT
                            objParentLinkData.DiscountPriceLeft = objParentLinkData.DiscountPriceLeft - .DiscountPrice
                            objParentLinkData.DiscountPriceBeforeVATLeft = objParentLinkData.DiscountPriceBeforeVATLeft - .DiscountPriceBeforeVAT
                            objParentLinkData.DiscountPriceVATLeft = objParentLinkData.DiscountPriceVATLeft - .DiscountPriceVAT
                            objParentLinkData.DiscountPriceSCDExemptVATLeft = objParentLinkData.DiscountPriceSCDExemptVATLeft - .DiscountPriceSCDExemptVAT
                            objParentLinkData.ServiceChargeLeft = objParentLinkData.ServiceChargeLeft - .ServiceCharge
                            objParentLinkData.ServiceChargeBeforeVATLeft = objParentLinkData.ServiceChargeBeforeVATLeft - .ServiceChargeBeforeVAT
                            objParentLinkData.ServiceChargeVATLeft = objParentLinkData.ServiceChargeVATLeft - .ServiceChargeVAT
                            objParentLinkData.SalePriceLeft = objParentLinkData.SalePriceLeft - .SalePrice
                            objParentLinkData.SalePriceBeforeVATLeft = objParentLinkData.SalePriceBeforeVATLeft - .SalePriceBeforeVAT
                            objParentLinkData.SalePriceVATLeft = objParentLinkData.SalePriceVATLeft - .SalePriceVAT
                            objParentLinkData.SalePriceSCDExemptVATLeft = objParentLinkData.SalePriceSCDExemptVATLeft - .SalePriceSCDExemptVAT
                        End With
                    End If
                Next
            End If
        Next
    End Sub

#End Region


#Region "Calculate Use Coupon Voucher For Export To Sale_UseCouponVoucher Table"
    Friend Function CalculateUseCouponvoucherForExportProcess(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal objCenterCnn As MySql.Data.MySqlClient.MySqlConnection, ByVal dtUseCouponVoucher As DataTable, ByVal isFrontTable As Boolean, ByVal forCenterDB As Boolean, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        ' Copies coupon and voucher use to Sale_UseCouponVoucher on the center database, with one
        ' database transaction per TransactionID and ComputerID. The rows of a transaction are
        ' gathered with DataTable.Select and written after that transaction's existing rows are
        ' deleted. They are then marked AlreadyProcess = 1, so later rows of the same transaction
        ' are skipped. The first failure rolls back that transaction and returns False; on
        ' success, a log row of type 6 is written.
        Dim dataCalStep As String
        Dim objMySQLTransaction As MySqlTransaction
        Dim dtPromotionDiscount As DataTable
        Dim dateForCenterLog As String
        Dim middleWriteLogMessage As String
        Dim exportDate As String
        If forCenterDB Then
            exportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        Else
            exportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        End If

        If Not forCenterDB Then
            'Get Sale Setting
            dtPromotionDiscount = GetExportSaleSetting(dbUtil, objCnn)
        Else
            If Not IsTableExist(dbUtil, objCenterCnn, "Sale_UseCouponVoucher") Then
                resultText = "No Sale_UseCouponVoucher Table"
                WriteDataLogFile(writeLogFolder, resultText, " ")
                Return True
            End If
            dtPromotionDiscount = GetExportSaleSetting(dbUtil, objCenterCnn)
        End If

        ' Same precision rule as the sale export: no settings row or a stored 0 means 2 places.
        Dim noDecimalDigit As Integer = 0
        If dtPromotionDiscount.Rows.Count = 0 Then
            noDecimalDigit = 0
        Else
            noDecimalDigit = dtPromotionDiscount.Rows(0).Item("NoDecimalDigitForCalculateVAT")
        End If
        If noDecimalDigit = 0 Then noDecimalDigit = 2


        Dim currDateStr As String
        Dim dtlOrderPromotionDiscountDetail As DataRow()
        Dim insertSql As StringBuilder
        Dim colString As String
        Dim maxRecord As Integer
        dataCalStep = ""

        Dim receiptDate As String
        ' receiptDate is read once from objCnn's server and stored on every inserted row.
        receiptDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))

        For i As Integer = 0 To dtUseCouponVoucher.Rows.Count - 1
            ' Rows already marked by an earlier transaction's batch are skipped, so each
            ' transaction is written once per run.
            If dtUseCouponVoucher.Rows(i).Item("AlreadyProcess") = 0 Then
                currDateStr = FormatDateForMySQL(dtUseCouponVoucher.Rows(i).Item("SaleDate"))

                ' The selected DataRows belong to dtUseCouponVoucher itself, so marking them
                ' processed below changes the table that the outer loop reads.
                dtlOrderPromotionDiscountDetail = dtUseCouponVoucher.Select("TransactionID = " & dtUseCouponVoucher.Rows(i).Item("TransactionID") & " AND computerID = " & dtUseCouponVoucher.Rows(i).Item("ComputerID") & " AND AlreadyProcess = 0 ")

                If Not forCenterDB Then
                Else
                    ' Each transaction gets its own Serializable database transaction on the
                    ' center connection, so its delete and inserts commit together.
                    objMySQLTransaction = objCenterCnn.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        dataCalStep = "Delete Current Use Coupon/ Voucher Data Into DB"
                        DeleteExportSale_UseCouponvoucherDetail(dbUtil, objCenterCnn, objMySQLTransaction, dtUseCouponVoucher.Rows(i).Item("TransactionID"), dtUseCouponVoucher.Rows(i).Item("ComputerID"))


                        dataCalStep = "Add Use Coupon/ Voucher Into DB"
                        insertSql = New StringBuilder
                        maxRecord = 0


                        dataCalStep = "Add Export_Sale_OrderLinkDetail Into DB"
                        ' Same batching as the sale export: the loop runs one step past the end to
                        ' flush, and a batch is sent once more than 30 rows are waiting. Each row
                        ' gets the sequence number j + 1 within its transaction.
                        For j As Integer = 0 To dtlOrderPromotionDiscountDetail.Length
                            Dim executeInsert As Boolean = False

                            If j = 0 Then
                                executeInsert = False
                            Else
                                If maxRecord > 30 Then
                                    executeInsert = True
                                Else
                                    If j = dtlOrderPromotionDiscountDetail.Length Then
                                        executeInsert = True
                                    Else
                                        executeInsert = False
                                    End If
                                End If
                            End If
                            If executeInsert Then
                                colString = insertSql.ToString
                                colString = Mid(colString, 1, Len(colString) - 2)
                                AddDataForExportSale_UseCouponVoucher_CenterDB(dbUtil, objCenterCnn, objMySQLTransaction, colString)
                                insertSql = New StringBuilder
                                maxRecord = 0
                            End If
                            ' The flush-only step exits before the array is read past its end.
                            If j = dtlOrderPromotionDiscountDetail.Count Then
                                Exit For
                            End If


                            If IsDBNull(dtlOrderPromotionDiscountDetail(j).Item("VoucherTypeName")) Then dtlOrderPromotionDiscountDetail(j).Item("VoucherTypeName") = ""
                            If IsDBNull(dtlOrderPromotionDiscountDetail(j).Item("CouponVoucherNo")) Then dtlOrderPromotionDiscountDetail(j).Item("CouponVoucherNo") = ""
                            If IsDBNull(dtlOrderPromotionDiscountDetail(j).Item("ReferenceNo")) Then dtlOrderPromotionDiscountDetail(j).Item("ReferenceNo") = ""
                            If IsDBNull(dtlOrderPromotionDiscountDetail(j).Item("PromotionName")) Then dtlOrderPromotionDiscountDetail(j).Item("PromotionName") = ""
                            ' UsedAmount is rounded in place to noDecimalDigit places before it is
                            ' formatted into the SQL.
                            dtlOrderPromotionDiscountDetail(j).Item("UsedAmount") = Format(dtlOrderPromotionDiscountDetail(j).Item("UsedAmount"), GetDecimalPositionString(noDecimalDigit))

                            insertSql.Append("(" & StringForExportSale_UseCouponVoucher_CenterDB(dtlOrderPromotionDiscountDetail(j).Item("TransactionID"), dtlOrderPromotionDiscountDetail(j).Item("ComputerID"), j + 1, dtlOrderPromotionDiscountDetail(j).Item("VoucherTypeID"), dtlOrderPromotionDiscountDetail(j).Item("VoucherTypeName"), dtlOrderPromotionDiscountDetail(j).Item("CouponVoucherNo"), dtlOrderPromotionDiscountDetail(j).Item("ReferenceNo"), dtlOrderPromotionDiscountDetail(j).Item("TypeID"), dtlOrderPromotionDiscountDetail(j).Item("UsedAmount"), dtlOrderPromotionDiscountDetail(j).Item("PriceGroupID"), dtlOrderPromotionDiscountDetail(j).Item("PromotionName"), currDateStr, dtlOrderPromotionDiscountDetail(j).Item("ShopID"), receiptDate) & "), ")
                            dtlOrderPromotionDiscountDetail(j).Item("AlreadyProcess") = 1
                            maxRecord = maxRecord + 1
                        Next
                        ' Commits happen per transaction, so transactions committed earlier stay
                        ' written if a later one fails.
                        objMySQLTransaction.Commit()
                        dataCalStep = "Success"
                    Catch ex As Exception
                        objMySQLTransaction.Rollback()
                        resultText = dataCalStep & " : " & ex.ToString
                        InsertErrorDetail(dbUtil, objCnn, "Calculate Data For Export Failed : " & resultText)
                        Return False
                    End Try
                End If
            End If
        Next

        'It is mean process success
        If forCenterDB Then
            ' Log type 6 labels this coupon and voucher export in the center log, as type 1 does
            ' for the sale export.
            middleWriteLogMessage = "Export Use Coupon Voucher For CenterDB : Success"
            WriteDataLogFile(writeLogFolder, middleWriteLogMessage, " ")
            dateForCenterLog = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
            InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 6, exportDate, dateForCenterLog, "", 1)
        End If
        resultText = ""
        Return True
    End Function
#End Region

End Module
