''' <summary>
''' Checks that the center-database sale export copies a shop's sale figures, member, promotion and
''' payment names into the center's Sale_* tables and logs each run. Each test seeds both databases
''' through AddCenterShop, runs one export entry point, then reads rows back as pipe-joined strings
''' to compare. Figures are checked against the shop's own all-day export, run on the same data, so
''' the center copy must match it column for column. The tests also cover the single-transaction and
''' auto-export entry points, and a failure case.
''' </summary>
Public Class CenterSaleExportTests
    Inherits SaleShop

    ''' <summary>
    ''' The money columns compared one to one between the shop's Export_Sale_OrderTransaction and
    ''' the center's Sale_OrderTransaction; LineFigures does the same for order lines.
    ''' </summary>
    Private Const Figures As String = "TransactionID, TotalRetailPrice, TotalRetailPriceVAT, DiscountPrice, DiscountPriceBeforeVAT, DiscountPriceVAT, ServiceCharge, ServiceChargeVAT, ReceiptSalePrice, ReceiptSalePriceVAT"
    Private Const LineFigures As String = "TransactionID, OrderDetailID, TotalRetailPriceVAT, DiscountPrice, DiscountPriceBeforeVAT, DiscountPriceVAT, DiscountPriceSCDExemptVAT, ServiceCharge, SalePriceVAT"

    ''' <summary>
    ''' Ties only transaction 1 to member 9 of the Gold group, so transaction 2 must arrive with an
    ''' empty member code and group name.
    ''' </summary>
    Private Sub AddCenterShop()
        AddTwoSales()
        Exec(center, "INSERT INTO Export_Sale_Setting VALUES (2, 0)")
        Exec(shop, "INSERT INTO PromotionPriceGroup(PriceGroupID, PromotionPriceName) VALUES (3, 'Soup deal')")
        Exec(shop, "INSERT INTO CreditCardType VALUES (1, 'VISA')")
        Exec(shop, "INSERT INTO MemberGroup VALUES (1, 'MG1', 'Gold')")
        Exec(shop, "INSERT INTO Members(MemberID, MemberCode, MemberFirstName, MemberLastName, MemberGroupID) VALUES (9, 'M9', 'Ann', 'Lee', 1)")
        Exec(shop, "UPDATE OrderTransaction SET MemberDiscountID = 9 WHERE TransactionID = 1")
    End Sub

    <Fact>
    Public Sub AllDayExportWritesTheLocalFiguresToTheCenterAndLogsTheRun()
        AddCenterShop()

        ' Under a culture with a decimal comma.
        UnderCommaCulture(Sub() Assert.True(POSCalculateDataForExport.CalculateDataForExportForAllDay_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, 1, logFolder, resultText), resultText))
        ' Takes only the shop connection, so it fills the shop's Export_Sale_* reference tables
        ' without touching the center log. Because the center run happened under a decimal comma,
        ' matching figures show that the culture did not change what was written.
        Assert.True(POSCalculateDataForExport.CalculateDataForExportForAllDay(dbUtil, shop, #12/1/2026#, #12/31/2026#, 1, resultText), resultText)

        Assert.Equal(Rows(shop, "SELECT " & Figures & " FROM Export_Sale_OrderTransaction ORDER BY TransactionID"), Rows(center, "SELECT " & Figures & " FROM Sale_OrderTransaction ORDER BY TransactionID"))
        Assert.Equal(Rows(shop, "SELECT " & LineFigures & " FROM Export_Sale_OrderDetail ORDER BY TransactionID, OrderDetailID"), Rows(center, "SELECT " & LineFigures & " FROM Sale_OrderDetail ORDER BY TransactionID, OrderDetailID"))
        Assert.Equal({"1|S01|M9|Gold", "2|S01||"}, Rows(center, "SELECT TransactionID, ShopCode, MemberCode, MemberGroupName FROM Sale_OrderTransaction ORDER BY TransactionID"))
        Assert.Equal({"1|2|Soup deal|20.0000"}, Rows(center, "SELECT TransactionID, OrderDetailID, PromotionName, DiscountPrice FROM Sale_OrderPromotionDiscountDetail"))
        ' The card type name appears only on the credit card row, and it is the one seeded for
        ' type 1.
        Assert.Equal({"1|Cash|", "1|Credit card|VISA", "2|Cash|"}, Rows(center, "SELECT TransactionID, PayTypeName, CreditCardType FROM Sale_PaymentDetail ORDER BY TransactionID, PayDetailID"))
        ' One center log row per run: DataType 1, Success 1, empty Remark.
        Assert.Equal({"1|1|"}, Rows(center, "SELECT DataType, Success, Remark FROM ExporttoCenterDB_Log"))
        ' Single throws unless the log folder holds exactly one file.
        Dim log As String = IO.File.ReadAllText(IO.Directory.GetFiles(logFolder).Single())
        Assert.Contains("Export Sale Data For TransactionID = 2, ComputerID = 1", log)
        Assert.Contains("Export Sale Data For CenterDB : Success", log)
    End Sub

    <Fact>
    Public Sub OneTransactionExportSendsThatTransactionOnly()
        AddCenterShop()
        ' Sale 2 is of a document type that the shop, not the computer, names.
        Exec(shop, "INSERT INTO DocumentType(DocumentTypeID, ShopID, ComputerID, LangID, DocumentTypeHeader) VALUES (1, 1, 0, 1, 'IV')")
        Exec(shop, "UPDATE OrderTransaction SET DocType = 1 WHERE TransactionID = 2")

        Assert.True(POSCalculateDataForExport.CalculateDataForExportForOneTransaction_ForCenterDB(dbUtil, shop, center, 2, 1, False, "", resultText), resultText)

        ' Matches GetReceiptHeader's layout: header IV, year 2026 as 26, month 12, then id 2
        ' padded to 000002.
        Assert.Equal({"2|IV2612/000002|150.0000"}, Rows(center, "SELECT TransactionID, ReceiptNo, ReceiptSalePrice FROM Sale_OrderTransaction"))
        Assert.Equal({"2|1", "2|2"}, Rows(center, "SELECT TransactionID, OrderDetailID FROM Sale_OrderDetail ORDER BY OrderDetailID"))
    End Sub

    <Fact>
    Public Sub AutoExportLogsEveryDayFromTheFirstToTheLastSaleDate()
        AddCenterShop()
        ' Sales now fall on Dec 1 and Dec 3, with no sale on Dec 2.
        Exec(shop, "UPDATE OrderTransaction SET SaleDate = '2026-12-03' WHERE TransactionID = 2")
        ' Dec 1 to Dec 4 carry a final 1 and Dec 5 a 0.
        Exec(shop, "INSERT INTO SessionEndDayDetail VALUES (1, '2026-12-01', 1), (1, '2026-12-02', 1), (1, '2026-12-03', 1), (1, '2026-12-04', 1), (1, '2026-12-05', 0)")
        Exec(shop, "INSERT INTO Export_Sale_AutoExportToCenterDBLog VALUES (1, '2026-11-30', NULL)")

        Assert.True(POSCalculateDataForExport.CalculateDataForExportForAutoExport_ForCenterDB(dbUtil, shop, center, 1, "", resultText), resultText)

        Assert.Equal({"1", "2"}, Rows(center, "SELECT TransactionID FROM Sale_OrderTransaction ORDER BY TransactionID"))
        ' The Nov 30 row keeps its NULL export time. Dec 1 to Dec 3 gain a row with a time, even
        ' Dec 2, which has no sale. Dec 4 and Dec 5 gain none, although Dec 4 ends in 1.
        Assert.Equal({"2026-11-30|0", "2026-12-01|1", "2026-12-02|1", "2026-12-03|1"}, Rows(shop, "SELECT DATE_FORMAT(SaleDate, '%Y-%m-%d'), ExportDateTime IS NOT NULL FROM Export_Sale_AutoExportToCenterDBLog ORDER BY SaleDate"))
    End Sub

    <Fact>
    Public Sub AFailedTransactionIsLoggedAsAFailure()
        AddCenterShop()
        ' Run inside WhileRenamed on the center's Sale_PaymentDetail and BankName, the all-day
        ' export must return False.
        WhileRenamed(center, "Sale_PaymentDetail", "BankName", Sub() Assert.False(POSCalculateDataForExport.CalculateDataForExportForAllDay_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, 1, logFolder, resultText)))

        ' The run stops at transaction 1, the first one taken.
        Assert.StartsWith("Calculate Data For Export Failed For TransactionID = 1, ComputerID = 1", resultText)
        ' The whole result text is the Remark. It is escaped like ReplaceSuitableStringForSQL,
        ' backslashes first, so it can sit inside the quoted literal.
        Assert.Equal({"1|0"}, Rows(center, "SELECT DataType, Success FROM ExporttoCenterDB_Log WHERE Remark = '" & resultText.Replace("\", "\\").Replace("'", "''") & "'"))
        ' No sale row remains in the center: neither transaction 1's partial writes nor
        ' transaction 2.
        Assert.Equal({"0"}, Rows(center, "SELECT COUNT(*) FROM Sale_OrderTransaction"))
    End Sub
End Class
