Imports POSMySQL
Imports MySql.Data.MySqlClient
Imports System.Data
Imports POSDBSQLFront
Imports pRoMiSeUtil
Imports POSMySQL.POSControl
Imports POSCalculateData
Imports POSTypeClass

Partial Public Class CalculateDataSQL
    ''' <summary>
    ''' Builds the value list for one promotion discount detail row, without the surrounding
    ''' parentheses. It carries the transaction and computer IDs, the order ID, the type, the price
    ''' group, the three discount amounts, the sale date and the shop. An exempt-VAT amount is added
    ''' only when the field table has DiscountPriceSCDExemptVAT. saleDate is concatenated without
    ''' quotes, so the caller must pass a complete SQL literal.
    ''' </summary>
    Public Shared Function StringForExportSale_PromotionDiscountDetail(ByVal dtPromoDetailField As DataTable, ByVal transID As Integer, _
                                                                       ByVal transComID As Integer, ByVal orderID As Integer, ByVal typeID As Integer, _
                                                                       ByVal priceGroupID As Integer, ByVal discountPrice As Decimal, _
                                                                       ByVal discountPriceBeforeVAT As Decimal, _
                                                                       ByVal discountPriceVAT As Decimal, ByVal discountPriceExemptVAT As Decimal, _
                                                                       ByVal saleDate As String, ByVal shopID As Integer) As String

        ' Stays empty unless the optional column exists, so by default the row ends right after
        ' shopID.
        Dim exemptVATField As String = ""

        If HasFieldInDataTable(dtPromoDetailField, "DiscountPriceSCDExemptVAT") Then
            ' The leading comma joins this value onto the list. Whatever column list receives the
            ' row must name the matching column in this same final position.
            exemptVATField &= ", " & Str(discountPriceExemptVAT) & " "
        End If

        ' Integers are converted by the & operator, while every Decimal goes through Str. Str
        ' always writes a period as the decimal separator, whatever the culture, and puts a
        ' leading space before non-negative values. Example: IDs 10, 2 and 7, type 1, group 3 and
        ' a price of 50.5 give "10, 2, 7, 1, 3,  50.5, ..." with a double space before the price.
        Return transID & ", " & transComID & ", " & orderID & ", " & _
               typeID & ", " & priceGroupID & ", " & Str(discountPrice) & ", " & _
                Str(discountPriceBeforeVAT) & ", " & Str(discountPriceVAT) & ", " & _
                saleDate & ", " & shopID & exemptVATField & " "

    End Function

    ''' <summary>
    ''' Inserts promotion detail rows built by StringForExportSale_PromotionDiscountDetail_CenterDB
    ''' into the table named by salePromotionDetailTableName, all in one statement. groupOfAddOrder
    ''' is appended after VALUES exactly as given, so it must already hold parenthesised,
    ''' comma-separated row tuples. The statement runs inside objTrans, and the result of
    ''' dbUtil.sqlExecute is returned.
    ''' </summary>
    Public Shared Function AddDataForExportSale_PromotionDiscountDetail_CenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, _
                                                                                 ByVal dtPromoDetailField As DataTable, _
                                                                   ByVal groupOfAddOrder As String, ByVal salePromotionDetailTableName As String) As Integer

        ' Collects the optional column names, each with its own leading comma.
        Dim sqlExecute As String = ""

        ' The optional columns are appended as UpdateDate first, then DiscountPriceSCDExemptVAT,
        ' the same order in which the row builder appends their values. Column count and value
        ' count agree only when the caller passes the same field table to both methods.
        If HasFieldInDataTable(dtPromoDetailField, "UpdateDate") Then
            sqlExecute &= ", UpdateDate "
        End If

        If HasFieldInDataTable(dtPromoDetailField, "DiscountPriceSCDExemptVAT") Then
            sqlExecute &= ", DiscountPriceSCDExemptVAT "
        End If

        ' The fixed part has eleven columns, matching the row builder's eleven leading values.
        ' PromotionID takes promoID and PromotionName takes the quoted promotion name.
        Dim sql As String = "INSERT INTO " & salePromotionDetailTableName & "(TransactionID, ComputerID, OrderDetailID, TypeID, PromotionID, " & _
                            " PromotionName, DiscountPrice, DiscountPriceBeforeVAT, DiscountPriceVAT, SaleDate, ShopID" & sqlExecute & ") " & _
                            "VALUES " & groupOfAddOrder

        Return dbUtil.sqlExecute(sql, objCnn, objTrans)

    End Function

    ''' <summary>
    ''' Row builder paired with AddDataForExportSale_PromotionDiscountDetail_CenterDB. Like
    ''' saleDate, updateDate is inserted unquoted and must already be a SQL literal. With both
    ''' optional fields present, the row ends "..., saleDate, shopID, updateDate, exemptVAT".
    ''' </summary>
    Public Shared Function StringForExportSale_PromotionDiscountDetail_CenterDB(ByVal dtPromoDetailField As DataTable, ByVal transID As Integer, _
                                                                       ByVal transComID As Integer, ByVal orderID As Integer, ByVal typeID As Integer, _
                                                                       ByVal promoID As Integer, _
                                             ByVal promoName As String, ByVal discountPrice As Decimal, _
                                             ByVal discountPriceBeforeVAT As Decimal, _
                                             ByVal discountPriceVAT As Decimal, ByVal discountPriceExemptVAT As Decimal, _
                                             ByVal saleDate As String, ByVal shopID As Integer, ByVal updateDate As String) As String

        ' Collects the optional values in the same order as the column names the insert method
        ' adds.
        Dim sqlExecute As String = ""

        If HasFieldInDataTable(dtPromoDetailField, "UpdateDate") Then
            sqlExecute &= ", " & updateDate & " "
        End If

        If HasFieldInDataTable(dtPromoDetailField, "DiscountPriceSCDExemptVAT") Then
            ' The exempt-VAT amount goes through Str like the other amounts, so it also gets a
            ' period separator and a leading space when non-negative.
            sqlExecute &= ", " & Str(discountPriceExemptVAT) & " "
        End If

        ' The promotion name is the only text value. It is passed through
        ' ReplaceSuitableStringForSQL and then wrapped in single quotes; an empty name comes out
        ' as ''.
        Return transID & ", " & transComID & ", " & orderID & ", " & _
               typeID & ", " & promoID & ", '" & ReplaceSuitableStringForSQL(promoName) & "', " & Str(discountPrice) & ", " & _
                Str(discountPriceBeforeVAT) & ", " & Str(discountPriceVAT) & ", " & _
                saleDate & ", " & shopID & sqlExecute & " "

    End Function

    ''' <summary>
    ''' Removes every row of one transaction, identified by the TransactionID and ComputerID pair,
    ''' from the table the caller names. Calling it before the matching insert means a transaction
    ''' exported again replaces its earlier rows rather than adding to them.
    ''' </summary>
    Public Shared Function DeleteExportSale_PaymentByOrderDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, _
                                                            ByVal transID As Integer, ByVal transComID As Integer, ByVal salePaymentByOrderTableName As String) As Integer

        ' The table name is concatenated as given, so it must be a literal table name supplied by
        ' the calling code.
        Dim sql As String = "Delete From " & salePaymentByOrderTableName & " Where TransactionID = " & transID & " AND ComputerID = " & transComID
        Return dbUtil.sqlExecute(sql, objCnn, objTrans)

    End Function


    ''' <summary>
    ''' Multi-row insert for the payment-by-order export table. It takes the same parenthesised
    ''' groupOfAddOrder as the other insert helpers and runs inside objTrans.
    ''' </summary>
    Public Shared Function AddDataForExportSale_PaymentByOrderDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, _
                                                                    ByVal groupOfAddOrder As String) As Integer

        ' Unlike the delete, the target table is fixed here. Its sixteen columns line up
        ' one-to-one with the values of StringForExportSale_PaymentByOrderDetail.
        Dim sql As String = "INSERT INTO Export_Sale_PaymentByOrderDetail(TransactionID, ComputerID, OrderDetailID, PayDetailID, ProductID, ProductName, " & _
                            "ProductSetType, PayTypeID, PayPrice, PayPriceBeforeVAT, PayPriceVAT, CreditCardType, CreditCardNo, " & _
                            "PaymentNote, SaleDate, ShopID) " & _
                            "VALUES " & groupOfAddOrder

        Return dbUtil.sqlExecute(sql, objCnn, objTrans)

    End Function

    ''' <summary>
    ''' Row builder for Export_Sale_PaymentByOrderDetail. Product name, card number and payment note
    ''' are the quoted text values. Here creditCardType is a number, whereas the CenterDB payment
    ''' detail row also stores a card type name as text. There are no optional columns, so no field
    ''' table is needed.
    ''' </summary>
    Public Shared Function StringForExportSale_PaymentByOrderDetail(ByVal transID As Integer, ByVal transComID As Integer, ByVal orderID As Integer, _
                                                           ByVal payDetailID As Integer, ByVal productID As Integer, ByVal productName As String, _
                                                           ByVal productSetType As Integer, ByVal payTypeID As Integer, _
                                                           ByVal payPrice As Decimal, ByVal payPriceBeforeVAT As Decimal, ByVal payPriceVAT As Decimal, _
                                                           ByVal creditCardType As Integer, _
                                                           ByVal creditCardNo As String, ByVal paymentNote As String, ByVal saleDate As String, ByVal shopID As Integer) As String

        ' All three price amounts go through Str; IDs, productSetType, payTypeID and
        ' creditCardType are plain integers.
        Return transID & ", " & transComID & ", " & orderID & ", " & payDetailID & ", " & productID & ", '" & ReplaceSuitableStringForSQL(productName) & "', " & _
               productSetType & ", " & payTypeID & ", " & Str(payPrice) & ", " & _
               Str(payPriceBeforeVAT) & ", " & Str(payPriceVAT) & ", " & creditCardType & ", '" & ReplaceSuitableStringForSQL(creditCardNo) & "', '" & ReplaceSuitableStringForSQL(paymentNote) & "', " & _
               saleDate & ", " & shopID & " "

    End Function

    ''' <summary>
    ''' CenterDB insert for payment-by-order rows. It adds ProductCode, Amount and SaleMode to the
    ''' export column set. When dtPayDetailField has UpdateDate, that column is appended at the very
    ''' end.
    ''' </summary>
    Public Shared Function AddDataForExportSale_PaymentByOrderDetail_CenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, _
                                                                         ByVal dtPayDetailField As DataTable, ByVal groupOfAddOrder As String) As Integer

        Dim sqlExtend As String = ""

        ' This check must give the same answer as the one in
        ' StringForExportSale_PaymentByOrderDetail_CenterDB, or each row carries one value more or
        ' fewer than the column list.
        If HasFieldInDataTable(dtPayDetailField, "UpdateDate") Then
            sqlExtend &= ", UpdateDate "
        End If

        ' Nineteen fixed columns: ProductCode sits between ProductID and ProductName, and Amount
        ' and SaleMode follow ProductSetType.
        Dim sql As String = "INSERT INTO Sale_PaymentByOrderDetail(TransactionID, ComputerID, OrderDetailID, PayDetailID, ProductID, ProductCode, " & _
                            "ProductName, ProductSetType, Amount, SaleMode, PayTypeID, PayPrice, PayPriceBeforeVAT, PayPriceVAT, CreditCardType, CreditCardNo, " & _
                            "PaymentNote, SaleDate, ShopID" & sqlExtend & ") " & _
                            "VALUES " & groupOfAddOrder

        Return dbUtil.sqlExecute(sql, objCnn, objTrans)

    End Function

    ''' <summary>
    ''' Row builder for the CenterDB payment-by-order insert. Amount is a Decimal, so it goes
    ''' through Str like the prices, while saleMode and the IDs are plain integers. updateDate is
    ''' appended only when the field table has UpdateDate, matching the column the insert adds.
    ''' </summary>
    Public Shared Function StringForExportSale_PaymentByOrderDetail_CenterDB(ByVal dtPayDetailField As DataTable, ByVal transID As Integer, ByVal transComID As Integer, ByVal orderID As Integer, _
                                                           ByVal payDetailID As Integer, ByVal productID As Integer, ByVal productCode As String, _
                                                           ByVal productName As String, _
                                                           ByVal productSetType As Integer, ByVal amount As Decimal, ByVal saleMode As Integer, ByVal payTypeID As Integer, _
                                                           ByVal payPrice As Decimal, ByVal payPriceBeforeVAT As Decimal, ByVal payPriceVAT As Decimal, _
                                                           ByVal creditCardType As Integer, _
                                                           ByVal creditCardNo As String, ByVal paymentNote As String, ByVal saleDate As String, ByVal shopID As Integer, ByVal updateDate As String) As String

        Dim sqlExtend As String = ""

        If HasFieldInDataTable(dtPayDetailField, "UpdateDate") Then
            sqlExtend &= ", " & updateDate & " "
        End If

        ' Product code, product name, card number and payment note are the four quoted text
        ' values, in column order.
        Return transID & ", " & transComID & ", " & orderID & ", " & payDetailID & ", " & productID & ", '" & ReplaceSuitableStringForSQL(productCode) & "', '" & ReplaceSuitableStringForSQL(productName) & "', " & _
            productSetType & ", " & Str(amount) & ", " & saleMode & ", " & payTypeID & ", " & Str(payPrice) & ", " & _
            Str(payPriceBeforeVAT) & ", " & Str(payPriceVAT) & ", " & creditCardType & ", '" & ReplaceSuitableStringForSQL(creditCardNo) & "', '" & ReplaceSuitableStringForSQL(paymentNote) & "', " & _
            saleDate & ", " & shopID & sqlExtend & " "

    End Function

    ''' <summary>
    ''' Same delete pattern as DeleteExportSale_PaymentByOrderDetail, applied to the payment detail
    ''' table the caller names.
    ''' </summary>
    Public Shared Function DeleteExportSale_PayDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, _
                                                      ByVal transID As Integer, ByVal transComID As Integer, ByVal salePaymentTableName As String) As Integer

        Dim sql As String = "Delete From " & salePaymentTableName & " Where TransactionID = " & transID & " AND ComputerID = " & transComID
        Return dbUtil.sqlExecute(sql, objCnn, objTrans)

    End Function


    Public Shared Function AddDataForExportSale_PayDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, _
                                                    ByVal groupOfAddOrder As String) As Integer

        ' Twelve columns at the transaction level, with no OrderDetailID. Each payment line is
        ' keyed by PayDetailID within its transaction.
        Dim sql As String = "INSERT INTO Export_Sale_PaymentDetail(TransactionID, ComputerID, PayDetailID, PayTypeID, PayPrice, PayPriceBeforeVAT, PayPriceVAT, " & _
                            "CreditCardType, CreditCardNo, " & _
                            "PaymentNote, SaleDate, ShopID) " & _
                            "VALUES " & groupOfAddOrder

        Return dbUtil.sqlExecute(sql, objCnn, objTrans)

    End Function

    ''' <summary>
    ''' Row builder for Export_Sale_PaymentDetail. The values follow the insert's column order
    ''' exactly and end with saleDate, an unquoted literal, and shopID.
    ''' </summary>
    Public Shared Function StringForExportSale_PaymentDetail(ByVal transID As Integer, ByVal transComID As Integer, _
                                           ByVal payDetailID As Integer, ByVal payTypeID As Integer, _
                                          ByVal payPrice As Decimal, ByVal payPriceBeforeVAT As Decimal, ByVal payPriceVAT As Decimal, _
                                                           ByVal creditCardType As Integer, _
                                           ByVal creditCardNo As String, ByVal paymentNote As String, ByVal saleDate As String, ByVal shopID As Integer) As String

        Return transID & ", " & transComID & ", " & payDetailID & ", " & _
                payTypeID & ", " & Str(payPrice) & ", " & _
                Str(payPriceBeforeVAT) & ", " & Str(payPriceVAT) & ", " & creditCardType & ", '" & ReplaceSuitableStringForSQL(creditCardNo) & "', '" & ReplaceSuitableStringForSQL(paymentNote) & "', " & _
                saleDate & ", " & shopID & " "

    End Function

    ''' <summary>
    ''' CenterDB payment insert. It adds the resolved pay type, card type, bank and original pay
    ''' type names plus the transaction status fields to the export set, with an optional UpdateDate
    ''' last.
    ''' </summary>
    Public Shared Function AddDataForExportSale_PayDetail_CenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, _
                                                        ByVal dtPayDetailField As DataTable, ByVal groupOfAddOrder As String) As Integer

        Dim sqlExtend As String = ""

        If HasFieldInDataTable(dtPayDetailField, "UpdateDate") Then
            sqlExtend &= ", UpdateDate "
        End If

        ' CreditCardTypeID takes the numeric card type and CreditCardType takes its name. There
        ' are nineteen fixed columns before the optional UpdateDate.
        Dim sql As String = "INSERT INTO Sale_PaymentDetail(TransactionID, ComputerID, PayDetailID, PayTypeID, PayTypeName, PayPrice, PayPriceBeforeVAT, " & _
                                "PayPriceVAT, CreditCardTypeID, CreditCardType, CreditCardNo, BankName, PaymentNote, OriginalPayTypeID, " & _
                                "OriginalPayTypeName, SaleDate, ShopID, TransactionStatusID, TransactionStatusNote" & sqlExtend & ") " & _
                                "VALUES " & groupOfAddOrder

        Return dbUtil.sqlExecute(sql, objCnn, objTrans)

    End Function

    ''' <summary>
    ''' Row builder for Sale_PaymentDetail. The text values payTypeName, creditCardType,
    ''' creditCardNo, bankName, paymentNote, originalPayTypeName and transStatusNote are each passed
    ''' through ReplaceSuitableStringForSQL and quoted. The numbers follow the insert's column
    ''' positions.
    ''' </summary>
    Public Shared Function StringForExportSale_PaymentDetail_CenterDB(ByVal dtPayDetailField As DataTable, ByVal transID As Integer, ByVal transComID As Integer, _
                                           ByVal payDetailID As Integer, ByVal payTypeID As Integer, ByVal payTypeName As String, _
                                          ByVal payPrice As Decimal, ByVal payPriceBeforeVAT As Decimal, ByVal payPriceVAT As Decimal, _
                                                           ByVal creditCardTypeID As Integer, ByVal creditCardType As String, _
                                           ByVal creditCardNo As String, ByVal bankName As String, ByVal paymentNote As String, ByVal originalPayTypeID As Integer, ByVal originalPayTypeName As String, ByVal saleDate As String, ByVal shopID As Integer, ByVal transStatus As Integer, ByVal transStatusNote As String, ByVal updateDate As String) As String

        ' Holds the optional UpdateDate value, which must sit after the transaction status note to
        ' match the insert.
        Dim sqlExtend As String = ""

        If HasFieldInDataTable(dtPayDetailField, "UpdateDate") Then
            sqlExtend &= ", " & updateDate & " "
        End If

        ' transStatusNote closes the fixed part. The optional UpdateDate value then follows after
        ' its own leading comma.
        Return transID & ", " & transComID & ", " & payDetailID & ", " & _
            payTypeID & ", '" & ReplaceSuitableStringForSQL(payTypeName) & "', " & Str(payPrice) & ", " & _
            Str(payPriceBeforeVAT) & ", " & Str(payPriceVAT) & ", " & creditCardTypeID & ", '" & ReplaceSuitableStringForSQL(creditCardType) & "', '" & ReplaceSuitableStringForSQL(creditCardNo) & "', '" & ReplaceSuitableStringForSQL(bankName) & "', '" & ReplaceSuitableStringForSQL(paymentNote) & "', " & _
            originalPayTypeID & ", '" & ReplaceSuitableStringForSQL(originalPayTypeName) & "', " & _
            saleDate & ", " & shopID & ", " & transStatus & ", '" & ReplaceSuitableStringForSQL(transStatusNote) & "' " & sqlExtend & " "

    End Function

    ''' <summary>
    ''' Same delete pattern, applied to the order transaction header table the caller names.
    ''' </summary>
    Public Shared Function DeleteExportSale_OrderTransaction(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, _
                                                        ByVal transID As Integer, ByVal transComID As Integer, ByVal saleTransactionTableName As String) As Integer

        Dim sql As String = "Delete From " & saleTransactionTableName & " Where TransactionID = " & transID & " AND ComputerID = " & transComID
        Return dbUtil.sqlExecute(sql, objCnn, objTrans)

    End Function


    ''' <summary>
    ''' Export insert for the transaction header. UpdateDate is always a column here, and the three
    ''' exempt-VAT columns are added together when dtTransactionField has TransactionExemptVAT.
    ''' </summary>
    Public Shared Function AddDataForExportSale_OrderTransaction(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, _
                                                                ByVal dtTransactionField As DataTable, _
                                                                ByVal groupOfAddOrder As String) As Integer

        Dim sqlExecute As String = ""

        If HasFieldInDataTable(dtTransactionField, "TransactionExemptVAT") Then
            ' One check governs three columns, so they are present or absent as a group. The row
            ' builder appends its three values in this same order.
            sqlExecute &= ", TransactionExemptVAT, TotalRetailPriceSCDExemptVAT, DiscountPriceSCDExemptVAT "
        End If

        ' Thirty-eight fixed columns, running from the IDs and times, through ReceiptNo, names,
        ' status and table data, to the amounts, SaleDate, ShopID and UpdateDate.
        Dim sql As String = "INSERT INTO Export_Sale_OrderTransaction(TransactionID, ComputerID, OpenTime, PaidTime, ReceiptNo, " & _
                            "TransactionName, QueueName, TransactionStatusID, SaleMode, NoCustomer, TableID, TableName, ReferenceNo, " & _
                            "CloseComputerID, VATPercent, ServiceChargePercent, ComputerRegisterNumber, TotalRetailPrice, " & _
                            "TotalRetailPriceBeforeVAT, TotalRetailPriceVAT, DiscountPrice, DiscountPriceBeforeVAT, DiscountPriceVAT, OtherIncome, " & _
                            "OtherIncomeBeforeVAT, OtherIncomeVAT, ServiceCharge, ServiceChargeBeforeVAT, ServiceChargeVAT, ReceiptSalePrice, " & _
                            "ReceiptSalePriceBeforeVAT, ReceiptSalePriceVAT, TotalAmount, TransactionVAT, " & _
                            "TransactionVATAble, SaleDate, ShopID, UpdateDate" & sqlExecute & ") " & _
                            "VALUES " & groupOfAddOrder

        Return dbUtil.sqlExecute(sql, objCnn, objTrans)

    End Function

    ''' <summary>
    ''' Row builder for Export_Sale_OrderTransaction. The three exempt amounts are accepted among
    ''' the other amounts but emitted only at the very end, and only when the field is present.
    ''' openTime, paidTime, saleDate and updateDate are inserted unquoted, so each must already be a
    ''' SQL literal.
    ''' </summary>
    Public Shared Function StringForExportSale_OrderTransaction(ByVal dtTransactionField As DataTable, ByVal transID As Integer, ByVal transComID As Integer, _
                                                                ByVal openTime As String, _
                                                                ByVal paidTime As String, _
                                                                ByVal receiptNo As String, ByVal transName As String, ByVal queueName As String, _
                                                                ByVal transStatusID As Integer, ByVal saleMode As Integer, _
                                                                ByVal noCustomer As Integer, ByVal tableID As Integer, ByVal tableName As String, _
                                                                ByVal referenceNo As String, ByVal closeComputerID As Integer, _
                                                                ByVal vatPercent As Decimal, ByVal serviceChargePercent As Decimal, _
                                                                ByVal computerRegisterNo As String, _
                                                                ByVal totalRetailPrice As Decimal, ByVal totalRetailPriceBeforeVAT As Decimal, _
                                                                ByVal totalRetailPriceVAT As Decimal, ByVal totalRetailPriceExemptVAT As Decimal, _
                                                                ByVal discountPrice As Decimal, ByVal discountPriceBeforeVAT As Decimal, _
                                                                ByVal discountPriceVAT As Decimal, ByVal discountPriceExemptVAT As Decimal, _
                                                                ByVal otherIncome As Decimal, _
                                                                ByVal otherIncomeBeforeVAT As Decimal, ByVal otherIncomeVAT As Decimal, _
                                                                ByVal serviceCharge As Decimal, _
                                                                ByVal serviceChargeBeforeVAT As Decimal, ByVal serviceChargeVAT As Decimal, _
                                                                ByVal receiptSalePrice As Decimal, ByVal receiptSalePriceBeforeVAT As Decimal, _
                                                                ByVal receiptSalePriceVAT As Decimal, _
                                                                ByVal totalAmount As Decimal, ByVal transExemptVAT As Decimal, ByVal transVAT As Decimal, ByVal transVATAble As Decimal, ByVal saleDate As String, ByVal shopID As Integer, ByVal updateDate As String) As String

        Dim exemptVATField As String = ""

        ' This uses POSUtilSQL.IsFieldNameExist while the insert uses HasFieldInDataTable. Both
        ' must report the same result for TransactionExemptVAT, or the row ends up three values
        ' longer or shorter than the column list.
        If POSUtilSQL.IsFieldNameExist(dtTransactionField, "TransactionExemptVAT") Then
            exemptVATField &= ", " & Str(transExemptVAT) & ", " & Str(totalRetailPriceExemptVAT) & ", " & Str(discountPriceExemptVAT) & " "
        End If

        ' The values run: IDs, the two times, quoted receipt number, name and queue, then status,
        ' sale mode, customers and table, then the percentages and register number. Next come the
        ' retail, discount, other income, service charge and receipt sale price groups of amount,
        ' before-VAT and VAT. The row ends with total amount, the VAT totals, date, shop and
        ' update date.
        Return transID & ", " & transComID & ", " & openTime & ", " & paidTime & ", '" & ReplaceSuitableStringForSQL(receiptNo) & "', '" & _
               ReplaceSuitableStringForSQL(transName) & "', '" & ReplaceSuitableStringForSQL(queueName) & "', " & transStatusID & ", " & saleMode & ", " & _
               noCustomer & ", " & tableID & ", '" & ReplaceSuitableStringForSQL(tableName) & "', '" & ReplaceSuitableStringForSQL(referenceNo) & "', " & closeComputerID & ", " & Str(vatPercent) & ", " & _
               Str(serviceChargePercent) & ", '" & ReplaceSuitableStringForSQL(computerRegisterNo) & "', " & Str(totalRetailPrice) & ", " & Str(totalRetailPriceBeforeVAT) & ", " & _
               Str(totalRetailPriceVAT) & ", " & Str(discountPrice) & ", " & Str(discountPriceBeforeVAT) & ", " & Str(discountPriceVAT) & ", " & Str(otherIncome) & ", " & _
               Str(otherIncomeBeforeVAT) & ", " & Str(otherIncomeVAT) & ", " & Str(serviceCharge) & ", " & Str(serviceChargeBeforeVAT) & ", " & Str(serviceChargeVAT) & ", " & Str(receiptSalePrice) & ", " & _
               Str(receiptSalePriceBeforeVAT) & ", " & Str(receiptSalePriceVAT) & ", " & Str(totalAmount) & ", " & Str(transVAT) & ", " & Str(transVATAble) & ", " & _
               saleDate & ", " & shopID & ", " & updateDate & exemptVATField & " "

    End Function

End Class
