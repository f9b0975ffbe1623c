Imports System.Data.OleDb
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports pRoMiSeUtil.pRoMiSeUtil
Imports System.Globalization.CultureInfo
Imports System.Xml.XPath

Partial Public Class CalculateDataSQL
#Region "Method schema ForExport Dashboard MasterData"

#Region "Export product information"

    ''' <summary>
    ''' A string to  add data for DB_ProductInfo of center DB
    ''' </summary>
    ''' <param name="productID"></param>
    ''' <param name="shopID"></param>
    ''' <param name="productCode"></param>
    ''' <param name="productName"></param>
    ''' <param name="productDeptID"></param>
    ''' <param name="ordering"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardMasterData_Product_ForCenterDB( _
           ByVal productID As Integer, _
           ByVal shopID As Integer, _
           ByVal productCode As String, _
           ByVal productName As String, _
           ByVal productDeptID As Integer, _
           ByVal ordering As Integer) As String

        Dim sqlValues As String
        ' This is one DB_ProductInfo row in the order productID, shopID, productCode, productName,
        ' productDeptID, ordering. The two text values pass through ReplaceSuitableStringForSQL
        ' and are wrapped in single quotes, while the numbers go in bare. No parentheses are
        ' added, so the caller wraps the row before grouping it.
        sqlValues = productID & ", " & _
                    shopID & ", " & _
                    "'" & ReplaceSuitableStringForSQL(productCode) & "', " & _
                    "'" & ReplaceSuitableStringForSQL(productName) & "', " & _
                    productDeptID & ", " & _
                    ordering & " "

        ' The returned text ends in a space and has no parentheses or trailing comma, so joining
        ' rows is left to the caller.
        Return sqlValues
    End Function

#End Region

#Region "Export promotion information"

    ''' <summary>
    ''' Add data for DB_PromotionInfo
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfPromotionData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardMasterData_Promotion_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                     ByVal objCnn As MySqlConnection, _
                                                                                     ByVal objTrans As MySqlTransaction, _
                                                                                     ByVal groupOfPromotionData As String) As Integer
        Dim sqlstring As String
        ' groupOfPromotionData is appended straight after VALUES, so it must already hold one or
        ' more rows, each in parentheses and joined by commas, such as "(1, 3, 'A', 'B', 1 ),(2,
        ' 3, 'C', 'D', 2 )". StringForExportDashBoardMasterData_Promotion_ForCenterDB returns rows
        ' without parentheses, so the caller adds them. An empty group leaves the statement ending
        ' in VALUES, which MySQL rejects, so only call this with at least one row.
        sqlstring = "INSERT INTO DB_PromotionInfo(PromotionID, ShopID, PromotionCode, PromotionName, Ordering) VALUES " & groupOfPromotionData

        ' The caller owns the connection and transaction. This method does not open, commit, roll
        ' back or close them, and it returns the result of sqlExecute unchanged.
        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_PromotionInfo of center DB
    ''' </summary>
    ''' <param name="promotionID"></param>
    ''' <param name="shopID"></param>
    ''' <param name="promotionCode"></param>
    ''' <param name="promotionName"></param>
    ''' <param name="ordering"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardMasterData_Promotion_ForCenterDB( _
           ByVal promotionID As Integer, _
           ByVal shopID As Integer, _
           ByVal promotionCode As String, _
           ByVal promotionName As String, _
           ByVal ordering As Integer) As String

        Dim sqlValues As String
        ' This row follows the column order of
        ' AddDataForExportDashBoardMasterData_Promotion_ForCenterDB: PromotionID, ShopID,
        ' PromotionCode, PromotionName, Ordering. The trailing space sits just before the closing
        ' parenthesis that the caller adds.
        sqlValues = promotionID & ", " & _
                    shopID & ", " & _
                    "'" & ReplaceSuitableStringForSQL(promotionCode) & "', " & _
                    "'" & ReplaceSuitableStringForSQL(promotionName) & "', " & _
                    ordering & " "

        Return sqlValues
    End Function

#End Region

#Region "Export voucher information"

    ''' <summary>
    ''' Add data for DB_VoucherInfo
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfVoucherInfoData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardMasterData_VoucherInfo_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfVoucherInfoData As String) As Integer
        Dim sqlstring As String
        ' groupOfVoucherInfoData must be one or more parenthesised, comma-joined rows. An empty
        ' string leaves a statement that ends at VALUES.
        sqlstring = "INSERT INTO DB_VoucherInfo(VoucherTypeID, ShopID, VoucherTypeCode, VoucherTypeName, Ordering) VALUES " & groupOfVoucherInfoData

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_voucherInfo of center DB
    ''' </summary>
    ''' <param name="voucherTypeID"></param>
    ''' <param name="shopID"></param>
    ''' <param name="voucherTypeCode"></param>
    ''' <param name="voucherTypeName"></param>
    ''' <param name="ordering"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardMasterData_VoucherInfo_ForCenterDB( _
           ByVal voucherTypeID As Integer, _
           ByVal shopID As Integer, _
           ByVal voucherTypeCode As String, _
           ByVal voucherTypeName As String, _
           ByVal ordering As Integer) As String

        Dim sqlValues As String
        ' This matches the DB_VoucherInfo column list by position, with code and name quoted and
        ' the IDs and ordering left bare.
        sqlValues = voucherTypeID & ", " & _
                    shopID & ", " & _
                    "'" & ReplaceSuitableStringForSQL(voucherTypeCode) & "', " & _
                    "'" & ReplaceSuitableStringForSQL(voucherTypeName) & "', " & _
                    ordering & " "

        Return sqlValues
    End Function

#End Region

#End Region

#Region "Method schema ForExport Dashboard SummaryData"

#Region "Export summary data by payment"

    ''' <summary>
    ''' Add data for DB_SaleByPayment
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSaleByPayment"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SaleByPayment_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSaleByPayment As String) As Integer
        Dim sqlstring As String
        ' The group goes in after VALUES as given, so each row from
        ' StringForExportDashBoardSummaryData_SaleByPayment_ForCenterDB needs the caller's
        ' parentheses. An empty group is not valid SQL.
        sqlstring = "INSERT INTO DB_SaleByPayment(ShopID, SaleDate, PayTypeID, TotalAmount, TotalBill) VALUES " & groupOfSaleByPayment

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_SaleByPayment table of center DB
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleDate"></param>
    ''' <param name="payTypeID"></param>
    ''' <param name="totalPayPrice"></param>
    ''' <param name="totalBill"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SaleByPayment_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleDate As String, _
           ByVal payTypeID As Integer, _
           ByVal totalPayPrice As Decimal, _
           ByVal totalBill As Integer) As String

        ' Decimals are turned into text through Str, which writes a period whatever the culture
        ' and a space before a positive number, so the row keeps its value count.
        Dim sqlValues As String
        ' saleDate is written without quotes, so the caller must pass it already as a quoted SQL
        ' literal or as an expression MySQL can evaluate. A bare date would be read as numbers and
        ' minus signs. Example row: shopID 3, payTypeID 2, totalPayPrice 150.75 and totalBill 4
        ' give "3, <saleDate>, 2,  150.75, 4 ".
        sqlValues = shopID & ", " & _
                    "" & saleDate & ", " & _
                    payTypeID & ", " & _
                    Str(totalPayPrice) & ", " & _
                    totalBill & " "

        Return sqlValues
    End Function

