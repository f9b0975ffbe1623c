Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports pRoMiSeUtil.pRoMiSeUtil
Imports POSDBSQLFront.POSUtilSQL

Partial Public Class CalculateDataSQL
    ''' <summary>
    ''' CenterDB transaction header insert into Sale_OrderTransaction. It extends the export columns
    ''' with status note, void time and reason, session, shop code and name, and member fields. When
    ''' dtTransactionField has TransactionExemptVAT, the three exempt-VAT columns are added last.
    ''' groupOfAddOrder must hold parenthesised rows built by
    ''' StringForExportSale_OrderTransaction_CenterDB.
    ''' </summary>
    Public Shared Function AddDataForExportSale_OrderTransaction_CenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal dtTransactionField As DataTable, ByVal groupOfAddOrder As String) As Integer
        Dim addString1 As String = ""
        ' This check must agree with the IsFieldNameExist check in the row builder, so that each
        ' row's value count matches these columns.
        If HasFieldInDataTable(dtTransactionField, "TransactionExemptVAT") Then
            addString1 &= ", TransactionExemptVAT, TotalRetailPriceSCDExemptVAT, DiscountPriceSCDExemptVAT "
        End If

        ' Fifty fixed columns. ReceiptNo comes right after the IDs here, before the times, which
        ' is not the order used by the export table's insert.
        Dim strSQL As String = "INSERT INTO Sale_OrderTransaction(TransactionID, ComputerID, ReceiptNo, TransactionName, QueueName, " + _
                    "TransactionStatusID, TransactionStatusNote, OpenTime, PaidTime, VoidTime, VoidReason, " + _
                    "SaleMode, NoCustomer, TableID, TableName, ReferenceNo, " + _
                    "SessionID, CloseComputerID, VATPercent, ServiceChargePercent, ComputerRegisterNumber, " + _
                    "TotalRetailPrice, TotalRetailPriceBeforeVAT, TotalRetailPriceVAT, DiscountPrice, DiscountPriceBeforeVAT, " + _
                    "DiscountPriceVAT, OtherIncome, OtherIncomeBeforeVAT, OtherIncomeVAT, ServiceCharge, " + _
                    "ServiceChargeBeforeVAT, ServiceChargeVAT, ReceiptSalePrice, ReceiptSalePriceBeforeVAT, ReceiptSalePriceVAT, " + _
                    "TotalAmount, TransactionVAT, TransactionVATAble, SaleDate, ShopID, " + _
                    "ShopCode, ShopName, MemberID, MemberCode, MemberGroupCode, " + _
                    "MemberGroupName, MemberFirstName, MemberLastName, UpdateDate" + addString1 + ") VALUES " + groupOfAddOrder

        ' The statement runs inside objTrans; the result of dbUtil.sqlExecute is returned
        ' unchanged.
        Return dbUtil.sqlExecute(strSQL, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Row builder whose value order follows this insert's column order rather than the export
    ''' row's order. transExemptVAT is the parameter after transVATAble, but its value goes at the
    ''' end with the other two exempt amounts. Time, date and update values are inserted unquoted.
    ''' </summary>
    Public Shared Function StringForExportSale_OrderTransaction_CenterDB(ByVal dtTransactionField As DataTable, ByVal transID As Integer, ByVal transComID As Integer, ByVal receiptNo As String, ByVal transName As String, ByVal queueName As String, _
                ByVal transStatusID As Integer, ByVal transStatusNote As String, ByVal openTime As String, ByVal paidTime As String, ByVal voidTime As String, _
                ByVal voidReason As String, ByVal saleMode As Integer, ByVal noCustomer As Integer, ByVal tableID As Integer, ByVal tableName As String, _
                ByVal referenceNo As String, ByVal sessionID As Integer, ByVal closeComputerID As Integer, ByVal vatPercent As Decimal, ByVal serviceChargePercent As Decimal, ByVal computerRegisterNo As String, _
                ByVal totalRetailPrice As Decimal, ByVal totalRetailPriceBeforeVAT As Decimal, ByVal totalRetailPriceVAT As Decimal, ByVal totalRetailPriceExemptVAT As Decimal, ByVal discountPrice As Decimal, _
                ByVal discountPriceBeforeVAT As Decimal, ByVal discountPriceVAT As Decimal, ByVal discountPriceExemptVAT As Decimal, ByVal otherIncome As Decimal, ByVal otherIncomeBeforeVAT As Decimal, _
                ByVal otherIncomeVAT As Decimal, ByVal serviceCharge As Decimal, ByVal serviceChargeBeforeVAT As Decimal, ByVal serviceChargeVAT As Decimal, ByVal receiptSalePrice As Decimal, _
                ByVal receiptSalePriceBeforeVAT As Decimal, ByVal receiptSalePriceVAT As Decimal, ByVal totalAmount As Decimal, ByVal transVAT As Decimal, ByVal transVATAble As Decimal, _
                ByVal transExemptVAT As Decimal, ByVal saleDate As String, ByVal shopID As Integer, ByVal shopCode As String, ByVal shopName As String, ByVal memberID As Integer, _
                ByVal memberCode As String, ByVal memberGroupCode As String, ByVal memberGroupName As String, ByVal memberFirstName As String, ByVal memberLastName As String, ByVal updateDate As String) As String

        Dim addString1 As String = ""
        ' IsFieldNameExist comes from the POSUtilSQL import. Its answer must match
        ' HasFieldInDataTable in the insert, or the three extra values no longer line up with
        ' columns.
        If IsFieldNameExist(dtTransactionField, "TransactionExemptVAT") Then
            addString1 &= ", " & Str(transExemptVAT) & ", " & Str(totalRetailPriceExemptVAT) & ", " & Str(discountPriceExemptVAT) & " "
        End If

        ' Text values pass through ReplaceSuitableStringForSQL and are quoted, so an empty member
        ' name becomes ''. sessionID and memberID are plain integers; percentages and amounts use
        ' Str's period separator.
        Dim strSQL As String = transID & ", " & transComID & ", '" & ReplaceSuitableStringForSQL(receiptNo) & "', '" & ReplaceSuitableStringForSQL(transName) & "', '" & ReplaceSuitableStringForSQL(queueName) & "', " & _
                               transStatusID & ", '" & ReplaceSuitableStringForSQL(transStatusNote) & "', " & openTime & ", " & paidTime & ", " & _
                               voidTime & ", '" & ReplaceSuitableStringForSQL(voidReason) & "', " & saleMode & ", " & noCustomer & ", " & tableID & ", '" & ReplaceSuitableStringForSQL(tableName) & "', '" & _
                               ReplaceSuitableStringForSQL(referenceNo) & "', " & sessionID & ", " & closeComputerID & ", " & _
                               Str(vatPercent) & ", " & Str(serviceChargePercent) & ", '" & ReplaceSuitableStringForSQL(computerRegisterNo) & "', " & _
                               Str(totalRetailPrice) & ", " & Str(totalRetailPriceBeforeVAT) & ", " & Str(totalRetailPriceVAT) & ", " & _
                               Str(discountPrice) & ", " & Str(discountPriceBeforeVAT) & ", " & Str(discountPriceVAT) & ", " & _
                               Str(otherIncome) & ", " & Str(otherIncomeBeforeVAT) & ", " & Str(otherIncomeVAT) & ", " & _
                               Str(serviceCharge) & ", " & Str(serviceChargeBeforeVAT) & ", " & Str(serviceChargeVAT) & ", " & _
                               Str(receiptSalePrice) & ", " & Str(receiptSalePriceBeforeVAT) & ", " & Str(receiptSalePriceVAT) & ", " & _
                               Str(totalAmount) & ", " & Str(transVAT) & ", " & Str(transVATAble) & ", " & _
                               saleDate & ", " & shopID & ", '" & ReplaceSuitableStringForSQL(shopCode) & "', '" & ReplaceSuitableStringForSQL(shopName) & "', " & memberID & ", '" & _
                               ReplaceSuitableStringForSQL(memberCode) & "', '" & ReplaceSuitableStringForSQL(memberGroupCode) & "', '" & ReplaceSuitableStringForSQL(memberGroupName) & "', '" & _
                               ReplaceSuitableStringForSQL(memberFirstName) & "', '" & ReplaceSuitableStringForSQL(memberLastName) & "', " & _
                               updateDate & addString1 & " "

        ' The result is a bare value list; the caller must supply the parentheses and commas
        ' between rows.
        Return strSQL
    End Function

    ''' <summary>
    ''' Reads every payment line of one transaction (TransactionID plus ComputerID), ordered by
    ''' PayDetailID, from either the front or the regular pay detail table. Both branches return the
    ''' same column names, so callers can read either result the same way. PayPriceLeft and
    ''' PayPriceVATLeft start as copies of Amount and PaymentVAT.
    ''' </summary>
    Public Shared Function GetPayDetailForCalculateData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isFrontTable As Boolean, ByVal forCenterDB As Boolean) As DataTable
        Dim payDetailTableName As String

        If isFrontTable Then
            ' The trailing space after the alias is needed because the non-CenterDB query appends
            ' "Where" directly after the table name.
            payDetailTableName = "PayDetailFront pd "
        Else
            payDetailTableName = "PayDetail pd "
        End If

        Dim strSQL As String
        If Not forCenterDB Then
            ' The name columns are constant empty strings here because no lookup tables are
            ' joined. Every pay line of the transaction is returned.
            strSQL = "Select pd.PayDetailID, pd.PayTypeID, pd.Amount as PayPrice, pd.SmartCardType, pd.CreditCardType as CreditCardTypeID, '' as CreditCardType, " & _
                        " pd.CreditCardNo, '' as BankName, pd.PaidByName, pd.Amount as PayPriceLeft, pd.IsCalculateVAT, " & _
                        " pd.PaymentVAT as PayPriceVATLeft, '' as PayTypeName, " & _
                        " pd.SmartCardType as OriginalPayTypeID, '' as OriginalPayTypeName From " & payDetailTableName & _
                        "Where pd.TransactionID = " & transID & " AND pd.ComputerID = " & transComID & _
                        " Order By pd.PayDetailID "
        Else
            ' The INNER JOIN to PayType drops any pay line whose PayTypeID has no PayType row,
            ' which the non-CenterDB query would still return. Card, bank and original pay type
            ' lookups are outer joins, so a missing match gives a null name. The pt2 join only
            ' applies when SmartCardType is non-zero, so OriginalPayTypeName is null when it is
            ' zero.
            strSQL = "Select pd.PayDetailID, pd.PayTypeID, pd.Amount as PayPrice, pd.SmartCardType, pd.CreditCardType as CreditCardTypeID, cc.CreditCardType, " & _
                        " pd.CreditCardNo, b.BankName, pd.PaidByName, pd.Amount as PayPriceLeft, pd.IsCalculateVAT, " & _
                        " pd.PaymentVAT as PayPriceVATLeft, pt.DisplayName as PayTypeName, " & _
                        " pd.SmartCardType as OriginalPayTypeID, pt2.DisplayName as OriginalPayTypeName " & _
                        " From " & payDetailTableName & _
                        " INNER JOIN PayType pt ON pd.PayTypeID = pt.TypeID " & _
                        " LEFT OUTER JOIN CreditCardType cc ON pd.CreditCardType = cc.CCTypeID " & _
                        " LEFT OUTER JOIN BankName b ON pd.BankName = b.BankNameID " & _
                        " LEFT OUTER JOIN PayType pt2 ON pd.SmartCardType = pt2.TypeID AND pd.SmartCardType <> 0" & _
                        " Where pd.TransactionID = " & transID & " AND pd.ComputerID = " & transComID & _
                        " Order By pd.PayDetailID "
        End If

        Return dbUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Lists closed transactions (ReceiptID not zero) whose status is in the status list,
    ''' optionally limited to one shop and a SaleDate range, ordered by shop and then paid time. The
    ''' CenterDB form adds shop code and name plus member data. Both forms drop a transaction that
    ''' lacks a ProductLevel row for its shop or a ComputerName row for its closing computer.
    ''' </summary>
    Public Shared Function GetAllTransactionForCalculateData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer, ByVal startDate As String, ByVal endDate As String, ByVal forCenterDB As Boolean) As DataTable
        Dim addString1 As String = ""
        ' An empty startDate or endDate drops that bound, and both empty means no date filter.
        ' Non-empty values are concatenated unquoted, so they must be SQL literals. Example: with
        ' startDate empty and endDate given, only the SaleDate <= condition is added.
        If startDate <> "" Then
            addString1 &= " AND ot.SaleDate >= " & startDate
        End If
        If endDate <> "" Then
            addString1 &= " AND ot.SaleDate <= " & endDate
        End If

        Dim addString2 As String
        ' A shopID of -1 means all shops. Any other value, for example 5, adds " AND ot.ShopID = 5
        ' " after the ReceiptID condition.
        If shopID = -1 Then
            addString2 = " "
        Else
            addString2 = " AND ot.ShopID = " & shopID & " "
        End If

        ' The IN list is the five RecTransStatus members named here plus the literal 13, joined
        ' with ", ".
        Dim varTransStatusList As String = RecTransStatus.Save & ", " & RecTransStatus.Void & ", " & _
                                           RecTransStatus.CloseCheckAndVoid & ", " & RecTransStatus.Other & ", " & _
                                           RecTransStatus.VoidOther & ", " & 13
        Dim strSQL As String
        If Not forCenterDB Then
            ' The DocumentType join uses LangID 1. When DocType is 8 it takes the row for the
            ' closing computer with ShopID 0; otherwise it takes the shop's row with ComputerID 0.
            ' If none match, DocumentTypeHeader is null. TableName is null when there is no
            ' TableNo row.
            strSQL = "Select ot.*, pl.ServiceChargeType, pl.ServiceCharge, pl.IsServiceChargeIncludeVAT, c.RegistrationNumber as ComputerRegisterNumber, " & _
                        " dt.DocumentTypeHeader, t.TableName " & _
                        "From OrderTransaction ot INNER JOIN ProductLevel pl ON ot.ShopID = pl.ProductLevelID " & _
                        " INNER JOIN ComputerName c ON ot.CloseComputerID = c.ComputerID " & _
                        " LEFT OUTER JOIN DocumentType dt ON ot.DocType = dt.DocumentTypeID AND dt.LangID = 1 AND " & _
                        " ((dt.ComputerID = ot.CloseComputerID AND dt.ShopID = 0 AND ot.DocType = 8) OR (dt.ComputerID = 0 AND dt.ShopID = ot.ShopID AND ot.DocType <> 8)) " & _
                        " LEFT OUTER JOIN TableNo t ON ot.TableID = t.TableID " & _
                        "Where ot.ReceiptID <> 0 " & addString2 & " AND " & _
                        " TransactionStatusID IN (" & varTransStatusList & ") " & addString1 & _
                        "Order By ot.ShopID, ot.PaidTime "
        Else
            ' Members are joined only when MemberDiscountID is non-zero, so for a transaction
            ' without a member all member and member group columns are null. MemberGroup is
            ' reached through the member row.
            strSQL = "Select ot.*, pl.ServiceChargeType, pl.ServiceCharge, pl.IsServiceChargeIncludeVAT, c.RegistrationNumber as ComputerRegisterNumber, " & _
                        " dt.DocumentTypeHeader, t.TableName, " & _
                        " pl.ProductLevelCode, pl.ProductLevelName, m.MemberCode, m.MemberFirstName, m.MemberLastName, mg.MemberGroupID, " & _
                        " mg.MemberGroupCode, mg.MemberGroupName " & _
                        "From OrderTransaction ot INNER JOIN ProductLevel pl ON ot.ShopID = pl.ProductLevelID " & _
                        " INNER JOIN ComputerName c ON ot.CloseComputerID = c.ComputerID " & _
                        " LEFT OUTER JOIN DocumentType dt ON ot.DocType = dt.DocumentTypeID AND dt.LangID = 1 AND " & _
                        " ((dt.ComputerID = ot.CloseComputerID AND dt.ShopID = 0 AND ot.DocType = 8) OR (dt.ComputerID = 0 AND dt.ShopID = ot.ShopID AND ot.DocType <> 8)) " & _
                        " LEFT OUTER JOIN TableNo t ON ot.TableID = t.TableID " & _
                        " LEFT OUTER JOIN Members m ON ot.MemberDiscountID = m.MemberID AND ot.MemberDiscountID <> 0 " & _
                        " LEFT OUTER JOIN MemberGroup mg ON m.MemberGroupID = mg.MemberGroupID " & _
                        "Where ot.ReceiptID <> 0 " & addString2 & " AND " & _
                        " TransactionStatusID IN (" & varTransStatusList & ") " & addString1 & _
                        "Order By ot.ShopID, ot.PaidTime "
        End If

        Return dbUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Same selection as GetAllTransactionForCalculateData, but the shops and dates come from
    ''' ReportSummaryForReCreateSummary rows with the given ReCreateKey and ReportTypeID 19, joined
    ''' on ShopID and SaleDate. A transaction appears once for each matching summary row. Results
    ''' are ordered by PaidTime only, so transactions from different shops interleave.
    ''' </summary>
    Public Shared Function GetAllTransactionForCalculateDataFromReportKey(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal reportKey As String, ByVal forCenterDB As Boolean) As DataTable
        Dim varTransStatusList As String = RecTransStatus.Save & ", " & RecTransStatus.Void & ", " & _
                                           RecTransStatus.CloseCheckAndVoid & ", " & RecTransStatus.Other & ", " & _
                                           RecTransStatus.VoidOther & ", " & 13

        Dim strSQL As String
        If Not forCenterDB Then
            ' reportKey is passed through ReplaceSuitableStringForSQL and quoted, unlike the date
            ' parameters of the range query.
            strSQL = "Select ot.*, pl.ServiceChargeType, pl.ServiceCharge, pl.IsServiceChargeIncludeVAT, c.RegistrationNumber as ComputerRegisterNumber, " & _
                        " dt.DocumentTypeHeader, t.TableName " & _
                        "From OrderTransaction ot INNER JOIN ProductLevel pl ON ot.ShopID = pl.ProductLevelID " & _
                        " INNER JOIN ReportSummaryForReCreateSummary rc ON rc.ShopID = ot.ShopID AND rc.SaleDate = ot.SaleDate " & _
                        " INNER JOIN ComputerName c ON ot.CloseComputerID = c.ComputerID " & _
                        " LEFT OUTER JOIN DocumentType dt ON ot.DocType = dt.DocumentTypeID AND dt.LangID = 1 AND " & _
                        " ((dt.ComputerID = ot.CloseComputerID AND dt.ShopID = 0 AND ot.DocType = 8) OR (dt.ComputerID = 0 AND dt.ShopID = ot.ShopID AND ot.DocType <> 8)) " & _
                        " LEFT OUTER JOIN TableNo t ON ot.TableID = t.TableID " & _
                        "Where rc.ReCreateKey = '" & ReplaceSuitableStringForSQL(reportKey) & "' AND rc.ReportTypeID = 19 AND ot.ReceiptID <> 0 AND " & _
                        " TransactionStatusID IN (" & varTransStatusList & ") " & _
                        "Order By ot.PaidTime "
        Else
            strSQL = "Select ot.*, pl.ServiceChargeType, pl.ServiceCharge, pl.IsServiceChargeIncludeVAT, c.RegistrationNumber as ComputerRegisterNumber, " & _
                        " dt.DocumentTypeHeader, t.TableName, " & _
                        " pl.ProductLevelCode, pl.ProductLevelName, m.MemberCode, m.MemberFirstName, m.MemberLastName, mg.MemberGroupID, " & _
                        " mg.MemberGroupCode, mg.MemberGroupName " & _
                        "From OrderTransaction ot INNER JOIN ProductLevel pl ON ot.ShopID = pl.ProductLevelID " & _
                        " INNER JOIN ReportSummaryForReCreateSummary rc ON rc.ShopID = ot.ShopID AND rc.SaleDate = ot.SaleDate " & _
                        " INNER JOIN ComputerName c ON ot.CloseComputerID = c.ComputerID " & _
                        " LEFT OUTER JOIN DocumentType dt ON ot.DocType = dt.DocumentTypeID AND dt.LangID = 1 AND " & _
                        " ((dt.ComputerID = ot.CloseComputerID AND dt.ShopID = 0 AND ot.DocType = 8) OR (dt.ComputerID = 0 AND dt.ShopID = ot.ShopID AND ot.DocType <> 8)) " & _
                        " LEFT OUTER JOIN TableNo t ON ot.TableID = t.TableID " & _
                        " LEFT OUTER JOIN Members m ON ot.MemberDiscountID = m.MemberID AND ot.MemberDiscountID <> 0 " & _
                        " LEFT OUTER JOIN MemberGroup mg ON m.MemberGroupID = mg.MemberGroupID " & _
                        "Where rc.ReCreateKey = '" & ReplaceSuitableStringForSQL(reportKey) & "' AND rc.ReportTypeID = 19 AND ot.ReceiptID <> 0 AND " & _
                        " TransactionStatusID IN (" & varTransStatusList & ") " & _
                        "Order By ot.PaidTime "
        End If

        Return dbUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Reads one transaction header by TransactionID and ComputerID, from either the front or the
    ''' regular table. The non-CenterDB query LEFT joins ComputerName, so the row still comes back,
    ''' with a null ComputerRegisterNumber, when the closing computer is unknown; the CenterDB query
    ''' INNER joins and returns no row in that case. The result is an empty table when nothing
    ''' matches.
    ''' </summary>
    Public Shared Function GetTransactionForCalculateData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isFrontTable As Boolean, ByVal forCenterDB As Boolean) As DataTable
        Dim otTableName As String

        If isFrontTable Then
            otTableName = "OrderTransactionFront"
        Else
            otTableName = "OrderTransaction"
        End If

        Dim strSQL As String
        If Not forCenterDB Then
            strSQL = "Select ot.*, pl.ServiceChargeType, pl.ServiceCharge, pl.IsServiceChargeIncludeVAT, c.RegistrationNumber as ComputerRegisterNumber, " & _
                        " dt.DocumentTypeHeader, t.TableName From " & otTableName & " ot INNER JOIN ProductLevel pl ON ot.ShopID = pl.ProductLevelID " & _
                        " LEFT OUTER JOIN ComputerName c ON ot.CloseComputerID = c.ComputerID " & _
                        " LEFT OUTER JOIN DocumentType dt ON ot.DocType = dt.DocumentTypeID AND dt.LangID = 1 AND " & _
                        " ((dt.ComputerID = ot.CloseComputerID AND dt.ShopID = 0 AND ot.DocType = 8) OR (dt.ComputerID = 0 AND dt.ShopID = ot.ShopID AND ot.DocType <> 8)) " & _
                        " LEFT OUTER JOIN TableNo t ON ot.TableID = t.TableID " & _
                        "Where ot.TransactionID = " & transID & " AND ot.ComputerID = " & transComID
        Else
            strSQL = "Select ot.*, pl.ServiceChargeType, pl.ServiceCharge, pl.IsServiceChargeIncludeVAT, c.RegistrationNumber as ComputerRegisterNumber, " & _
                        " dt.DocumentTypeHeader, t.TableName, " & _
                        " pl.ProductLevelCode, pl.ProductLevelName, m.MemberCode, m.MemberFirstName, m.MemberLastName, mg.MemberGroupID, " & _
                        " mg.MemberGroupCode, mg.MemberGroupName " & _
                        "From " & otTableName & " ot INNER JOIN ProductLevel pl ON ot.ShopID = pl.ProductLevelID " & _
                        " INNER JOIN ComputerName c ON ot.CloseComputerID = c.ComputerID " & _
                        " LEFT OUTER JOIN DocumentType dt ON ot.DocType = dt.DocumentTypeID AND dt.LangID = 1 AND " & _
                        " ((dt.ComputerID = ot.CloseComputerID AND dt.ShopID = 0 AND ot.DocType = 8) OR (dt.ComputerID = 0 AND dt.ShopID = ot.ShopID AND ot.DocType <> 8)) " & _
                        " LEFT OUTER JOIN TableNo t ON ot.TableID = t.TableID " & _
                        " LEFT OUTER JOIN Members m ON ot.MemberDiscountID = m.MemberID AND ot.MemberDiscountID <> 0 " & _
                        " LEFT OUTER JOIN MemberGroup mg ON m.MemberGroupID = mg.MemberGroupID " & _
                        "Where ot.TransactionID = " & transID & " AND ot.ComputerID = " & transComID
        End If

        Return dbUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Sums one transaction's retail and sale prices per VATType, giving one row for each VAT type
    ''' present. Only lines with the four OrderStatus values listed are counted. The front path
    ''' reads the temporary price table keyed on OrderID; the other path reads OrderDiscountDetail
    ''' keyed on OrderDetailID.
    ''' </summary>
    Public Shared Function GetTransactionPriceByVATType(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isFrontTable As Boolean) As DataTable
        Dim orderDetailTableName, totalRetailPriceString, salePriceString, whereString As String

        If isFrontTable Then
            orderDetailTableName = "OrderDetailFront od, OrderDetailPriceCalculateTemp odd "
            ' For ProductSetType below zero the total price column is summed instead of the retail
            ' price column; the regular path does the same with TotalPrice and TotalRetailPrice.
            totalRetailPriceString = " IF (od.ProductSetType < 0, odd.FoodTotalPrice, odd.FoodRetailPrice) "
            salePriceString = " odd.CalculatePrice "
            whereString = " od.OrderDetailID = odd.OrderID "
        Else
            orderDetailTableName = "OrderDetail od, OrderDiscountDetail odd "
            totalRetailPriceString = " IF (od.ProductSetType < 0, odd.TotalPrice, odd.TotalRetailPrice) "
            salePriceString = " odd.SalePrice "
            whereString = " od.OrderDetailID = odd.OrderDetailID "
        End If

        Dim itemStatusListForCalculate As String = OrderStatus.NonActiveNormal & ", " & OrderStatus.Normal & ", " & OrderStatus.NonActivePromotion & ", " & OrderStatus.Promotion
        ' The comma join drops order lines with no matching price row. Example: two VATType A
        ' lines with sale prices 100 and 40 and one VATType B line with 25 give two rows: A with
        ' SalePrice 140 and B with 25.
        Dim strSQL As String = "Select od.VATType, Sum(" & totalRetailPriceString & ") as TotalRetailPrice, Sum(" & salePriceString & ") as SalePrice " & _
                               "From " & orderDetailTableName & _
                               " Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND od.OrderStatusID IN (" & itemStatusListForCalculate & ") AND " & _
                               " od.TransactionID = odd.TransactionID AND od.ComputerID = odd.ComputerID AND " & whereString & _
                               " Group By od.VATType "

        Return dbUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Records that a shop's sale date was exported at insertDateTime. Any earlier row for that
    ''' ProductLevelID and SaleDate is deleted first, so repeated calls leave one row. Both
    ''' statements run on objCnn without a transaction; the delete's result is discarded and the
    ''' insert's result is returned. saleDate and insertDateTime go in unquoted.
    ''' </summary>
    Public Shared Function InsertAutoExportSaleToCenterDBLog(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer, ByVal saleDate As String, ByVal insertDateTime As String) As Integer
        Dim strSQL As String = "Delete From Export_Sale_AutoExportToCenterDBLog" & _
        " Where ProductLevelID = " & shopID & " AND SaleDate = " & saleDate
        dbUtil.sqlExecute(strSQL, objCnn)

        strSQL = "Insert INTO Export_Sale_AutoExportToCenterDBLog(ProductLevelID, SaleDate, ExportDateTime) " & _
                 "VALUES(" & shopID & ", " & saleDate & ", " & insertDateTime & ") "

        Return dbUtil.sqlExecute(strSQL, objCnn)
    End Function

End Class
