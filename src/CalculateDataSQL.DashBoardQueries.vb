' Builds and runs the MySQL queries that move sales summaries and master lists from a shop
' database into a central dashboard database. The summary queries read bill, payment, order-line,
' promotion and voucher tables for an inclusive date range on the caller's connection and
' transaction, and return grouped DataTables. The delete functions clear the same date, month or
' key range in a named center table within the caller's transaction, before new rows are written.
' The master-data queries return product, pay type, promotion, voucher and shop lists, with
' ProductLevelID set to 0 where they add that column. Every filter value is spliced into the SQL
' text as given, so dates must arrive as ready SQL literals and shop lists as comma-separated IDs.
' An empty shop list drops the shop filter.
Imports POSMySQL
Imports MySql.Data.MySqlClient

Imports POSTypeClass.Sale

Partial Public Class CalculateDataSQL

#Region "DB Center Main DashBoard"

#Region "Delete Data in Center DB when Insert New"

    ''' <summary>
    ''' Deletes center-table rows whose SaleDate lies in the inclusive range startDate..endDate.
    ''' When groupOfShopID is not empty, only the listed shops are affected; when it is empty, every
    ''' shop's rows in that range are removed. deleteTableName is placed into the statement
    ''' verbatim, so it must name a table with SaleDate and ShopID columns. The statement runs on
    ''' objCnn within objTrans, and the result of dbUtil.sqlExecute is passed back unchanged.
    ''' </summary>
    Public Shared Function DeleteDashBoardSummaryData_SaleByDate_ForCenterDB(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection,
                                                                             ByVal objTrans As MySqlTransaction,
                                                                             ByVal deleteTableName As String,
                                                                             ByVal startDate As String,
                                                                             ByVal endDate As String,
                                                                             ByVal groupOfShopID As String) As Integer
        Dim sqlDel As String
        Dim groupOfShopIDFilter, filterStr As String

        ' groupOfShopID is a comma-separated list of IDs dropped into IN (...), so "3, 7" gives
        ' ShopID IN (3, 7). The single-space else branch keeps the later concatenation valid.
        If groupOfShopID <> "" Then
            groupOfShopIDFilter = " AND ShopID IN (" & groupOfShopID & ") "
        Else
            groupOfShopIDFilter = " "
        End If

        ' The dates are concatenated without quoting, so the caller must pass them already
        ' formatted as SQL date literals, quotes included.
        filterStr = " Where SaleDate >= " & startDate & " AND SaleDate <= " & endDate & groupOfShopIDFilter
        sqlDel = "Delete From " & deleteTableName & filterStr
        DeleteDashBoardSummaryData_SaleByDate_ForCenterDB = dbUtil.sqlExecute(sqlDel, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Month counterpart of the date delete: it removes rows whose integer SaleYear and SaleMonth
    ''' columns equal the given values. So saleMonth 3 clears only month 3 of saleYear, limited to
    ''' groupOfShopID when that list is not empty. The target table must carry SaleYear, SaleMonth
    ''' and ShopID columns.
    ''' </summary>
    Public Shared Function DeleteDashBoardSummaryData_SaleByMonth_ForCenterDB(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection,
                                                                              ByVal objTrans As MySqlTransaction,
                                                                              ByVal deleteTableName As String,
                                                                              ByVal saleYear As Integer,
                                                                              ByVal saleMonth As Integer,
                                                                              ByVal groupOfShopID As String) As Integer
        Dim sqlDel As String
        Dim groupOfShopIDFilter, filterStr As String

        If groupOfShopID <> "" Then
            groupOfShopIDFilter = " AND ShopID IN (" & groupOfShopID & ") "
        Else
            groupOfShopIDFilter = " "
        End If

        filterStr = " Where SaleYear = " & saleYear & " AND SaleMonth = " & saleMonth & groupOfShopIDFilter
        sqlDel = "Delete From " & deleteTableName & filterStr
        DeleteDashBoardSummaryData_SaleByMonth_ForCenterDB = dbUtil.sqlExecute(sqlDel, objCnn, objTrans)
    End Function

#End Region

#Region "Export Data From Other Server to Center Batch 1"

#Region "SQL To Get Data From Other Server"

    ''' <summary>
    ''' Summarises bills per shop, sale date and folded status over an inclusive date range. It sums
    ''' the price, discount, service charge, receipt and VAT columns, counts rows as TotalBill and
    ''' sums NoCustomer. Only bills of Sale, Void or Replace status are read. The result comes from
    ''' dbUtil.List on the caller's connection and transaction.
    ''' </summary>
    Public Shared Function GetDashBoardSummarySaleByDate(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction,
                                                         ByVal groupOfShopID As String, ByVal startDate As String, ByVal endDate As String) As DataTable
        Dim sqlSelect As String
        Dim groupOfShopIDFilter, transactionStatusSaleStr As String
        Dim transactionStatusSaleList As String

        transactionStatusSaleList = Sale_OrderTransaction_Info.enumStatus.Sale & ", " & _
                                        Sale_OrderTransaction_Info.enumStatus.Void & ", " & _
                                        Sale_OrderTransaction_Info.enumStatus.Replace

        If groupOfShopID <> "" Then
            groupOfShopIDFilter = " AND ShopID IN (" & groupOfShopID & ") "
        Else
            groupOfShopIDFilter = " "
        End If

        ' Folds the status for output and grouping: a Sale bill keeps the Sale value, while Void
        ' and Replace bills both report the Replace value, so each shop and day yields at most two
        ' rows. The same expression is reused in Group By so the grouped key matches the selected
        ' column.
        transactionStatusSaleStr = " IF (TransactionStatusID = " & Sale_OrderTransaction_Info.enumStatus.Sale & ", " & _
                                           Sale_OrderTransaction_Info.enumStatus.Sale & ", " & _
                                           Sale_OrderTransaction_Info.enumStatus.Replace & " ) "

        sqlSelect = "Select ShopID, SaleDate, " & transactionStatusSaleStr & " as TransactionStatusID, " & _
                   "Sum(TotalRetailPrice) as TotalRetailPrice, Sum(TotalRetailPriceVAT) as TotalRetailPriceVAT, " & _
                   "Sum(DiscountPrice) as DiscountPrice, Sum(DiscountPriceVAT) as DiscountPriceVAT, " & _
                   "Sum(ServiceCharge) as ServiceCharge, Sum(ServiceChargeVAT) as ServiceChargeVAT, " & _
                   "Sum(ReceiptSalePrice) as ReceiptSalePrice, Sum(ReceiptSalePriceVAT) as ReceiptSalePriceVAT, " & _
                   "Sum(TotalAmount) as TotalAmount, Count(*) as TotalBill, Sum(NoCustomer) as NoCustomer " & _
                   "From Sale_OrderTransaction Where SaleDate >= " & startDate & " AND SaleDate <= " & endDate & _
                   " AND TransactionStatusID IN (" & transactionStatusSaleList & ") " & groupOfShopIDFilter & _
                   " Group By ShopID, SaleDate, " & transactionStatusSaleStr & " "
        GetDashBoardSummarySaleByDate = dbUtil.List(sqlSelect, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Same totals as the date query, but grouped by calendar year and month of SaleDate. A range
    ''' covering parts of two months returns separate rows per month, shop and folded status. Its
    ''' SaleYear and SaleMonth columns match the keys used by the month delete.
    ''' </summary>
    Public Shared Function GetDashBoardSummarySaleByMonth(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction,
                                                         ByVal groupOfShopID As String, ByVal startMonthDate As String, ByVal endMonthDate As String) As DataTable
        Dim sqlSelect As String
        Dim groupOfShopIDFilter, transactionStatusSaleStr As String
        Dim transactionStatusSaleList As String

        transactionStatusSaleList = Sale_OrderTransaction_Info.enumStatus.Sale & ", " & _
                                        Sale_OrderTransaction_Info.enumStatus.Void & ", " & _
                                        Sale_OrderTransaction_Info.enumStatus.Replace

        If groupOfShopID <> "" Then
            groupOfShopIDFilter = " AND ShopID IN (" & groupOfShopID & ") "
        Else
            groupOfShopIDFilter = " "
        End If

        ' Same Sale-versus-Replace folding as the date query, so monthly rows line up with daily
        ' ones.
        transactionStatusSaleStr = " IF (TransactionStatusID = " & Sale_OrderTransaction_Info.enumStatus.Sale & ", " & _
                                           Sale_OrderTransaction_Info.enumStatus.Sale & ", " & _
                                           Sale_OrderTransaction_Info.enumStatus.Replace & " ) "

        sqlSelect = "Select ShopID, Year(SaleDate) as SaleYear, Month(SaleDate) as SaleMonth, " & transactionStatusSaleStr & " as TransactionStatusID, " & _
                   "Sum(TotalRetailPrice) as TotalRetailPrice, Sum(TotalRetailPriceVAT) as TotalRetailPriceVAT, " & _
                   "Sum(DiscountPrice) as DiscountPrice, Sum(DiscountPriceVAT) as DiscountPriceVAT, " & _
                   "Sum(ServiceCharge) as ServiceCharge, Sum(ServiceChargeVAT) as ServiceChargeVAT, " & _
                   "Sum(ReceiptSalePrice) as ReceiptSalePrice, Sum(ReceiptSalePriceVAT) as ReceiptSalePriceVAT, " & _
                   "Sum(TotalAmount) as TotalAmount, Count(*) as TotalBill, Sum(NoCustomer) as NoCustomer " & _
                   "From Sale_OrderTransaction Where SaleDate >= " & startMonthDate & " AND SaleDate <= " & endMonthDate & _
                   " AND TransactionStatusID IN (" & transactionStatusSaleList & ") " & groupOfShopIDFilter & _
                   " Group By ShopID, Year(SaleDate), Month(SaleDate), " & transactionStatusSaleStr & " "
        GetDashBoardSummarySaleByMonth = dbUtil.List(sqlSelect, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Hourly version of the daily summary, keyed by shop, SaleDate, an hour derived from PaidTime
    ''' and the folded status. It uses the same inclusive SaleDate range and the same three bill
    ''' statuses.
    ''' </summary>
    Public Shared Function GetDashBoardSummarySaleByHour(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction,
                                                         ByVal groupOfShopID As String, ByVal startDate As String, ByVal endDate As String) As DataTable
        Dim sqlSelect As String
        Dim groupOfShopIDFilter, transactionStatusSaleStr As String
        Dim transactionStatusSaleList As String

        transactionStatusSaleList = Sale_OrderTransaction_Info.enumStatus.Sale & ", " & _
                                        Sale_OrderTransaction_Info.enumStatus.Void & ", " & _
                                        Sale_OrderTransaction_Info.enumStatus.Replace

        If groupOfShopID <> "" Then
            groupOfShopIDFilter = " AND ShopID IN (" & groupOfShopID & ") "
        Else
            groupOfShopIDFilter = " "
        End If

        transactionStatusSaleStr = " IF (TransactionStatusID = " & Sale_OrderTransaction_Info.enumStatus.Sale & ", " & _
                                           Sale_OrderTransaction_Info.enumStatus.Sale & ", " & _
                                           Sale_OrderTransaction_Info.enumStatus.Replace & " ) "

        sqlSelect = "Select ShopID, SaleDate, Hour(PaidTime) as SaleHour, " & transactionStatusSaleStr & " as TransactionStatusID, " & _
                   "Sum(TotalRetailPrice) as TotalRetailPrice, Sum(TotalRetailPriceVAT) as TotalRetailPriceVAT, " & _
                   "Sum(DiscountPrice) as DiscountPrice, Sum(DiscountPriceVAT) as DiscountPriceVAT, " & _
                   "Sum(ServiceCharge) as ServiceCharge, Sum(ServiceChargeVAT) as ServiceChargeVAT, " & _
                   "Sum(ReceiptSalePrice) as ReceiptSalePrice, Sum(ReceiptSalePriceVAT) as ReceiptSalePriceVAT, " & _
                   "Sum(TotalAmount) as TotalAmount, Count(*) as TotalBill, Sum(NoCustomer) as NoCustomer " & _
                   "From Sale_OrderTransaction Where SaleDate >= " & startDate & " AND SaleDate <= " & endDate & _
                   " AND TransactionStatusID IN (" & transactionStatusSaleList & ") " & groupOfShopIDFilter & _
                   " Group By ShopID, SaleDate, Hour(PaidTime), " & transactionStatusSaleStr & " "

        ' The hour is counted from the start of SaleDate. A bill paid on a later calendar day gets
        ' Hour(PaidTime) + 24, so one paid at 01:30 on the day after its SaleDate lands in
        ' SaleHour 25 rather than mixing with hour 1 of the sale day. The expression is repeated
        ' in Group By to keep the key and the column identical.
        sqlSelect = "Select ShopID, SaleDate, IF(Date(PaidTime) > SaleDate, Hour(PaidTime) + 24, Hour(PaidTime)) as SaleHour, " & transactionStatusSaleStr & " as TransactionStatusID, " & _
                   "Sum(TotalRetailPrice) as TotalRetailPrice, Sum(TotalRetailPriceVAT) as TotalRetailPriceVAT, " & _
                   "Sum(DiscountPrice) as DiscountPrice, Sum(DiscountPriceVAT) as DiscountPriceVAT, " & _
                   "Sum(ServiceCharge) as ServiceCharge, Sum(ServiceChargeVAT) as ServiceChargeVAT, " & _
                   "Sum(ReceiptSalePrice) as ReceiptSalePrice, Sum(ReceiptSalePriceVAT) as ReceiptSalePriceVAT, " & _
                   "Sum(TotalAmount) as TotalAmount, Count(*) as TotalBill, Sum(NoCustomer) as NoCustomer " & _
                   "From Sale_OrderTransaction Where SaleDate >= " & startDate & " AND SaleDate <= " & endDate & _
                   " AND TransactionStatusID IN (" & transactionStatusSaleList & ") " & groupOfShopIDFilter & _
                   " Group By ShopID, SaleDate, IF(Date(PaidTime) > SaleDate, Hour(PaidTime) + 24, Hour(PaidTime)), " & transactionStatusSaleStr & " "


        GetDashBoardSummarySaleByHour = dbUtil.List(sqlSelect, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Sums PayPrice per shop, sale date and PayTypeID from Sale_PaymentDetail, reading only rows
    ''' with Sale transaction status. TotalBill is Count(*), so it counts payment rows: a bill
    ''' settled with two payments of the same type adds 2.
    ''' </summary>
    Public Shared Function GetDashBoardSummarySaleByPayment(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection,
                                                            ByVal objTrans As MySqlTransaction, ByVal groupOfShopID As String,
                                                            ByVal startDate As String, ByVal endDate As String) As DataTable
        Dim sqlSelect As String
        Dim groupOfShopIDFilter As String
        Dim transactionStatusSale As Integer

        transactionStatusSale = Sale_OrderTransaction_Info.enumStatus.Sale

        If groupOfShopID <> "" Then
            groupOfShopIDFilter = " AND ShopID IN (" & groupOfShopID & ") "
        Else
            groupOfShopIDFilter = " "
        End If

        sqlSelect = "Select ShopID, SaleDate, PayTypeID, Sum(PayPrice) as PayPrice, Count(*) as TotalBill " & _
                   "From Sale_PaymentDetail Where SaleDate >= " & startDate & " AND SaleDate <= " & endDate & _
                   " AND TransactionStatusID IN (" & transactionStatusSale & ") " & groupOfShopIDFilter & _
                   " Group By ShopID, SaleDate, PayTypeID "
        GetDashBoardSummarySaleByPayment = dbUtil.List(sqlSelect, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Sums Amount and SalePrice from Sale_OrderDetail per shop and sale date, plus a product key
    ''' chosen by saleByProducType. Only lines of Sale bills whose own order status is Sale or Void
    ''' are read.
    ''' </summary>
    Public Shared Function GetDashBoardSummarySaleByProduct(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection,
                                                            ByVal objTrans As MySqlTransaction, ByVal groupOfShopID As String,
                                                            ByVal startDate As String, ByVal endDate As String,
                                                            ByVal saleByProducType As Integer) As DataTable
        Dim sqlSelect As String
        Dim groupOfShopIDFilter As String
        Dim transactionStatusSale As Integer
        Dim orderStatusSale As String
        Dim filterStrSelect, filterStrGroup As String

        transactionStatusSale = Sale_OrderTransaction_Info.enumStatus.Sale

        orderStatusSale = Sale_OrderDetail_Info.enumOrderDStatus.Sale & ", " & _
                            Sale_OrderDetail_Info.enumOrderDStatus.Void

        If groupOfShopID <> "" Then
            groupOfShopIDFilter = " AND ShopID IN (" & groupOfShopID & ") "
        Else
            groupOfShopIDFilter = " "
        End If

        ' The case values are enum members plus one, so the caller passes a value one higher than
        ' the member. The ProductDept case groups by department and group, the ProductGroup case
        ' by group alone, and any other value by product and department. Lines with ProductID 0
        ' have their department and group forced to 0, so they all merge into one bucket per shop
        ' and day.
        Select Case saleByProducType
            Case Sale_OrderDetail_Info.enumSaleByProductType.ProductDept + 1
                filterStrSelect = ", IF (ProductID = 0, 0, ProductDeptID) as ProductDeptID, IF (ProductID = 0, 0, ProductGroupID) as ProductGroupID "
                filterStrGroup = ",IF (ProductID = 0, 0, ProductDeptID), IF (ProductID = 0, 0, ProductGroupID) "
            Case Sale_OrderDetail_Info.enumSaleByProductType.ProductGroup + 1 '3
                filterStrSelect = ",IF (ProductID = 0, 0, ProductGroupID) as ProductGroupID "
                filterStrGroup = ",IF (ProductID = 0, 0, ProductGroupID)  "
            Case Else
                filterStrSelect = ",ProductID, IF (ProductID = 0, 0, ProductDeptID) as ProductDeptID  "
                filterStrGroup = ",ProductID, IF (ProductID = 0, 0, ProductDeptID)  "
        End Select

        sqlSelect = "Select ShopID, SaleDate " & filterStrSelect & ", Sum(Amount) as Amount, Sum(SalePrice) as SalePrice " & _
                   "From Sale_OrderDetail Where SaleDate >= " & startDate & " AND SaleDate <= " & endDate & _
                   " AND TransactionStatusID IN (" & transactionStatusSale & ") AND  OrderStatusID IN (" & orderStatusSale & ") " & groupOfShopIDFilter & _
                   " Group By ShopID, SaleDate " & filterStrGroup
        GetDashBoardSummarySaleByProduct = dbUtil.List(sqlSelect, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Sums promotion discounts per shop, sale date and PromotionID by joining each Sale bill to
    ''' its promotion discount lines on TransactionID and ComputerID. Count(Distinct TransactionID,
    ''' ComputerID) counts a bill once per promotion even when it holds several lines of that
    ''' promotion. Bills with no promotion lines drop out of the join.
    ''' </summary>
    Public Shared Function GetDashBoardSummarySaleByPromotionByDate(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection,
                                                            ByVal objTrans As MySqlTransaction, ByVal groupOfShopID As String,
                                                            ByVal startDate As String, ByVal endDate As String) As DataTable
        Dim sqlSelect As String
        Dim groupOfShopIDFilter As String
        Dim transactionStatusSale As Integer

        transactionStatusSale = Sale_OrderTransaction_Info.enumStatus.Sale

        If groupOfShopID <> "" Then
            ' The shop filter names ot.ShopID, so it applies to the bill table.
            groupOfShopIDFilter = " AND ot.ShopID IN (" & groupOfShopID & ") "
        Else
            groupOfShopIDFilter = " "
        End If

        sqlSelect = "Select ot.ShopID, ot.SaleDate, op.PromotionID, Sum(op.DiscountPrice) as DiscountPrice, " & _
                    "Count(Distinct ot.TransactionID, ot.ComputerID) as TotalBill From Sale_OrderTransaction ot, " & _
                    "Sale_OrderPromotionDiscountDetail op Where ot.TransactionID = op.TransactionID AND ot.ComputerID = op.ComputerID AND " & _
                    " ot.SaleDate >= " & startDate & " AND ot.SaleDate <= " & endDate & _
                    " AND ot.TransactionStatusID IN (" & transactionStatusSale & ") " & groupOfShopIDFilter & _
                    " Group By ot.ShopID, ot.SaleDate, op.PromotionID "

        GetDashBoardSummarySaleByPromotionByDate = dbUtil.List(sqlSelect, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Monthly form of the promotion summary, grouped by Year and Month of the bill's SaleDate,
    ''' with the same distinct-bill count.
    ''' </summary>
    Public Shared Function GetDashBoardSummarySaleByPromotionByMonth(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection,
                                                                      ByVal objTrans As MySqlTransaction, ByVal groupOfShopID As String,
                                                                      ByVal startMonthDate As String, ByVal endMonthDate As String) As DataTable
        Dim sqlSelect As String
        Dim groupOfShopIDFilter As String
        Dim transactionStatusSale As Integer

        transactionStatusSale = Sale_OrderTransaction_Info.enumStatus.Sale

        If groupOfShopID <> "" Then
            groupOfShopIDFilter = " AND ot.ShopID IN (" & groupOfShopID & ") "
        Else
            groupOfShopIDFilter = " "
        End If

        sqlSelect = "Select ot.ShopID,Year(ot.SaleDate) as SaleYear, Month(ot.SaleDate) as SaleMonth, op.PromotionID, " & _
                    " Sum(op.DiscountPrice) as DiscountPrice, " & _
                    "Count(Distinct ot.TransactionID, ot.ComputerID) as TotalBill From Sale_OrderTransaction ot, " & _
                    "Sale_OrderPromotionDiscountDetail op Where ot.TransactionID = op.TransactionID AND ot.ComputerID = op.ComputerID AND " & _
                    " ot.SaleDate >= " & startMonthDate & " AND ot.SaleDate <= " & endMonthDate & _
                    " AND ot.TransactionStatusID IN (" & transactionStatusSale & ") " & groupOfShopIDFilter & _
                    " Group By ot.ShopID, Year(ot.SaleDate), Month(ot.SaleDate), op.PromotionID "

        GetDashBoardSummarySaleByPromotionByMonth = dbUtil.List(sqlSelect, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Sums UsedAmount from Sale_UseCouponVoucher per shop, sale date and VoucherTypeID, returned
    ''' under the column name DiscountPrice, for Sale bills only. Unlike the promotion query,
    ''' TotalBill is Count(*), so a bill that used two vouchers of one type counts 2.
    ''' </summary>
    Public Shared Function GetDashBoardSummarySaleByVoucherByDate(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection,
                                                           ByVal objTrans As MySqlTransaction, ByVal groupOfShopID As String,
                                                           ByVal startDate As String, ByVal endDate As String) As DataTable
        Dim sqlSelect As String
        Dim groupOfShopIDFilter As String
        Dim transactionStatusSale As Integer

        transactionStatusSale = Sale_OrderTransaction_Info.enumStatus.Sale

        If groupOfShopID <> "" Then
            groupOfShopIDFilter = " AND ot.ShopID IN (" & groupOfShopID & ") "
        Else
            groupOfShopIDFilter = " "
        End If

        sqlSelect = "Select ot.ShopID, ot.SaleDate, op.VoucherTypeID, Sum(op.UsedAmount) as DiscountPrice, " & _
                    "Count(*) as TotalBill From Sale_OrderTransaction ot, " & _
                    "Sale_UseCouponVoucher op Where ot.TransactionID = op.TransactionID AND ot.ComputerID = op.ComputerID AND " & _
                    " ot.SaleDate >= " & startDate & " AND ot.SaleDate <= " & endDate & _
                    " AND ot.TransactionStatusID IN (" & transactionStatusSale & ") " & groupOfShopIDFilter & _
                    " Group By ot.ShopID, ot.SaleDate, op.VoucherTypeID "

        GetDashBoardSummarySaleByVoucherByDate = dbUtil.List(sqlSelect, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Monthly form of the voucher summary, grouped by Year and Month of the bill's SaleDate, with
    ''' the same row-based TotalBill.
    ''' </summary>
    Public Shared Function GetDashBoardSummarySaleByVoucherByMonth(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection,
                                                                     ByVal objTrans As MySqlTransaction, ByVal groupOfShopID As String,
                                                                     ByVal startMonthDate As String, ByVal endMonthDate As String) As DataTable
        Dim sqlSelect As String
        Dim groupOfShopIDFilter As String
        Dim transactionStatusSale As Integer

        transactionStatusSale = Sale_OrderTransaction_Info.enumStatus.Sale

        If groupOfShopID <> "" Then
            groupOfShopIDFilter = " AND ot.ShopID IN (" & groupOfShopID & ") "
        Else
            groupOfShopIDFilter = " "
        End If

        sqlSelect = "Select ot.ShopID,Year(ot.SaleDate) as SaleYear, Month(ot.SaleDate) as SaleMonth, op.VoucherTypeID, " & _
                    " Sum(op.UsedAmount) as DiscountPrice, " & _
                    "Count(*) as TotalBill From Sale_OrderTransaction ot, " & _
                    "Sale_UseCouponVoucher op Where ot.TransactionID = op.TransactionID AND ot.ComputerID = op.ComputerID AND " & _
                    " ot.SaleDate >= " & startMonthDate & " AND ot.SaleDate <= " & endMonthDate & _
                    " AND ot.TransactionStatusID IN (" & transactionStatusSale & ") " & groupOfShopIDFilter & _
                    " Group By ot.ShopID, Year(ot.SaleDate), Month(ot.SaleDate), op.VoucherTypeID "

        GetDashBoardSummarySaleByVoucherByMonth = dbUtil.List(sqlSelect, objCnn, objTrans)
    End Function

#End Region

#End Region

#Region "Calculate Data From MasterData"

    ''' <summary>
    ''' Reads product master data without a transaction. Product groups and departments go out
    ''' through the ByRef tables, and the products themselves are the return value. Every row
    ''' carries ProductLevelID 0, so the lists are not split per shop. Items whose ProductSet is
    ''' DefaultProduct or CurrencyInput are excluded.
    ''' </summary>
    Public Shared Function GetDashBoardProductMaster(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection,
                                                     ByVal startDate As String, ByVal endDate As String,
                                                     ByRef dtProductGroup As DataTable,
                                                     ByRef dtProductDept As DataTable) As DataTable
        Dim sqlSelect, sqlStrDef1 As String

        sqlStrDef1 = Sale_OrderDetail_Info.enumProductSet.DefaultProduct & ", " & _
                        Sale_OrderDetail_Info.enumProductSet.CurrencyInput

        'Get ProductGroup
        sqlSelect = "Select pl.ProductLevelID, pg.ProductGroupID, pg.ProductGroupCode, pg.ProductGroupName, pg.ProductGroupOrdering From (Select pl.ProductLevelID, pl2.ProductLevelID as MasterShopID " & _
                      "      From ProductLevel pl, ProductLevel pl2 Where pl.IsShop = 1 AND pl.MasterShopLink = pl2.MasterShop AND pl.MasterShopLink <> 0 " & _
                      "      UNION " & _
                      "     Select ProductLevelID, ProductLevelID as MasterShopID From ProductLevel Where IsShop = 1 AND MasterShop = 0 AND MasterShopLink = 0) pl, " & _
                      " ProductGroup pg Where pl.MasterShopID = pg.ProductLevelID "

        ' Distinct is needed because the join to Products repeats a group once per product. The
        ' join also leaves out groups with no qualifying product, and no date filter applies here.
        sqlSelect = "Select Distinct 0 as ProductLevelID, pg.ProductGroupID, pg.ProductGroupCode, pg.ProductGroupName, pg.ProductGroupOrdering " & _
                      "From ProductGroup pg, ProductDept pd, Products p Where pg.ProductGroupID = pd.ProductGroupID AND pd.ProductDeptID = p.ProductDeptID AND " & _
                      "p.ProductSet NOT IN (" & sqlStrDef1 & ") "

        dtProductGroup = dbUtil.List(sqlSelect, objCnn)

        'Get ProductDept
        sqlSelect = "Select pl.ProductLevelID, pg.ProductGroupID, pd.ProductDeptID, pd.ProductDeptCode, pd.ProductDeptName, pd.ProductDeptOrdering From (Select pl.ProductLevelID, pl2.ProductLevelID as MasterShopID " & _
                      "      From ProductLevel pl, ProductLevel pl2 Where pl.IsShop = 1 AND pl.MasterShopLink = pl2.MasterShop AND pl.MasterShopLink <> 0 " & _
                      "      UNION " & _
                      "     Select ProductLevelID, ProductLevelID as MasterShopID From ProductLevel Where IsShop = 1 AND MasterShop = 0 AND MasterShopLink = 0) pl, " & _
                      " ProductGroup pg, ProductDept pd Where pl.MasterShopID = pg.ProductLevelID AND pg.ProductGroupID = pd.ProductGroupID "

        ' Same rule for departments: one row per department that has at least one product outside
        ' the excluded sets, with its parent ProductGroupID.
        sqlSelect = "Select Distinct 0 as ProductLevelID, pg.ProductGroupID, pd.ProductDeptID, pd.ProductDeptCode, pd.ProductDeptName, pd.ProductDeptOrdering " & _
                    "From ProductGroup pg, ProductDept pd, Products p Where pg.ProductGroupID = pd.ProductGroupID AND pd.ProductDeptID = p.ProductDeptID AND " & _
                    "p.ProductSet NOT IN (" & sqlStrDef1 & ") "

        dtProductDept = dbUtil.List(sqlSelect, objCnn)

        'Get Product
        sqlSelect = "Select pl.ProductLevelID, pd.ProductDeptID, p.ProductID, p.ProductCode, p.ProductName, p.ProductOrdering From (Select pl.ProductLevelID, pl2.ProductLevelID as MasterShopID " & _
                          "      From ProductLevel pl, ProductLevel pl2 Where pl.IsShop = 1 AND pl.MasterShopLink = pl2.MasterShop AND pl.MasterShopLink <> 0 " & _
                          "      UNION " & _
                          "     Select ProductLevelID, ProductLevelID as MasterShopID From ProductLevel Where IsShop = 1 AND MasterShop = 0 AND MasterShopLink = 0) pl, " & _
                          " ProductGroup pg, ProductDept pd, Products p Where pl.MasterShopID = pg.ProductLevelID AND pg.ProductGroupID = pd.ProductGroupID AND " & _
                          "pd.ProductDeptID = p.ProductDeptID AND " & _
                          " p.UpdateDate >= " & startDate & " AND p.UpdateDate <= " & endDate & " "

        ' Only products whose UpdateDate falls in the inclusive startDate..endDate range are
        ' returned, while groups and departments are not date-filtered. The dates must arrive as
        ' SQL literals.
        sqlSelect = "Select 0 as ProductLevelID, pd.ProductDeptID, p.ProductID, p.ProductCode, p.ProductName, p.ProductOrdering " & _
                    "From ProductGroup pg, ProductDept pd, Products p " & _
                    "Where pg.ProductGroupID = pd.ProductGroupID AND pd.ProductDeptID = p.ProductDeptID AND " & _
                    " p.UpdateDate >= " & startDate & " AND p.UpdateDate <= " & endDate & " AND " & _
                     "p.ProductSet NOT IN (" & sqlStrDef1 & ") "

        GetDashBoardProductMaster = dbUtil.List(sqlSelect, objCnn)
    End Function

    ''' <summary>
    ''' Returns every PayType row with a ProductLevelID column fixed at 0, ordered by
    ''' PayTypeOrdering then DisplayName, on the given connection without a transaction.
    ''' </summary>
    Public Shared Function GetDashBoardPayType(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
        Dim sqlSelect As String

        sqlSelect = "Select pl.ProductLevelID, pt.* From ProductLevel pl, PayType pt Where pl.IsShop = 1 AND pl.ProductLevelID > 1 " & _
                    "Order By ProductLevelID, PayTypeOrdering, DisplayName "

        sqlSelect = "Select 0 as ProductLevelID, pt.* From PayType pt " & _
                    "Order By PayTypeOrdering, DisplayName "

        GetDashBoardPayType = dbUtil.List(sqlSelect, objCnn)
    End Function

    ''' <summary>
    ''' Returns all PromotionPriceGroup rows ordered by PromotionPriceName, and fills
    ''' dtVoucherDetail with all VoucherDetail rows ordered by VoucherTypeName. Both carry
    ''' ProductLevelID 0 like the other master lists.
    ''' </summary>
    Public Shared Function GetDashBoardPromotionAndVoucherInfo(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection,
                                                               ByRef dtVoucherDetail As DataTable) As DataTable
        Dim sqlSelect As String

        sqlSelect = "Select pl.ProductLevelID, vd.* From ProductLevel pl, VoucherDetail vd Where pl.IsShop = 1 AND pl.ProductLevelID > 1 " & _
                    "Order By ProductLevelID, VoucherTypeName "

        sqlSelect = "Select 0 as ProductLevelID, vd.* From VoucherDetail vd " & _
                    "Order By VoucherTypeName "

        dtVoucherDetail = dbUtil.List(sqlSelect, objCnn)

        sqlSelect = "Select pl.ProductLevelID, pg.* From ProductLevel pl, PromotionPriceGroup pg Where pl.IsShop = 1 AND pl.ProductLevelID > 1 " & _
                    "Order By ProductLevelID, PromotionPriceName "

        sqlSelect = "Select 0 as ProductLevelID, pg.* From PromotionPriceGroup pg " & _
                    "Order By PromotionPriceName "

        GetDashBoardPromotionAndVoucherInfo = dbUtil.List(sqlSelect, objCnn)
    End Function

#End Region

#Region "Update Main Dashboard DB"

    ''' <summary>
    ''' Lists ProductLevel rows with IsShop = 1, ProductLevelID above 1 and MasterShop = 0, ordered
    ''' by ID then name. Each row gets an added RegionID column fixed at 0.
    ''' </summary>
    Public Shared Function GetDashBoardShopInfo(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
        Dim sqlSelect As String

        sqlSelect = "Select pl.*, 0 as RegionID From ProductLevel pl Where IsShop = 1 AND ProductLevelID > 1 AND " & _
                    " MasterShop = 0 " & _
                    " Order By ProductLevelID, ProductLevelName  "
        GetDashBoardShopInfo = dbUtil.List(sqlSelect, objCnn)
    End Function

    ''' <summary>
    ''' Reads every row of DB_ShopInfo through objCenterCnn, so the caller must hand in the center
    ''' database connection rather than a shop one.
    ''' </summary>
    Public Shared Function GetCurrentDashBoardDBShopInfo(ByVal dbUtil As POSControl.CDBUtil, ByVal objCenterCnn As MySqlConnection) As DataTable
        Dim sqlSelect As String

        sqlSelect = "Select * From DB_ShopInfo "
        GetCurrentDashBoardDBShopInfo = dbUtil.List(sqlSelect, objCenterCnn)
    End Function

    ''' <summary>
    ''' Deletes center rows whose deleteKeyName column matches any ID in groupOfID, a
    ''' comma-separated list inserted into IN (...) as given. The list must hold at least one value,
    ''' since MySQL rejects an empty IN (). Table and column names are inserted verbatim, and the
    ''' statement runs within objTrans.
    ''' </summary>
    Public Shared Function DeleteDashBoardMasterData(ByVal dbUtil As POSControl.CDBUtil, ByVal objCnn As MySqlConnection,
                                                     ByVal objTrans As MySqlTransaction,
                                                     ByVal deleteTableName As String,
                                                     ByVal deleteKeyName As String,
                                                     ByVal groupOfID As String) As Integer
        Dim sqlDel As String

        sqlDel = "Delete From " & deleteTableName & " Where " & deleteKeyName & " IN (" & groupOfID & ") "

        DeleteDashBoardMasterData = dbUtil.sqlExecute(sqlDel, objCnn, objTrans)
    End Function

#End Region

#End Region

End Class