#End Region

#Region "Export summary data by product group"

    ''' <summary>
    ''' Add data for DB_SaleByProductGroup
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSaleByProductGroup"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SaleByProductGroup_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSaleByProductGroup As String) As Integer
        Dim sqlstring As String
        ' The rows must be parenthesised and comma-joined by the caller. An empty group is not
        ' valid SQL.
        sqlstring = "INSERT INTO DB_SaleByProductGroup(ShopID, SaleDate, ProductGroupID, TotalQty, TotalAmount) VALUES " & groupOfSaleByProductGroup

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_SaleByProductGroup table of center DB
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleDate"></param>
    ''' <param name="productGroupID"></param>
    ''' <param name="totalQty"></param>
    ''' <param name="totalPrice"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SaleByProductGroup_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleDate As String, _
           ByVal productGroupID As Integer, _
           ByVal totalQty As Decimal, _
           ByVal totalPrice As Decimal) As String

        Dim sqlValues As String
        ' Matched by position, totalQty fills TotalQty and totalPrice fills TotalAmount, so
        ' swapping these two arguments would swap the columns without any error. saleDate must
        ' arrive already quoted.
        sqlValues = shopID & ", " & _
                    "" & saleDate & ", " & _
                    productGroupID & ", " & _
                    Str(totalQty) & ", " & _
                    Str(totalPrice) & " "

        Return sqlValues
    End Function

#End Region

#Region "Export summary data by product dept"

    ''' <summary>
    ''' Add data for DB_SaleByProductDept
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSaleByProductDept"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SaleByProductDept_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSaleByProductDept As String) As Integer
        Dim sqlstring As String
        ' ProductGroupID follows ProductDeptID here, and each row must give them in that order.
        sqlstring = "INSERT INTO DB_SaleByProductDept(ShopID, SaleDate, ProductDeptID, ProductGroupID, TotalQty, TotalAmount) VALUES " & groupOfSaleByProductDept

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    '''A string to  add data for DB_SaleByProductDept table of center
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleDate"></param>
    ''' <param name="productDeptID"></param>
    ''' <param name="productGroupID"></param>
    ''' <param name="totalQty"></param>
    ''' <param name="totalPrice"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SaleByProductDept_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleDate As String, _
           ByVal productDeptID As Integer, _
           ByVal productGroupID As Integer, _
           ByVal totalQty As Decimal, _
           ByVal totalPrice As Decimal) As String

        Dim sqlValues As String
        ' Matched by position, totalPrice fills TotalAmount. saleDate is not quoted here, so the
        ' caller supplies the quotes.
        sqlValues = shopID & ", " & _
                    "" & saleDate & ", " & _
                    productDeptID & ", " & _
                    productGroupID & ", " & _
                    Str(totalQty) & ", " & _
                    Str(totalPrice) & " "

        Return sqlValues
    End Function

