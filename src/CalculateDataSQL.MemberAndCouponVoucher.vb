' Builds MySQL statements for exporting member details, reward points, coupon/voucher usage and
' redemptions to a central database, and runs them through the shared CDBUtil helper. Read methods
' return DataTables filtered by date range or by one transaction key. For each exported table, a
' String… method formats one row of values, the caller joins those rows, and the matching AddData…
' method appends them after VALUES in a single INSERT. The matching Delete… method removes rows
' with the same keys first, on the same connection and transaction, so a re-export replaces rows
' instead of duplicating them.
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports pRoMiSeUtil.pRoMiSeUtil
Imports POSTypeClass
Partial Public Class CalculateDataSQL
    ''' <summary>
    ''' Builds a document's header text from its year, month and running number plus the type's
    ''' header prefix, and returns "" when no document matches.
    ''' </summary>
    Public Shared Function GetDocumentNumberHeader(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal docID As Integer, ByVal docShopID As Integer, ByVal langID As Integer, ByVal yearType As Integer) As String
        ' The DocumentType row must have ComputerID 0, the same shop as the document, and the
        ' requested language; if several rows match, only the first is used.
        Dim sqlCommand As String = "Select d.DocumentYear, d.DocumentMonth, d.DocumentNumber, dt.DocumentTypeHeader, d.DocumentStatus From Document d, DocumentType dt " & _
                                    "Where d.DocumentID = " & docID & " AND d.ShopID = " & docShopID & " AND  d.DocumentTypeID = dt.DocumentTypeID AND dt.LangID = " & langID & " AND dt.ComputerID = 0 AND  d.ShopID = dt.ShopID "
        Dim dtDocument As DataTable = dbUtil.List(sqlCommand, objCnn)
        If dtDocument.Rows.Count = 0 Then Return ""

        ' DBNull year, month or number is replaced with 0 in the in-memory row so the CInt and
        ' CStr calls below do not throw; a null number therefore reaches GetDocumentHeader as "0".
        If IsDBNull(dtDocument.Rows(0).Item("DocumentYear")) Then dtDocument.Rows(0).Item("DocumentYear") = 0
        If IsDBNull(dtDocument.Rows(0).Item("DocumentMonth")) Then dtDocument.Rows(0).Item("DocumentMonth") = 0
        If IsDBNull(dtDocument.Rows(0).Item("DocumentNumber")) Then dtDocument.Rows(0).Item("DocumentNumber") = 0

        ' The header column has no DBNull guard like the three above, so CStr on it expects a
        ' non-null value.
        Return GetDocumentHeader(CStr(dtDocument.Rows(0).Item("DocumentTypeHeader")), CInt(dtDocument.Rows(0).Item("DocumentYear")), CInt(dtDocument.Rows(0).Item("DocumentMonth")), CStr(dtDocument.Rows(0).Item("DocumentNumber")), yearType)
    End Function

    ''' <summary>
    ''' Start and end dates are concatenated unquoted and the range includes both ends, so callers
    ''' must pass ready-made SQL date literals.
    ''' </summary>
    Public Shared Function GetMemberDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal startUpdateDate As String, ByVal endUpdateDate As String, ByVal langID As Integer) As DataTable
        ' The INNER JOIN drops members whose MemberGroupID has no group row; the LEFT joins keep
        ' members without a province or insert level and leave those extra columns null. Province
        ' names come only in langID.
        Dim sqlCommand As String = "Select m.*, mg.MemberGroupCode, mg.MemberGroupName, m.InsertAtProductLevelID as InsertAtShopID, " & _
                                    " pl.ProductLevelCode as InsertAtShopCode, pl.ProductLevelName as InsertAtShopName, pv.ProvinceName as MemberProvinceName " & _
                                    "From Members m INNER JOIN MemberGroup mg ON m.MemberGroupID = mg.MemberGroupID " & _
                                    " LEFT OUTER JOIN Provinces pv ON pv.ProvinceID = m.MemberProvince AND pv.LangID = " & langID & " " & _
                                    " LEFT OUTER JOIN ProductLevel pl ON m.InsertAtProductLevelID = pl.ProductLevelID " & _
                                    "Where UpdateDate >= " & startUpdateDate & " AND UpdateDate <= " & endUpdateDate & " " & _
                                    "Order By m.MemberID "
        Return dbUtil.List(sqlCommand, objCnn)
    End Function

    ''' <summary>
    ''' groupOfMemberID is placed inside IN (…) as given, so it must be a comma-separated id list
    ''' such as "3, 7, 12"; an empty string produces "IN ()", which MySQL rejects.
    ''' </summary>
    Public Shared Function DeleteExportMember_MemberDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfMemberID As String) As Integer
        Dim sqlCommand As String = "Delete From Member_MemberDetail Where MemberID IN (" & groupOfMemberID & ") "
        Return dbUtil.sqlExecute(sqlCommand, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' groupOfMemberData is appended straight after VALUES, so it must be one or more parenthesised
    ''' rows joined by commas, each built by StringForExportMember_MemberDetail_ForCenterDB, e.g.
    ''' "(row1), (row2)".
    ''' </summary>
    Public Shared Function AddDataForExportMember_MemberDetail_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfMemberData As String) As Integer
        Dim sqlCommand As String = "INSERT INTO Member_MemberDetail(MemberID, MemberGroupID, MemberGroupCode, MemberGroupName, MemberCode, Gender, " & _
                                    "FirstName, LastName, Address1, Address2, City, ProvinceID, ProvinceName, ZipCode, Telephone, Mobile, Fax, " & _
                                    "EMail, BirthDay, ExpireDate, IDCardNumber, InsertAtShopID, InsertAtShopCode, InsertAtShopName, InputDate, " & _
                                    "UpdateDate, SyncDateTime) VALUES " & groupOfMemberData
        Return dbUtil.sqlExecute(sqlCommand, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Returns the 27 values of one Member_MemberDetail row without surrounding parentheses, in the
    ''' same order as the column list in AddDataForExportMember_MemberDetail_ForCenterDB.
    ''' </summary>
    Public Shared Function StringForExportMember_MemberDetail_ForCenterDB(ByVal memberID As Integer, ByVal memberGroupID As Integer, ByVal memberGroupCode As String, ByVal memberGroupName As String, _
                                ByVal memberCode As String, ByVal gender As Integer, ByVal firstName As String, ByVal lastName As String, ByVal addr1 As String, ByVal addr2 As String, _
                                ByVal city As String, ByVal provinceID As Integer, ByVal provinceName As String, ByVal zipCode As String, ByVal telephone As String, ByVal mobile As String, _
                                ByVal fax As String, ByVal email As String, ByVal birthDay As String, ByVal expireDate As String, ByVal idCardNo As String, ByVal insertAtShopID As Integer, _
                                ByVal insertAtShopCode As String, ByVal insertAtShopName As String, ByVal inputDate As String, ByVal updateDate As String, ByVal syncDateTime As String) As String
        ' Text fields go through ReplaceSuitableStringForSQL and are wrapped in single quotes;
        ' numbers and the five date arguments are inserted as they are, so the dates must already
        ' be SQL literals or NULL.
        Dim result As String = memberID & ", " & memberGroupID & ", '" & ReplaceSuitableStringForSQL(memberGroupCode) & "', '" & ReplaceSuitableStringForSQL(memberGroupName) & "', '" & ReplaceSuitableStringForSQL(memberCode) & "', " & _
                                gender & ", '" & ReplaceSuitableStringForSQL(firstName) & "', '" & ReplaceSuitableStringForSQL(lastName) & "', '" & ReplaceSuitableStringForSQL(addr1) & "', '" & ReplaceSuitableStringForSQL(addr2) & "', '" & _
                                ReplaceSuitableStringForSQL(city) & "', " & provinceID & ", '" & ReplaceSuitableStringForSQL(provinceName) & "', '" & ReplaceSuitableStringForSQL(zipCode) & "', '" & ReplaceSuitableStringForSQL(telephone) & "', '" & _
                                ReplaceSuitableStringForSQL(mobile) & "', '" & ReplaceSuitableStringForSQL(fax) & "', '" & ReplaceSuitableStringForSQL(email) & "', " & birthDay & ", " & expireDate & ", '" & ReplaceSuitableStringForSQL(idCardNo) & "', " & _
                                insertAtShopID & ", '" & ReplaceSuitableStringForSQL(insertAtShopCode) & "', '" & ReplaceSuitableStringForSQL(insertAtShopName) & "', " & inputDate & ", " & _
                                updateDate & ", " & syncDateTime & " "
        Return result
    End Function

    ''' <summary>
    ''' A history row is keyed by HistoryID plus HistoryComputerID, so one call clears the listed
    ''' IDs for a single computer only; IDs from other computers need separate calls.
    ''' </summary>
    Public Shared Function DeleteExportMember_RewardPointHistory(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfHistoryID As String, ByVal historyComID As Integer) As Integer
        Dim sqlCommand As String = "Delete From Member_RewardPointHistory Where HistoryID IN (" & groupOfHistoryID & ") AND HistoryComputerID = " & historyComID
        Return dbUtil.sqlExecute(sqlCommand, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Expects parenthesised rows from StringForExportMember_RewardPointHistory_ForCenterDB, joined
    ''' by commas, matching the 19 columns listed here.
    ''' </summary>
    Public Shared Function AddDataForExportMember_RewardPointHistory_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfMemberData As String) As Integer
        Dim sqlCommand As String = "INSERT INTO Member_RewardPointHistory(HistoryID, HistoryComputerID, MemberID, MemberCode, " & _
                                    "FirstName, LastName, PointDate, TotalRewardPoint, ShopID, ShopCode, ShopName, TransactionID, " & _
                                    "ComputerID, ReceiptNumber, PointType, PointTypeDescription, Reason, InsertAtHQDateTime, " & _
                                    "SyncDateTime) VALUES " & groupOfMemberData
        Return dbUtil.sqlExecute(sqlCommand, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Formats one Member_RewardPointHistory row as 19 comma-separated values, in the INSERT's
    ''' column order.
    ''' </summary>
    Public Shared Function StringForExportMember_RewardPointHistory_ForCenterDB(ByVal historyID As String, ByVal histComID As Integer, ByVal memberID As Integer, ByVal memberCode As String, ByVal firstName As String, ByVal lastName As String, _
                                ByVal pointDate As String, ByVal totalPoint As Decimal, ByVal shopID As Integer, ByVal shopCode As String, ByVal shopName As String, ByVal transID As Integer, ByVal transComID As Integer, ByVal receiptNo As String, _
                                ByVal pointType As Integer, ByVal pointTypeDescription As String, ByVal reason As String, ByVal insertAtHQDateTime As String, ByVal syncDateTime As String) As String
        ' historyID is quoted but not passed through ReplaceSuitableStringForSQL. Str formats
        ' decimals with a period whatever the current culture, and adds a leading space for
        ' non-negative values, e.g. 12.5 becomes " 12.5", which SQL accepts.
        Dim result As String = "'" & historyID & "', " & histComID & ", " & memberID & ", '" & _
                                ReplaceSuitableStringForSQL(memberCode) & "', '" & ReplaceSuitableStringForSQL(firstName) & "', '" & ReplaceSuitableStringForSQL(lastName) & "', " & _
                                pointDate & ", " & Str(totalPoint) & ", " & shopID & ", '" & ReplaceSuitableStringForSQL(shopCode) & "', '" & _
                                ReplaceSuitableStringForSQL(shopName) & "', " & transID & ", " & transComID & ", '" & ReplaceSuitableStringForSQL(receiptNo) & "', " & pointType & ", '" & ReplaceSuitableStringForSQL(pointTypeDescription) & "', '" & _
                                ReplaceSuitableStringForSQL(reason) & "', " & insertAtHQDateTime & ", " & syncDateTime & " "
        Return result
    End Function

    ''' <summary>
    ''' Same IN-list contract as DeleteExportMember_MemberDetail: a non-empty, comma-separated list
    ''' of member ids.
    ''' </summary>
    Public Shared Function DeleteExportMember_RewardPointSummary(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfMemberID As String) As Integer
        Dim sqlCommand As String = "Delete From Member_RewardPointSummary Where MemberID IN (" & groupOfMemberID & ") "
        Return dbUtil.sqlExecute(sqlCommand, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Appends rows from StringForExportMember_RewardPointSummary_ForCenterDB after VALUES; each
    ''' row must supply the seven listed columns in order.
    ''' </summary>
    Public Shared Function AddDataForExportMember_RewardPointSummary_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfMemberData As String) As Integer
        Dim sqlCommand As String = "INSERT INTO Member_RewardPointSummary(MemberID, MemberCode, " & _
                                    "FirstName, LastName, TotalPoint, UpdateDate, SyncDateTime) VALUES " & groupOfMemberData
        Return dbUtil.sqlExecute(sqlCommand, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Returns one member's summary values: the id unquoted, the code and names quoted, the total
    ''' via Str, and the two dates inserted as given.
    ''' </summary>
    Public Shared Function StringForExportMember_RewardPointSummary_ForCenterDB(ByVal memberID As Integer, ByVal memberCode As String, ByVal firstName As String, ByVal lastName As String, _
                                ByVal totalPoint As Decimal, ByVal updateDate As String, ByVal syncDateTime As String) As String
        Dim result As String = memberID & ", '" & ReplaceSuitableStringForSQL(memberCode) & "', '" & _
                                ReplaceSuitableStringForSQL(firstName) & "', '" & ReplaceSuitableStringForSQL(lastName) & "', " & _
                                Str(totalPoint) & ", " & updateDate & ", " & syncDateTime & " "
        Return result
    End Function

    ''' <summary>
    ''' Runs two queries over the same date bounds: history rows go back through the ByRef table,
    ''' summary rows as the return value. The bounds are inserted unquoted and include both ends.
    ''' </summary>
    Public Shared Function GetRewardPointSummaryAndHistory(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal startUpdateDate As String, ByVal endUpdateDate As String, ByRef dtRewardPointHistory As DataTable) As DataTable
        ' History rows are filtered by InsertAtHQDateTime and ordered by computer and then id, so
        ' each computer's rows are adjacent, which suits the per-computer
        ' DeleteExportMember_RewardPointHistory. Inner joins drop rows whose member or shop level
        ' is missing; the point type description may be null.
        Dim sqlCommand As String = "Select rh.*, pl.ProductLevelCode as AddAtShopCode, pl.ProductLevelName as AddAtShopName, m.MemberCode, " & _
                                            "m.MemberFirstName, m.MemberLastName,  rt.Description as PointTypeDescription " & _
                                            "From RewardPointHistory rh INNER JOIN Members m ON rh.MemberID = m.MemberID  INNER JOIN ProductLevel pl ON rh.ShopID = pl.ProductLevelID " & _
                                            " LEFT OUTER JOIN RewardPointType rt ON rh.PointType = rt.PointTypeID " & _
                                            "Where rh.InsertAtHQDateTime >= " & startUpdateDate & " AND rh.InsertAtHQDateTime <= " & endUpdateDate & " " & _
                                            "Order By rh.HistoryComputerID, rh.HistoryID "
        dtRewardPointHistory = dbUtil.List(sqlCommand, objCnn)

        ' Summary rows use UpdateDate rather than the history's insert time, so the two tables can
        ' cover different members for the same range.
        sqlCommand = "Select rs.*, m.MemberCode, m.MemberFirstName, m.MemberLastName " & _
                   "From RewardPointSummary rs INNER JOIN Members m ON rs.MemberID = m.MemberID " & _
                   "Where rs.UpdateDate >= " & startUpdateDate & " AND rs.UpdateDate <= " & endUpdateDate & " " & _
                   "Order By rs.MemberID "
        Return dbUtil.List(sqlCommand, objCnn)
    End Function

    ''' <summary>
    ''' Writes one export log row. Only the remark is quoted and escaped; both datetimes must
    ''' already be SQL literals.
    ''' </summary>
    Public Shared Function InsertExportDataToCenterDBLog_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal dataType As Integer, ByVal startExportDateTime As String, ByVal endExportDateTime As String, ByVal remark As String, ByVal success As Integer) As Integer
        Dim sqlCommand As String = "Insert INTO ExporttoCenterDB_Log(DataType, StartExportDateTime, EndExportDateTime, Remark, Success) VALUES(" & _
                                    dataType & ", " & startExportDateTime & ", " & endExportDateTime & ", '" & ReplaceSuitableStringForSQL(remark) & "', " & success & ") "
        ' Unlike the export writes, this runs without a transaction argument.
        Return dbUtil.sqlExecute(sqlCommand, objCnn)
    End Function

    ''' <summary>
    ''' Removes the voucher rows for one transaction key (TransactionID plus ComputerID) before that
    ''' transaction's rows are re-inserted.
    ''' </summary>
    Public Shared Function DeleteExportSale_UseCouponvoucherDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal transID As Integer, ByVal transComID As Integer) As Integer
        Dim sqlCommand As String = "Delete From Sale_UseCouponVoucher Where TransactionID = " & transID & " AND ComputerID = " & transComID
        Return dbUtil.sqlExecute(sqlCommand, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' groupOfAddUseVoucherCoupon must hold parenthesised rows from
    ''' StringForExportSale_UseCouponVoucher_CenterDB, matching these 14 columns.
    ''' </summary>
    Public Shared Function AddDataForExportSale_UseCouponVoucher_CenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfAddUseVoucherCoupon As String) As Integer
        Dim sqlCommand As String = "INSERT INTO Sale_UseCouponVoucher(TransactionID, ComputerID, VoucherID, VoucherTypeID, VoucherTypeName, " & _
                                    "VoucherNumber, ReferenceNo, TypeID, UsedAmount, PromotionID, PromotionName, SaleDate, ShopID, SyncDateTime) VALUES " & groupOfAddUseVoucherCoupon
        Return dbUtil.sqlExecute(sqlCommand, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Formats one Sale_UseCouponVoucher row as 14 values in the INSERT's column order. usedAmount
    ''' goes through Str, so it uses a period decimal separator; saleDate and syncDateTime are
    ''' inserted unquoted.
    ''' </summary>
    Public Shared Function StringForExportSale_UseCouponVoucher_CenterDB(ByVal transID As Integer, ByVal transComID As Integer, ByVal voucherID As Integer, ByVal voucherTypeID As Integer, ByVal voucherTypeName As String, _
                                                                        ByVal voucherNumber As String, ByVal referenceNo As String, ByVal typeID As Integer, ByVal usedAmount As Decimal, ByVal promoID As Integer, _
                                                                        ByVal promoName As String, ByVal saleDate As String, ByVal shopID As Integer, ByVal syncDateTime As String) As String
        Dim result As String = transID & ", " & transComID & ", " & voucherID & ", " & voucherTypeID & ", '" & _
                               ReplaceSuitableStringForSQL(voucherTypeName) & "', '" & ReplaceSuitableStringForSQL(voucherNumber) & "', '" & ReplaceSuitableStringForSQL(referenceNo) & "', " & typeID & ", " & Str(usedAmount) & ", " & _
                               promoID & ", '" & ReplaceSuitableStringForSQL(promoName) & "', " & saleDate & ", " & shopID & ", " & _
                               syncDateTime & " "
        Return result
    End Function

    ''' <summary>
    ''' Reads the voucher payments of one transaction, from either the front tables or the main
    ''' tables. Both choices use the aliases pv and ot, so the rest of the query is shared.
    ''' </summary>
    Public Shared Function GetPayByVoucherForCalculateData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isFrontTable As Boolean) As DataTable
        Dim tableName As String
        If isFrontTable Then
            tableName = "PayByVoucherFront pv INNER JOIN OrderTransactionFront ot "
        Else
            tableName = "PayByVoucher pv INNER JOIN OrderTransaction ot "
        End If
        ' VoucherDetail is inner-joined, so payments whose voucher type has no detail row are left
        ' out; the promotion name is null when no price group matches. AlreadyProcess is a
        ' constant 0 column added to every returned row.
        Dim sqlCommand As String = "Select pv.*, v.VoucherTypeName, pg.PromotionPriceName as PromotionName, ot.SaleDate, ot.ShopID, 0 as AlreadyProcess From " & tableName & " ON ot.TransactionID = pv.TransactionID AND ot.ComputerID = pv.ComputerID " & _
                                    " INNER JOIN VoucherDetail v ON v.VoucherTypeID = pv.VoucherTypeID " & _
                                    " LEFT OUTER JOIN PromotionPriceGroup pg ON pv.PriceGroupID = pg.PriceGroupID " & _
                                    "Where pv.TransactionID = " & transID & " AND pv.ComputerID = " & transComID
        Return dbUtil.List(sqlCommand, objCnn)
    End Function

    ''' <summary>
    ''' Lists one shop's voucher payments over a sale-date range. Either bound can be "" to leave
    ''' that side open, e.g. both empty keeps only the shop, receipt and status filters.
    ''' </summary>
    Public Shared Function GetAllPayByVoucherForCalculateData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer, ByVal startDate As String, ByVal endDate As String, ByVal forCenterDB As Boolean) As DataTable
        Dim sqlAdd As String = ""
        ' Each bound is appended only when given and is inserted unquoted, so a non-empty value
        ' must be a SQL date literal.
        If startDate <> "" Then sqlAdd = sqlAdd & " AND ot.SaleDate >= " & startDate
        If endDate <> "" Then sqlAdd = sqlAdd & " AND ot.SaleDate <= " & endDate
        ' Rows need a non-zero ReceiptID and one of the three listed status ids. Ordering by
        ' ComputerID and then TransactionID keeps each transaction's payments adjacent, matching
        ' the per-transaction DeleteExportSale_UseCouponvoucherDetail.
        Dim sqlCommand As String = "Select pv.*, v.VoucherTypeName, pg.PromotionPriceName as PromotionName, ot.SaleDate, ot.ShopID, ot.ReceiptID, 0 as AlreadyProcess From PayByVoucher pv INNER JOIN OrderTransaction ot " & _
                                    "ON ot.TransactionID = pv.TransactionID AND ot.ComputerID = pv.ComputerID " & _
                                    " INNER JOIN VoucherDetail v ON v.VoucherTypeID = pv.VoucherTypeID " & _
                                    " LEFT OUTER JOIN PromotionPriceGroup pg ON pv.PriceGroupID = pg.PriceGroupID " & _
                                    "Where ot.ShopID = " & shopID & " AND ot.ReceiptID <> 0 " & sqlAdd & _
                                    " AND  TransactionStatusID IN (" & 2 & ", " & 5 & ", " & _
                                                8 & _
                                                ") Order By pv.ComputerID, pv.TransactionID "
        Return dbUtil.List(sqlCommand, objCnn)
    End Function

    ''' <summary>
    ''' Clears the redemption header row or rows for one TransactionID/ComputerID pair in the given
    ''' transaction.
    ''' </summary>
    Public Shared Function DeleteExportMember_RedeemTransactionDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal transID As Integer, ByVal transComID As Integer) As Integer
        Dim sqlCommand As String = "Delete From Member_RedeemOrderTransaction Where TransactionID = " & transID & " AND ComputerID = " & transComID
        Return dbUtil.sqlExecute(sqlCommand, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Appends comma-joined, parenthesised rows from
    ''' StringForExportMember_RedeemTransactionDetail_ForCenterDB; each must give the 30 listed
    ''' columns in order.
    ''' </summary>
    Public Shared Function AddDataForExportMember_RedeemTransactionDetail_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfRedeemTrans As String) As Integer
        Dim sqlCommand As String = "INSERT INTO Member_RedeemOrderTransaction(TransactionID, ComputerID, RedeemReceiptNo, RedeemTime, " & _
                                    " TransactionStatusID, TransactionStatusNote, SessionID, " & _
                                    " CloseComputerID, ComputerRegisterNumber, TotalRedeemPoint, AfterRedeemPoint, IsForPayment, PaymentAmount, PayForTransactionID, " & _
                                    " PayForComputerID, ForPaymentReceiptNo, RedeemNote, VoidTime, VoidReason, RedeemDate, ShopID, ShopCode, ShopName, MemberID, MemberCode, " & _
                                    " MemberGroupCode, MemberGroupName, MemberFirstName, MemberLastName, UpdateDate) " & _
                                    " VALUES " & groupOfRedeemTrans
        Return dbUtil.sqlExecute(sqlCommand, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Builds the 30 values for one redemption header row, returned directly without a local.
    ''' </summary>
    Public Shared Function StringForExportMember_RedeemTransactionDetail_ForCenterDB(ByVal transID As Integer, ByVal transComID As Integer, _
                                ByVal redeemReceiptNo As String, ByVal redeemTime As String, ByVal transStatusID As Integer, ByVal transStatusNote As String, ByVal sessionID As Integer, ByVal closeComID As Integer, ByVal comRegisterNumber As String, _
                                ByVal totalRedeemPoint As Decimal, ByVal afterRedeemPoint As Decimal, ByVal isForPayment As Integer, _
                                ByVal paymentAmount As Decimal, ByVal payTransID As Integer, ByVal payTransComID As Integer, ByVal paymentReceiptNo As String, _
                                ByVal redeemNote As String, ByVal voidTime As String, ByVal voidReason As String, ByVal redeemDate As String, ByVal shopID As Integer, ByVal shopCode As String, ByVal shopName As String, _
                                ByVal memberID As Integer, ByVal memberCode As String, ByVal memberGroupCode As String, ByVal memberGroupName As String, _
                                ByVal memberFirstName As String, ByVal memberLastName As String, ByVal updateDate As String) As String
        ' The three decimals use Str for a culture-independent period; redeemTime, voidTime,
        ' redeemDate and updateDate are inserted unquoted, so an empty void time must come in as
        ' an SQL NULL or literal, not "".
        Return transID & ", " & transComID & ", '" & ReplaceSuitableStringForSQL(redeemReceiptNo) & "', " & redeemTime & ", " & _
            transStatusID & ", '" & ReplaceSuitableStringForSQL(transStatusNote) & "', " & sessionID & ", " & closeComID & ", '" & ReplaceSuitableStringForSQL(comRegisterNumber) & "', " & Str(totalRedeemPoint) & ", " & Str(afterRedeemPoint) & ", " & _
            isForPayment & ", " & Str(paymentAmount) & ", " & payTransID & ", " & payTransComID & ", '" & ReplaceSuitableStringForSQL(paymentReceiptNo) & "', '" & ReplaceSuitableStringForSQL(redeemNote) & "', " & _
            voidTime & ", '" & ReplaceSuitableStringForSQL(voidReason) & "', " & redeemDate & ", " & shopID & ", '" & ReplaceSuitableStringForSQL(shopCode) & "', '" & ReplaceSuitableStringForSQL(shopName) & "', " & memberID & ", '" & ReplaceSuitableStringForSQL(memberCode) & "', '" & _
            ReplaceSuitableStringForSQL(memberGroupCode) & "', '" & ReplaceSuitableStringForSQL(memberGroupName) & "', '" & ReplaceSuitableStringForSQL(memberFirstName) & "', '" & ReplaceSuitableStringForSQL(memberLastName) & "', " & updateDate & " "
    End Function

    ''' <summary>
    ''' Removes the redemption detail rows for one transaction key, alongside
    ''' DeleteExportMember_RedeemTransactionDetail for the header.
    ''' </summary>
    Public Shared Function DeleteExportMember_RedeemOrderDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal transID As Integer, ByVal transComID As Integer) As Integer
        Dim sqlCommand As String = "Delete From Member_RedeemOrderDetail Where TransactionID = " & transID & " AND ComputerID = " & transComID
        Return dbUtil.sqlExecute(sqlCommand, objCnn, objTrans)
    End Function

End Class
