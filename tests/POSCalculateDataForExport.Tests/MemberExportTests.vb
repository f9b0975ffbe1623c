''' <summary>
''' Checks the member exports to the center: member details, reward point summary and history,
''' redeem transactions with their lines, the auto variants and a failed export. AddMembers seeds
''' member 9 inside and member 10 outside the December range, with the lookups each export joins. It
''' also sets up one redeem of a product and a voucher. Ranged calls pick member 9 only, while the
''' auto calls take both members.
''' </summary>
Public Class MemberExportTests
    Inherits TestDatabase

    ''' <summary>
    ''' Member 9 updated in December with points and a redeem of a product and a voucher; member 10
    ''' updated in November.
    ''' </summary>
    Private Sub AddMembers()
        Exec(shop, "INSERT INTO ProductLevel(ProductLevelID, ProductLevelCode, ProductLevelName) VALUES (1, 'S01', 'Shop one')")
        Exec(shop, "INSERT INTO ComputerName VALUES (1, 'REG-001')")
        Exec(shop, "INSERT INTO DocumentType(DocumentTypeID, ShopID, ComputerID, LangID, DocumentTypeHeader) VALUES (20, 1, 0, 1, 'RD')")
        Exec(shop, "INSERT INTO MemberGroup VALUES (1, 'MG1', 'Gold')")
        Exec(shop, "INSERT INTO Provinces VALUES (10, 2, 'Chiang Mai')")
        ' Member 10 has no province, no birthday and an update date in November.
        Exec(shop, "INSERT INTO Members(MemberID, MemberCode, MemberFirstName, MemberLastName, MemberGroupID, MemberGender, MemberProvince, MemberBirthDay, InsertAtProductLevelID, UpdateDate) VALUES " &
                   "(9, 'M9', 'Ann', 'Lee', 1, 2, 10, '1990-05-01', 1, '2026-12-05 10:00'), (10, 'M10', 'Bo', 'Kim', 1, 1, 0, NULL, 1, '2026-11-01 10:00')")
        Exec(shop, "INSERT INTO RewardPointType VALUES (1, 'Sale points')")
        ' Member 9's 120 points equal the sum of its two history rows, 100 + 20.
        Exec(shop, "INSERT INTO RewardPointSummary VALUES (9, 120, '2026-12-05 11:00'), (10, 5, '2026-11-01 11:00')")
        ' The ninth values are the receipt numbers that the center copies into ReceiptNumber.
        Exec(shop, "INSERT INTO RewardPointHistory VALUES (1, 1, 9, '2026-12-05 11:00', 100, 1, 1, 1, 'RC2612/000001', 1, '', '2026-12-05 11:00'), (2, 1, 9, '2026-12-06 11:00', 20, 1, 2, 1, 'RC2612/000002', 1, NULL, '2026-12-06 11:00')")
        Exec(shop, "INSERT INTO VoucherDetail(VoucherTypeID, VoucherTypeName) VALUES (1, 'Gift voucher')")
        Exec(shop, "INSERT INTO Products(ProductID, ProductCode, ProductName, ProductDeptID) VALUES (1, 'P1', 'Rice', 1)")
        Exec(shop, "INSERT INTO RedeemPointSetting VALUES (1, 'Free rice', 1), (2, 'Voucher 100', 2)")
        ' ReceiptID 3, year 2026, month 12 and document type 20 with header RD make the receipt
        ' number RD2612/000003.
        Exec(shop, "INSERT INTO RedeemPointOrderTransaction(TransactionID, ComputerID, ReceiptID, ReceiptYear, ReceiptMonth, DocType, TotalRedeemPoint, AfterRedeemPoint, RedeemDate, RedeemDateTime, ShopID, MemberID) VALUES (5, 1, 3, 2026, 12, 20, 60, 60, '2026-12-07', '2026-12-07 12:00', 1, 9)")
        ' One product line of 10 points and one voucher line of 50 points add up to the 60
        ' redeemed.
        Exec(shop, "INSERT INTO RedeemPointOrderDetail(TransactionID, ComputerID, OrderDetailID, RedeemID, ProductID, IsCreateVoucherCoupon, VoucherTypeID, CreateVoucherNo, Amount, PointPerUnit, TotalPoint) VALUES (5, 1, 1, 1, 1, 0, 0, NULL, 1, 10, 10), (5, 1, 2, 2, 0, 1, 1, 'GV-9', 1, 50, 50)")
        Exec(center, "INSERT INTO Export_Sale_Setting VALUES (2, 0)")
    End Sub

    <Fact>
    Public Sub MembersUpdatedInTheRangeReachTheCenter()
        AddMembers()

        Assert.True(POSCalculateDataForExport.CalculateMemberDataForExport_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, "", resultText), resultText)
        ' Run twice, yet the center still holds one row for member 9.
        Assert.True(POSCalculateDataForExport.CalculateMemberDataForExport_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, "", resultText), resultText)

        ' Member 10 is left out by its November update date. The empty field is ExpireDate, and
        ' InsertAtShopCode comes from product level 1.
        Assert.Equal({"9|M9|Gold|2|Ann|Lee|10|Chiang Mai|1990-05-01||S01"}, Rows(center, "SELECT MemberID, MemberCode, MemberGroupName, Gender, FirstName, LastName, ProvinceID, ProvinceName, DATE_FORMAT(BirthDay, '%Y-%m-%d'), ExpireDate, InsertAtShopCode FROM Member_MemberDetail"))
        ' Data type 3, one log row per run.
        Assert.Equal({"3|1", "3|1"}, Rows(center, "SELECT DataType, Success FROM ExporttoCenterDB_Log"))
    End Sub

    <Fact>
    Public Sub RewardPointSummaryAndHistoryReachTheCenter()
        AddMembers()

        ' Under a culture with a decimal comma.
        UnderCommaCulture(Sub() Assert.True(POSCalculateDataForExport.CalculateRewardPointSummaryAndHistoryDataForExport_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, "", resultText), resultText))

        ' Only member 9's summary arrives.
        Assert.Equal({"9|M9|Ann|120.0000"}, Rows(center, "SELECT MemberID, MemberCode, FirstName, TotalPoint FROM Member_RewardPointSummary"))
        Assert.Equal({"1|M9|100.0000|S01|RC2612/000001|Sale points", "2|M9|20.0000|S01|RC2612/000002|Sale points"}, Rows(center, "SELECT HistoryID, MemberCode, TotalRewardPoint, ShopCode, ReceiptNumber, PointTypeDescription FROM Member_RewardPointHistory ORDER BY HistoryID"))
        ' Data type 4 for the single run.
        Assert.Equal({"4|1"}, Rows(center, "SELECT DataType, Success FROM ExporttoCenterDB_Log"))
    End Sub

    <Fact>
    Public Sub ARedeemReachesTheCenterWithItsReceiptNumberAndLines()
        AddMembers()
        ' The redeem pays for sale 4, of a document type that the shop, not the computer, names.
        Exec(shop, "INSERT INTO DocumentType(DocumentTypeID, ShopID, ComputerID, LangID, DocumentTypeHeader) VALUES (1, 1, 0, 1, 'IV')")
        ' Sale 4 with ReceiptID 4 gives the payment receipt IV2612/000004.
        Exec(shop, "INSERT INTO OrderTransaction(TransactionID, ComputerID, ReceiptID, ReceiptYear, ReceiptMonth, DocType, TransactionStatusID, CloseComputerID, SaleDate, ShopID) VALUES (4, 1, 4, 2026, 12, 1, 2, 1, '2026-12-07', 1)")
        ' Marks the redeem as payment for sale 4 on computer 1.
        Exec(shop, "UPDATE RedeemPointOrderTransaction SET IsForPayment = 1, PayForTransactionID = 4, PayForComputerID = 1")

        ' Under a culture with a decimal comma.
        UnderCommaCulture(Sub() Assert.True(POSCalculateDataForExport.CalculateRedeemDetailForExport_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, "", resultText), resultText))

        Assert.Equal({"5|RD2612/000003|S01|M9|Gold|60.0000|IV2612/000004"}, Rows(center, "SELECT TransactionID, RedeemReceiptNo, ShopCode, MemberCode, MemberGroupName, TotalRedeemPoint, ForPaymentReceiptNo FROM Member_RedeemOrderTransaction"))
        ' RedeemType follows the redeem setting: 1 for the product line, 2 for the voucher line.
        ' Only the voucher line has a voucher type and number.
        Assert.Equal({"1|Free rice|P1|1|||10.0000", "2|Voucher 100||2|Gift voucher|GV-9|50.0000"}, Rows(center, "SELECT OrderDetailID, RedeemName, ProductCode, RedeemType, VoucherTypeName, VoucherNumber, TotalPoint FROM Member_RedeemOrderDetail ORDER BY OrderDetailID"))
    End Sub

    <Fact>
    Public Sub EachAutoExportWritesItsLogRowUnderIdZero()
        AddMembers()

        Assert.True(POSCalculateDataForExport.CalculateMemberDataForExportForAutoExport_ForCenterDB(dbUtil, shop, center, "", resultText), resultText)
        Assert.True(POSCalculateDataForExport.CalculateRewardPointSummaryAndHistoryDataForExportForAutoExport_ForCenterDB(dbUtil, shop, center, "", resultText), resultText)
        Assert.True(POSCalculateDataForExport.CalculateRedeemDetailForExportForAutoExport_ForCenterDB(dbUtil, shop, center, "", resultText), resultText)

        ' Data types 3, 4 and 5 are logged in the shop under shop 0.
        Assert.Equal({"3|0|1", "4|0|1", "5|0|1"}, Rows(shop, "SELECT DataType, ShopID, DATE(LastExportDateTime) = CURDATE() FROM Export_AutoExportToCenterDBLog ORDER BY DataType"))
        ' Two members and two summaries, member 10 included, show the auto exports are not held to
        ' December. The single redeem also arrives.
        Assert.Equal({"2|2|1"}, Rows(center, "SELECT (SELECT COUNT(*) FROM Member_MemberDetail), (SELECT COUNT(*) FROM Member_RewardPointSummary), (SELECT COUNT(*) FROM Member_RedeemOrderTransaction)"))
    End Sub

    <Fact>
    Public Sub AFailedMemberExportIsRecordedAndReturnsFalse()
        AddMembers()
        ' Renaming ZipCode in the center makes the member insert fail.
        WhileRenamed(center, "Member_MemberDetail", "ZipCode", Sub() Assert.False(POSCalculateDataForExport.CalculateMemberDataForExport_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, "", resultText)))

        Assert.StartsWith("Add Member Data Into DB", resultText)
        ' The failure logs data type 3 with Success 0.
        Assert.Equal({"3|0"}, Rows(center, "SELECT DataType, Success FROM ExporttoCenterDB_Log"))
        ' The failure also writes an error row in the shop.
        Assert.Equal({"1"}, Rows(shop, "SELECT COUNT(*) FROM ErrorDetail WHERE ErrorDetail LIKE 'Calculate Data For Member Data To CenterDB Failed : %'"))
    End Sub
End Class