#End Region

#Region "Export summary data by product"

    ''' <summary>
    ''' Add data for DB_SaleByProductItem
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSaleByProduct"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SaleByProduct_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSaleByProduct As String) As Integer
        Dim sqlstring As String
        ' The rows must carry ProductItemID before ProductDeptID to match this column list.
        sqlstring = "INSERT INTO DB_SaleByProductItem(ShopID, SaleDate, ProductItemID, ProductDeptID, TotalQty, TotalAmount) VALUES " & groupOfSaleByProduct

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_SaleByProductItem table of center DB
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleDate"></param>
    ''' <param name="productID"></param>
    ''' <param name="productDeptID"></param>
    ''' <param name="totalQty"></param>
    ''' <param name="totalPrice"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SaleByProduct_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleDate As String, _
           ByVal productID As Integer, _
           ByVal productDeptID As Integer, _
           ByVal totalQty As Decimal, _
           ByVal totalPrice As Decimal) As String

        Dim sqlValues As String
        ' productID fills the ProductItemID column by position. totalPrice fills TotalAmount.
        sqlValues = shopID & ", " & _
                    "" & saleDate & ", " & _
                    productID & ", " & _
                    productDeptID & ", " & _
                    Str(totalQty) & ", " & _
                    Str(totalPrice) & " "

        Return sqlValues
    End Function

#End Region

