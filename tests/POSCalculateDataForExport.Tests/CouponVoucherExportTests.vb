''' <summary>
''' Checks that coupon and voucher payments are exported into the center's Sale_UseCouponVoucher
''' with their type and promotion names and sale date. Each test seeds two sales and three voucher
''' payments through AddVoucherPayments. The tests run the all-day, one-transaction and auto-export
''' entry points and compare the rows read back. A failure run must write its message to the log
''' file.
''' </summary>
Public Class CouponVoucherExportTests
    Inherits SaleShop

    Private Const UseColumns As String = "SELECT TransactionID, VoucherTypeName, VoucherNumber, ReferenceNo, TypeID, UsedAmount, PromotionID, PromotionName, DATE_FORMAT(SaleDate, '%Y-%m-%d') FROM Sale_UseCouponVoucher ORDER BY TransactionID, VoucherNumber"

    Private Sub AddVoucherPayments()
        AddTwoSales()
        ' The doubled quote stores the apostrophe, which must come back as Chef's coupon.
        Exec(shop, "INSERT INTO VoucherDetail(VoucherTypeID, VoucherTypeName) VALUES (1, 'Gift voucher'), (2, 'Chef''s coupon')")
        Exec(shop, "INSERT INTO PromotionPriceGroup(PriceGroupID, PromotionPriceName) VALUES (3, 'Soup deal')")
        ' The values map to the expected rows: CP-7 has no reference (NULL), GV-2 has an empty
        ' one, and both export as empty. Promotion 3 gets the Soup deal name, while promotion 0
        ' gets no name.
        Exec(shop, "INSERT INTO PayByVoucher VALUES (1, 1, 1, 'GV-1', 'R1', 0, 50, 0), (1, 1, 2, 'CP-7', NULL, 1, 20, 3), (2, 1, 1, 'GV-2', '', 0, 30, 0)")
    End Sub

    <Fact>
    Public Sub AllDayExportSendsTheVoucherPaymentsOfEveryTransaction()
        AddVoucherPayments()

        Assert.True(POSCalculateDataForExport.CalculateUseCouponVoucherForExportForAllDay_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, 1, "", resultText), resultText)
        ' The rerun runs under a culture with a decimal comma and writes the same figures.
        UnderCommaCulture(Sub() Assert.True(POSCalculateDataForExport.CalculateUseCouponVoucherForExportForAllDay_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, 1, "", resultText), resultText))

        Assert.Equal({"1|Chef's coupon|CP-7||1|20.0000|3|Soup deal|2026-12-01", "1|Gift voucher|GV-1|R1|0|50.0000|0||2026-12-01", "2|Gift voucher|GV-2||0|30.0000|0||2026-12-02"}, Rows(center, UseColumns))
        ' Each all-day run adds one center log row of DataType 6 with Success 1.
        Assert.Equal({"6|1", "6|1"}, Rows(center, "SELECT DataType, Success FROM ExporttoCenterDB_Log"))
    End Sub

    <Fact>
    Public Sub OneTransactionExportSendsThatTransactionsVouchersOnly()
        AddVoucherPayments()
        ' Transaction 2 is also copied into the Front tables, and its export passes True; the
        ' result must be the same as for transaction 1.
        Exec(shop, "INSERT INTO PayByVoucherFront SELECT * FROM PayByVoucher WHERE TransactionID = 2")
        Exec(shop, "INSERT INTO OrderTransactionFront SELECT * FROM OrderTransaction WHERE TransactionID = 2")

        Assert.True(POSCalculateDataForExport.CalculateUseCouponVoucherForExportForOneTransaction_ForCenterDB(dbUtil, shop, center, 1, 1, False, "", resultText), resultText)
        Assert.True(POSCalculateDataForExport.CalculateUseCouponVoucherForExportForOneTransaction_ForCenterDB(dbUtil, shop, center, 2, 1, True, "", resultText), resultText)

        Assert.Equal({"1|CP-7", "1|GV-1", "2|GV-2"}, Rows(center, "SELECT TransactionID, VoucherNumber FROM Sale_UseCouponVoucher ORDER BY TransactionID, VoucherNumber"))
    End Sub

    <Fact>
    Public Sub AutoExportWritesItsLogRowAndAFailureGoesToTheLogFile()
        AddVoucherPayments()
        Exec(shop, "INSERT INTO SessionEndDayDetail VALUES (1, '2026-12-01', 1), (1, '2026-12-02', 1)")

        Assert.True(POSCalculateDataForExport.CalculateUseCouponVoucherForExportForAutoExport_ForCenterDB(dbUtil, shop, center, 1, "", resultText), resultText)
        Assert.Equal({"3"}, Rows(center, "SELECT COUNT(*) FROM Sale_UseCouponVoucher"))
        ' The auto export leaves one shop log row of DataType 6, with ShopID 0 and a last export
        ' time of today.
        Assert.Equal({"6|0|1"}, Rows(shop, "SELECT DataType, ShopID, DATE(LastExportDateTime) = CURDATE() FROM Export_AutoExportToCenterDBLog"))

        ' Run inside WhileRenamed on the shop's VoucherDetail, the auto export returns False.
        ' Since this run is given logFolder instead of an empty path, the failure goes to the
        ' single file there.
        WhileRenamed(shop, "VoucherDetail", "", Sub() Assert.False(POSCalculateDataForExport.CalculateUseCouponVoucherForExportForAutoExport_ForCenterDB(dbUtil, shop, center, 1, logFolder, resultText)))
        Assert.Contains("Export Use Coupon/ Voucher For AutoExport Failed : ", IO.File.ReadAllText(IO.Directory.GetFiles(logFolder).Single()))
    End Sub
End Class