#Region "Export summary data promotion by date"

    ''' <summary>
    ''' Add data for DB_SumPromotionByDate
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSummaryPromotion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SummaryPromotionByDate_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSummaryPromotion As String) As Integer
        Dim sqlstring As String
        ' Matched by position, the fourth value goes to TotalBill and the fifth to TotalAmount.
        sqlstring = "INSERT INTO DB_SumPromotionByDate(ShopID, SaleDate, PromotionID, TotalBill, TotalAmount) VALUES " & groupOfSummaryPromotion

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_SumPromotionByDate table of center DB
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleDate"></param>
    ''' <param name="promotionID"></param>
    ''' <param name="totalBill"></param>
    ''' <param name="totalDisocuntPrice"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SummaryPromotionByDate_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleDate As String, _
           ByVal promotionID As Integer, _
           ByVal totalBill As Decimal, _
           ByVal totalDisocuntPrice As Decimal) As String

        Dim sqlValues As String
        ' totalBill is a Decimal, so its scale carries into the text: 4.0 is written as "4.0".
        ' totalDisocuntPrice fills TotalAmount.
        sqlValues = shopID & ", " & _
                    "" & saleDate & ", " & _
                    promotionID & ", " & _
                    Str(totalBill) & ", " & _
                    Str(totalDisocuntPrice) & " "

        Return sqlValues
    End Function

#End Region

#Region "Export summary data promotion by month"

    ''' <summary>
    ''' Add data for DB_SumPromotionByMonth
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSummaryPromotion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SummaryPromotionByMonth_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSummaryPromotion As String) As Integer
        Dim sqlstring As String
        ' Monthly rows carry SaleYear and SaleMonth in place of SaleDate, so a daily row string
        ' put here would leave the columns one short.
        sqlstring = "INSERT INTO DB_SumPromotionByMonth(ShopID, SaleYear, SaleMonth, PromotionID, TotalBill, TotalAmount) VALUES " & groupOfSummaryPromotion

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_SumPromotionByMonth table of center DB
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleYear"></param>
    ''' <param name="saleMonth"></param>
    ''' <param name="promotionID"></param>
    ''' <param name="totalBill"></param>
    ''' <param name="totalDisocuntPrice"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SummaryPromotionByMonth_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleYear As Integer, ByVal saleMonth As Integer, _
           ByVal promotionID As Integer, _
           ByVal totalBill As Decimal, _
           ByVal totalDisocuntPrice As Decimal) As String

        Dim sqlValues As String
        ' saleYear and saleMonth are written as given, with no range check, so a month of 0 or 13
        ' reaches the database unchanged. totalDisocuntPrice fills TotalAmount.
        sqlValues = shopID & ", " & _
                    saleYear & ", " & saleMonth & ", " & _
                    promotionID & ", " & _
                    Str(totalBill) & ", " & _
                    Str(totalDisocuntPrice) & " "

        Return sqlValues
    End Function

#End Region

#Region "Export summary data voucher by date"

    ''' <summary>
    ''' Add data for DB_SumVoucherByDate
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSummaryVoucher"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SummaryVoucherByDate_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSummaryVoucher As String) As Integer
        Dim sqlstring As String
        ' The rows must be parenthesised and comma-joined by the caller. An empty group is not
        ' valid SQL.
        sqlstring = "INSERT INTO DB_SumVoucherByDate(ShopID, SaleDate, VoucherTypeID, TotalBill, TotalAmount) VALUES " & groupOfSummaryVoucher

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_SumVoucherByDate table of center DB
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleDate"></param>
    ''' <param name="voucherTypeID"></param>
    ''' <param name="totalBill"></param>
    ''' <param name="totalDisocuntPrice"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SummaryVoucherByDate_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleDate As String, _
           ByVal voucherTypeID As Integer, _
           ByVal totalBill As Decimal, _
           ByVal totalDisocuntPrice As Decimal) As String

        Dim sqlValues As String
        ' Matched by position, voucherTypeID goes to VoucherTypeID, totalBill goes to TotalBill,
        ' and totalDisocuntPrice goes to TotalAmount. saleDate must already be quoted.
        sqlValues = shopID & ", " & _
                    "" & saleDate & ", " & _
                    voucherTypeID & ", " & _
                    Str(totalBill) & ", " & _
                    Str(totalDisocuntPrice) & " "

        Return sqlValues
    End Function

#End Region

#Region "Export summary data voucher by month"

    ''' <summary>
    ''' Add data for DB_SumVoucherByMonth
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSummaryVoucher"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SummaryVoucherByMonth_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSummaryVoucher As String) As Integer
        Dim sqlstring As String
        ' Each row must carry SaleYear and SaleMonth in place of a date to match this column list.
        sqlstring = "INSERT INTO DB_SumVoucherByMonth(ShopID, SaleYear, SaleMonth, VoucherTypeID, TotalBill, TotalAmount) VALUES " & groupOfSummaryVoucher

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_SumVoucherByMonth table of center DB
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleYear"></param>
    ''' <param name="saleMonth"></param>
    ''' <param name="voucherTypeID"></param>
    ''' <param name="totalBill"></param>
    ''' <param name="totalDisocuntPrice"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SummaryVoucherByMonth_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleYear As Integer, ByVal saleMonth As Integer, _
           ByVal voucherTypeID As Integer, _
           ByVal totalBill As Decimal, _
           ByVal totalDisocuntPrice As Decimal) As String

        Dim sqlValues As String
        ' saleYear and saleMonth are bare integers with no range check. A Decimal totalBill keeps
        ' its scale in the text.
        sqlValues = shopID & ", " & _
                    saleYear & ", " & saleMonth & ", " & _
                    voucherTypeID & ", " & _
                    Str(totalBill) & ", " & _
                    Str(totalDisocuntPrice) & " "

        Return sqlValues
    End Function

#End Region

#Region "Export summary data sale"

#Region "Export summary data sale by date"

    ''' <summary>
    ''' Add data for DB_SumSaleByDate
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSummarySale"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SummarySaleByDate_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSummarySale As String) As Integer
        Dim sqlstring As String
        ' This list has 13 columns, and each row from
        ' StringForExportDashBoardSummaryData_SummarySaleByDate_ForCenterDB must supply exactly 13
        ' values in this order, or MySQL rejects the whole batch.
        sqlstring = "INSERT INTO DB_SumSaleByDate(ShopID, SaleDate, TotalRetailPrice, TotalRetailPriceVAT, TotalDiscountPrice, TotalDiscountPriceVAT,  TotalServiceCharge, TotalServiceChargeVAT, TotalReceiptSalePrice, TotalReceiptSalePriceVAT, TotalQty, TotalBill, TotalPax) VALUES " & groupOfSummarySale

        ' A single statement inserts every row in the group, so one malformed row makes the whole
        ' statement fail rather than only that row.
        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_SumSaleByDate table of center DB
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleDate"></param>
    ''' <param name="totalRetailPrice"></param>
    ''' <param name="totalRetailPriceVAT"></param>
    ''' <param name="totalDiscountPrice"></param>
    ''' <param name="totalDiscountPriceVAT"></param>
    ''' <param name="totalServiceCharge"></param>
    ''' <param name="totalServiceChargeVAT"></param>
    ''' <param name="totalReceiptSalePrice"></param>
    ''' <param name="totalReceiptSalePriceVAT"></param>
    ''' <param name="totalAmount"></param>
    ''' <param name="totalBill"></param>
    ''' <param name="totalPax"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SummarySaleByDate_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleDate As String, _
           ByVal totalRetailPrice As Decimal, _
           ByVal totalRetailPriceVAT As Decimal, _
           ByVal totalDiscountPrice As Decimal, _
           ByVal totalDiscountPriceVAT As Decimal, _
           ByVal totalServiceCharge As Decimal, _
           ByVal totalServiceChargeVAT As Decimal, _
           ByVal totalReceiptSalePrice As Decimal, _
           ByVal totalReceiptSalePriceVAT As Decimal, _
           ByVal totalAmount As Decimal, _
           ByVal totalBill As Integer, _
           ByVal totalPax As Integer) As String

        Dim sqlValues As String
        ' Values are matched to the INSERT column list by position. The eleventh value,
        ' totalAmount, fills the TotalQty column, and totalBill and totalPax come after it. This
        ' order must stay in step with the column list in
        ' AddDataForExportDashBoardSummaryData_SummarySaleByDate_ForCenterDB.
        sqlValues = shopID & ", " & _
                    "" & saleDate & ", " & _
                    Str(totalRetailPrice) & ", " & _
                    Str(totalRetailPriceVAT) & ", " & _
                    Str(totalDiscountPrice) & ", " & _
                    Str(totalDiscountPriceVAT) & ", " & _
                    Str(totalServiceCharge) & ", " & _
                    Str(totalServiceChargeVAT) & ", " & _
                    Str(totalReceiptSalePrice) & ", " & _
                    Str(totalReceiptSalePriceVAT) & ", " & _
                    Str(totalAmount) & ", " & _
                    totalBill & ", " & _
                    totalPax & " "

        Return sqlValues
    End Function

#End Region

#Region "Export summary data sale by month"

    ''' <summary>
    ''' Add data for DB_SumSaleByMonth
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSummarySale"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SummarySaleByMonth_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSummarySale As String) As Integer
        Dim sqlstring As String
        ' This list has 14 columns, SaleYear and SaleMonth included. Each row must supply 14
        ' values in this order.
        sqlstring = "INSERT INTO DB_SumSaleByMonth(ShopID, SaleYear, SaleMonth, TotalRetailPrice, TotalRetailPriceVAT, TotalDiscountPrice, TotalDiscountPriceVAT,  TotalServiceCharge, TotalServiceChargeVAT, TotalReceiptSalePrice, TotalReceiptSalePriceVAT, TotalQty, TotalBill, TotalPax) VALUES " & groupOfSummarySale

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_SumSaleByMonth table of center DB
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleYear"></param>
    ''' <param name="saleMonth"></param>
    ''' <param name="totalRetailPrice"></param>
    ''' <param name="totalRetailPriceVAT"></param>
    ''' <param name="totalDiscountPrice"></param>
    ''' <param name="totalDiscountPriceVAT"></param>
    ''' <param name="totalServiceCharge"></param>
    ''' <param name="totalServiceChargeVAT"></param>
    ''' <param name="totalReceiptSalePrice"></param>
    ''' <param name="totalReceiptSalePriceVAT"></param>
    ''' <param name="totalAmount"></param>
    ''' <param name="totalBill"></param>
    ''' <param name="totalPax"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SummarySaleByMonth_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleYear As Integer, ByVal saleMonth As Integer, _
           ByVal totalRetailPrice As Decimal, _
           ByVal totalRetailPriceVAT As Decimal, _
           ByVal totalDiscountPrice As Decimal, _
           ByVal totalDiscountPriceVAT As Decimal, _
           ByVal totalServiceCharge As Decimal, _
           ByVal totalServiceChargeVAT As Decimal, _
           ByVal totalReceiptSalePrice As Decimal, _
           ByVal totalReceiptSalePriceVAT As Decimal, _
           ByVal totalAmount As Decimal, _
           ByVal totalBill As Integer, _
           ByVal totalPax As Integer) As String

        Dim sqlValues As String
        ' Matched by position to DB_SumSaleByMonth, so saleYear and saleMonth take the place that
        ' SaleDate has in the daily row. totalAmount fills TotalQty here as well.
        sqlValues = shopID & ", " & _
                    saleYear & ", " & saleMonth & ", " & _
                    Str(totalRetailPrice) & ", " & _
                    Str(totalRetailPriceVAT) & ", " & _
                    Str(totalDiscountPrice) & ", " & _
                    Str(totalDiscountPriceVAT) & ", " & _
                    Str(totalServiceCharge) & ", " & _
                    Str(totalServiceChargeVAT) & ", " & _
                    Str(totalReceiptSalePrice) & ", " & _
                    Str(totalReceiptSalePriceVAT) & ", " & _
                    Str(totalAmount) & ", " & _
                    totalBill & ", " & _
                    totalPax & " "

        Return sqlValues
    End Function

#End Region

#Region "Export summary data sale by hour"

    ''' <summary>
    ''' Add data for DB_SumSaleByHour
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSummarySale"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SummarySaleByHour_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSummarySale As String) As Integer
        Dim sqlstring As String
        ' This list has 14 columns, SaleDate and SaleHour included. Each row must supply 14 values
        ' in this order.
        sqlstring = "INSERT INTO DB_SumSaleByHour(ShopID, SaleDate, SaleHour, TotalRetailPrice, TotalRetailPriceVAT, TotalDiscountPrice, TotalDiscountPriceVAT,  TotalServiceCharge, TotalServiceChargeVAT, TotalReceiptSalePrice, TotalReceiptSalePriceVAT, TotalQty, TotalBill, TotalPax) VALUES " & groupOfSummarySale

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_SumSaleByHour table of center DB
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleDate"></param>
    ''' <param name="saleHour"></param>
    ''' <param name="totalRetailPrice"></param>
    ''' <param name="totalRetailPriceVAT"></param>
    ''' <param name="totalDiscountPrice"></param>
    ''' <param name="totalDiscountPriceVAT"></param>
    ''' <param name="totalServiceCharge"></param>
    ''' <param name="totalServiceChargeVAT"></param>
    ''' <param name="totalReceiptSalePrice"></param>
    ''' <param name="totalReceiptSalePriceVAT"></param>
    ''' <param name="totalAmount"></param>
    ''' <param name="totalBill"></param>
    ''' <param name="totalPax"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SummarySaleByHour_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleDate As String, ByVal saleHour As Integer, _
           ByVal totalRetailPrice As Decimal, _
           ByVal totalRetailPriceVAT As Decimal, _
           ByVal totalDiscountPrice As Decimal, _
           ByVal totalDiscountPriceVAT As Decimal, _
           ByVal totalServiceCharge As Decimal, _
           ByVal totalServiceChargeVAT As Decimal, _
           ByVal totalReceiptSalePrice As Decimal, _
           ByVal totalReceiptSalePriceVAT As Decimal, _
           ByVal totalAmount As Decimal, _
           ByVal totalBill As Integer, _
           ByVal totalPax As Integer) As String

        Dim sqlValues As String
        ' saleDate and saleHour are two separate columns here. saleHour is written as given, with
        ' no check that it falls in 0 to 23. totalAmount still fills TotalQty by position.
        sqlValues = shopID & ", " & _
                    "" & saleDate & ", " & saleHour & ", " & _
                    Str(totalRetailPrice) & ", " & _
                    Str(totalRetailPriceVAT) & ", " & _
                    Str(totalDiscountPrice) & ", " & _
                    Str(totalDiscountPriceVAT) & ", " & _
                    Str(totalServiceCharge) & ", " & _
                    Str(totalServiceChargeVAT) & ", " & _
                    Str(totalReceiptSalePrice) & ", " & _
                    Str(totalReceiptSalePriceVAT) & ", " & _
                    Str(totalAmount) & ", " & _
                    totalBill & ", " & _
                    totalPax & " "

        Return sqlValues
    End Function

#End Region

#Region "Export summary data void sale by date"

    ''' <summary>
    ''' Add data for DB_SumVoidSaleByDate
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSummarySale"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SummaryVoidSaleByDate_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSummarySale As String) As Integer
        Dim sqlstring As String
        ' This list has the same 13 columns as DB_SumSaleByDate, and each row must supply them in
        ' this order.
        sqlstring = "INSERT INTO DB_SumVoidSaleByDate(ShopID, SaleDate, TotalRetailPrice, TotalRetailPriceVAT, TotalDiscountPrice, TotalDiscountPriceVAT,  TotalServiceCharge, TotalServiceChargeVAT, TotalReceiptSalePrice, TotalReceiptSalePriceVAT, TotalQty, TotalBill, TotalPax) VALUES " & groupOfSummarySale

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_SumVoidSaleByDate table of center DB
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleDate"></param>
    ''' <param name="totalRetailPrice"></param>
    ''' <param name="totalRetailPriceVAT"></param>
    ''' <param name="totalDiscountPrice"></param>
    ''' <param name="totalDiscountPriceVAT"></param>
    ''' <param name="totalServiceCharge"></param>
    ''' <param name="totalServiceChargeVAT"></param>
    ''' <param name="totalReceiptSalePrice"></param>
    ''' <param name="totalReceiptSalePriceVAT"></param>
    ''' <param name="totalAmount"></param>
    ''' <param name="totalBill"></param>
    ''' <param name="totalPax"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SummaryVoidSaleByDate_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleDate As String, _
           ByVal totalRetailPrice As Decimal, _
           ByVal totalRetailPriceVAT As Decimal, _
           ByVal totalDiscountPrice As Decimal, _
           ByVal totalDiscountPriceVAT As Decimal, _
           ByVal totalServiceCharge As Decimal, _
           ByVal totalServiceChargeVAT As Decimal, _
           ByVal totalReceiptSalePrice As Decimal, _
           ByVal totalReceiptSalePriceVAT As Decimal, _
           ByVal totalAmount As Decimal, _
           ByVal totalBill As Integer, _
           ByVal totalPax As Integer) As String

        Dim sqlValues As String
        ' This has the same 13-value layout as the daily sale row, with totalAmount in the
        ' TotalQty position. Keep both in step with the DB_SumVoidSaleByDate column list.
        sqlValues = shopID & ", " & _
                    "" & saleDate & ", " & _
                    Str(totalRetailPrice) & ", " & _
                    Str(totalRetailPriceVAT) & ", " & _
                    Str(totalDiscountPrice) & ", " & _
                    Str(totalDiscountPriceVAT) & ", " & _
                    Str(totalServiceCharge) & ", " & _
                    Str(totalServiceChargeVAT) & ", " & _
                    Str(totalReceiptSalePrice) & ", " & _
                    Str(totalReceiptSalePriceVAT) & ", " & _
                    Str(totalAmount) & ", " & _
                    totalBill & ", " & _
                    totalPax & " "

        Return sqlValues
    End Function

#End Region

#Region "Export summary data void sale by month"

    ''' <summary>
    ''' Add data for DB_SumVoidSaleByMonth
    ''' </summary>
    ''' <param name="dbUtil"></param>
    ''' <param name="objCnn"></param>
    ''' <param name="objTrans"></param>
    ''' <param name="groupOfSummarySale"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AddDataForExportDashBoardSummaryData_SummaryVoidSaleByMonth_ForCenterDB(ByVal dbUtil As CDBUtil, _
                                                                                ByVal objCnn As MySqlConnection, _
                                                                                ByVal objTrans As MySqlTransaction, _
                                                                                ByVal groupOfSummarySale As String) As Integer
        Dim sqlstring As String
        ' This list has the same 14 columns as DB_SumSaleByMonth, and each row must supply them in
        ' this order.
        sqlstring = "INSERT INTO DB_SumVoidSaleByMonth(ShopID, SaleYear, SaleMonth, TotalRetailPrice, TotalRetailPriceVAT, TotalDiscountPrice, TotalDiscountPriceVAT,  TotalServiceCharge, TotalServiceChargeVAT, TotalReceiptSalePrice, TotalReceiptSalePriceVAT, TotalQty, TotalBill, TotalPax) VALUES " & groupOfSummarySale

        Return dbUtil.sqlExecute(sqlstring, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' A string to  add data for DB_SumVoidSaleByMonth table of center DB
    ''' </summary>
    ''' <param name="shopID"></param>
    ''' <param name="saleYear"></param>
    ''' <param name="saleMonth"></param>
    ''' <param name="totalRetailPrice"></param>
    ''' <param name="totalRetailPriceVAT"></param>
    ''' <param name="totalDiscountPrice"></param>
    ''' <param name="totalDiscountPriceVAT"></param>
    ''' <param name="totalServiceCharge"></param>
    ''' <param name="totalServiceChargeVAT"></param>
    ''' <param name="totalReceiptSalePrice"></param>
    ''' <param name="totalReceiptSalePriceVAT"></param>
    ''' <param name="totalAmount"></param>
    ''' <param name="totalBill"></param>
    ''' <param name="totalPax"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringForExportDashBoardSummaryData_SummaryVoidSaleByMonth_ForCenterDB( _
           ByVal shopID As Integer, _
           ByVal saleYear As Integer, ByVal saleMonth As Integer, _
           ByVal totalRetailPrice As Decimal, _
           ByVal totalRetailPriceVAT As Decimal, _
           ByVal totalDiscountPrice As Decimal, _
           ByVal totalDiscountPriceVAT As Decimal, _
           ByVal totalServiceCharge As Decimal, _
           ByVal totalServiceChargeVAT As Decimal, _
           ByVal totalReceiptSalePrice As Decimal, _
           ByVal totalReceiptSalePriceVAT As Decimal, _
           ByVal totalAmount As Decimal, _
           ByVal totalBill As Integer, _
           ByVal totalPax As Integer) As String

        Dim sqlValues As String
        ' This has the same 14-value layout as the monthly sale row, with totalAmount in the
        ' TotalQty position. Keep it in step with the DB_SumVoidSaleByMonth column list.
        sqlValues = shopID & ", " & _
                    saleYear & ", " & saleMonth & ", " & _
                    Str(totalRetailPrice) & ", " & _
                    Str(totalRetailPriceVAT) & ", " & _
                    Str(totalDiscountPrice) & ", " & _
                    Str(totalDiscountPriceVAT) & ", " & _
                    Str(totalServiceCharge) & ", " & _
                    Str(totalServiceChargeVAT) & ", " & _
                    Str(totalReceiptSalePrice) & ", " & _
                    Str(totalReceiptSalePriceVAT) & ", " & _
                    Str(totalAmount) & ", " & _
                    totalBill & ", " & _
                    totalPax & " "

        Return sqlValues
    End Function

#End Region

#End Region

#End Region

End Class
