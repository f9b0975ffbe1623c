''' <summary>
''' Checks the dashboard exports to the center database: master rows, summary tables built from
''' exported sales, the hour bucket for bills paid after midnight, and the log rows of the auto
''' exports. ExportSalesToCenter builds on the two sales of SaleShop and runs the sale and voucher
''' jobs before any summary call, because the summary tables are checked against what those jobs
''' sent. Some calls run twice, the second time under a decimal-comma culture. These show that a
''' rerun replaces rows rather than adding to them, and writes the same figures.
''' </summary>
Public Class DashBoardExportTests
    Inherits SaleShop

    ''' <summary>
    ''' The two sales of SaleShop (sale 1 paid at midnight, sale 2 after midnight and partly by voucher), a void sale on
    ''' 2 December and a sale on 31 December, exported to the center by the sale and voucher jobs.
    ''' </summary>
    Private Sub ExportSalesToCenter()
        AddTwoSales()
        Exec(center, "INSERT INTO Export_Sale_Setting VALUES (2, 0)")
        Exec(shop, "INSERT INTO PromotionPriceGroup(PriceGroupID, PromotionCode, PromotionPriceName) VALUES (3, 'PR3', 'Soup deal')")
        Exec(shop, "INSERT INTO VoucherDetail(VoucherTypeID, VoucherHeader, VoucherTypeName) VALUES (1, 'GV', 'Gift voucher')")
        ' Moves sale 2's payment past midnight into 3 December, a day after its sale date of 2
        ' December, which DB_SumSaleByHour records as hour 24.
        Exec(shop, "UPDATE OrderTransaction SET PaidTime = '2026-12-03 00:30' WHERE TransactionID = 2")
        ' Sale 3 on 31 December falls after the summary's end date of 20 December, so it reaches
        ' the month tables only.
        AddSale(3, "2026-12-31", 107, 0, 0, 7, {1, 1, 1, 1, 107, 107})
        AddSale(4, "2026-12-02", 107, 0, 0, 7, {1, 1, 1, 1, 107, 107})
        ' Status 5 turns sale 4 into the void sale: its 107.00 shows only in the void tables and
        ' adds no bill to the sale counts.
        Exec(shop, "UPDATE OrderTransaction SET TransactionStatusID = 5 WHERE TransactionID = 4")
        ' Pays 30.00 of sale 2 with a gift voucher of type 1, the amount the voucher tables report
        ' below.
        Exec(shop, "INSERT INTO PayByVoucher VALUES (2, 1, 1, 'GV-2', '', 0, 30, 0)")
        ' resultText takes the outcome message, which Assert.True shows when a call returns False.
        Assert.True(POSCalculateDataForExport.CalculateDataForExportForAllDay_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, 1, "", resultText), resultText)
        Assert.True(POSCalculateDataForExport.CalculateUseCouponVoucherForExportForAllDay_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, 1, "", resultText), resultText)
    End Sub

    <Fact>
    Public Sub SummaryHoldsTheSumsOfTheExportedSalesAndARerunReplacesThem()
        ExportSalesToCenter()

        ' endDate 20 December: the day sections stop there, the month sections take all December.
        Assert.True(POSCalculateDataForExport.CalculateDashBoardSummarySaleForAllDay_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/20/2026#, 1, "", resultText), resultText)
        ' The rerun runs under a culture with a decimal comma and writes the same figures.
        UnderCommaCulture(Sub() Assert.True(POSCalculateDataForExport.CalculateDashBoardSummarySaleForAllDay_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/20/2026#, 1, "", resultText), resultText))

        ' Day 1 holds sale 1: 307.00 retail less the 20.00 discount plus the 28.70 service charge
        ' gives 315.70. Day 2 holds sale 2 only, since sale 4 is void.
        Assert.Equal({"2026-12-01|307.0000|20.0000|28.7000|315.7000|1", "2026-12-02|150.0000|0.0000|0.0000|150.0000|1"}, Rows(center, "SELECT DATE_FORMAT(SaleDate, '%Y-%m-%d'), TotalRetailPrice, TotalDiscountPrice, TotalServiceCharge, TotalReceiptSalePrice, TotalBill FROM DB_SumSaleByDate ORDER BY SaleDate"))
        Assert.Equal({"2026-12-02|107.0000|1"}, Rows(center, "SELECT DATE_FORMAT(SaleDate, '%Y-%m-%d'), TotalReceiptSalePrice, TotalBill FROM DB_SumVoidSaleByDate"))
        ' The month takes all three valid sales: retail 307 + 150 + 107 = 564, receipts 315.70 +
        ' 150 + 107 = 572.70, bills 3.
        Assert.Equal({"2026|12|564.0000|572.7000|3"}, Rows(center, "SELECT SaleYear, SaleMonth, TotalRetailPrice, TotalReceiptSalePrice, TotalBill FROM DB_SumSaleByMonth"))
        Assert.Equal({"2026|12|107.0000|1"}, Rows(center, "SELECT SaleYear, SaleMonth, TotalReceiptSalePrice, TotalBill FROM DB_SumVoidSaleByMonth"))
        ' Sale 1, paid at midnight, lands in hour 0. Sale 2, paid at 00:30 the day after its sale
        ' date, lands in hour 24 of 2 December.
        Assert.Equal({"2026-12-01|0|315.7000", "2026-12-02|24|150.0000"}, Rows(center, "SELECT DATE_FORMAT(SaleDate, '%Y-%m-%d'), SaleHour, TotalReceiptSalePrice FROM DB_SumSaleByHour ORDER BY SaleDate"))
        ' Sale 1's 315.70 splits over pay types 1 and 2 as 100.00 and 215.70.
        Assert.Equal({"2026-12-01|1|100.0000|1", "2026-12-01|2|215.7000|1", "2026-12-02|1|150.0000|1"}, Rows(center, "SELECT DATE_FORMAT(SaleDate, '%Y-%m-%d'), PayTypeID, TotalAmount, TotalBill FROM DB_SaleByPayment ORDER BY SaleDate, PayTypeID"))
        ' Day rows and month rows are joined into one array, day rows first. Promotion 3 is the
        ' 20.00 discount of sale 1.
        Assert.Equal({"3|1|20.0000", "2026|12|3|1|20.0000"}, Rows(center, "SELECT PromotionID, TotalBill, TotalAmount FROM DB_SumPromotionByDate").Concat(Rows(center, "SELECT SaleYear, SaleMonth, PromotionID, TotalBill, TotalAmount FROM DB_SumPromotionByMonth")).ToArray())
        Assert.Equal({"1|1|30.0000", "2026|12|1|1|30.0000"}, Rows(center, "SELECT VoucherTypeID, TotalBill, TotalAmount FROM DB_SumVoucherByDate").Concat(Rows(center, "SELECT SaleYear, SaleMonth, VoucherTypeID, TotalBill, TotalAmount FROM DB_SumVoucherByMonth")).ToArray())
        ' Item amounts are sale prices before service charge, so day 1 sums to 107 + 180 = 287.00,
        ' the figure in the department and group rows.
        Assert.Equal({"2026-12-01|1|1.0000|107.0000", "2026-12-01|2|2.0000|180.0000", "2026-12-02|1|1.0000|100.0000", "2026-12-02|3|1.0000|50.0000"}, Rows(center, "SELECT DATE_FORMAT(SaleDate, '%Y-%m-%d'), ProductItemID, TotalQty, TotalAmount FROM DB_SaleByProductItem ORDER BY SaleDate, ProductItemID"))
        Assert.Equal({"2026-12-01|1|3.0000|287.0000", "2026-12-02|1|2.0000|150.0000"}, Rows(center, "SELECT DATE_FORMAT(SaleDate, '%Y-%m-%d'), ProductDeptID, TotalQty, TotalAmount FROM DB_SaleByProductDept ORDER BY SaleDate"))
        Assert.Equal({"2026-12-01|1|287.0000", "2026-12-02|1|150.0000"}, Rows(center, "SELECT DATE_FORMAT(SaleDate, '%Y-%m-%d'), ProductGroupID, TotalAmount FROM DB_SaleByProductGroup ORDER BY SaleDate"))
    End Sub

    <Fact>
    Public Sub SaleByHourKeepsABillPaidAfterMidnightApartFromTheSameHourOfItsSaleDay()
        AddShop()
        Exec(center, "INSERT INTO Export_Sale_Setting VALUES (2, 0)")
        AddSale(1, "2026-12-01", 25, 0, 0, 1.64D, {1, 1, 1, 1, 25, 25})
        AddSale(2, "2026-12-01", 341, 0, 0, 22.31D, {1, 1, 1, 1, 341, 341})
        ' One statement sets both paid times: sale 1 at 00:20 on its own sale day, sale 2 at 00:40
        ' on the next day.
        Exec(shop, "UPDATE OrderTransaction SET PaidTime = IF(TransactionID = 1, '2026-12-01 00:20', '2026-12-02 00:40')")
        Assert.True(POSCalculateDataForExport.CalculateDataForExportForAllDay_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, 1, "", resultText), resultText)

        Assert.True(POSCalculateDataForExport.CalculateDashBoardSummarySaleForAllDay_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/20/2026#, 1, "", resultText), resultText)

        ' Both bills were paid in the first clock hour after midnight, yet sale 2 goes to hour 24
        ' instead of being added to sale 1 in hour 0.
        Assert.Equal({"2026-12-01|0|25.0000|1", "2026-12-01|24|341.0000|1"}, Rows(center, "SELECT DATE_FORMAT(SaleDate, '%Y-%m-%d'), SaleHour, TotalReceiptSalePrice, TotalBill FROM DB_SumSaleByHour ORDER BY SaleHour"))
    End Sub

    <Fact>
    Public Sub MasterRowsReachTheDashBoardTables()
        AddShop()
        Exec(shop, "INSERT INTO ProductLevel(ProductLevelID, ProductLevelCode, ProductLevelName, ProductLevelOrder) VALUES (2, 'S02', 'Shop two', 2)")
        ' Builds the pay type codes PT1 and PT2 from TypeID so that DB_PayTypeInfo can be checked
        ' against them.
        Exec(shop, "UPDATE PayType SET PayTypeCode = CONCAT('PT', TypeID), PayTypeOrdering = TypeID")
        ' Product 3 was last updated in November, outside the 1–31 December range, so it does not
        ' reach DB_ProductItem.
        Exec(shop, "UPDATE Products SET UpdateDate = IF(ProductID = 3, '2026-11-05', '2026-12-05')")
        Exec(shop, "INSERT INTO PromotionPriceGroup(PriceGroupID, PromotionCode, PromotionPriceName) VALUES (3, 'PR3', 'Soup deal')")
        Exec(shop, "INSERT INTO VoucherDetail(VoucherTypeID, VoucherHeader, VoucherTypeName) VALUES (1, 'GV', 'Gift voucher')")

        Assert.True(POSCalculateDataForExport.CalculateDashBoardProductMasterForExport_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, "", resultText), resultText)
        ' A second run must replace rows, not add to them: each master table below holds one row
        ' per entity.
        Assert.True(POSCalculateDataForExport.CalculateDashBoardProductMasterForExport_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, "", resultText), resultText)

        Assert.Equal({"2|Shop two|2|1"}, Rows(center, "SELECT ShopID, ShopName, Ordering, Activate FROM DB_ShopInfo"))
        Assert.Equal({"1|G1|Food"}, Rows(center, "SELECT ProductGroupID, ProductGroupCode, ProductGroupName FROM DB_ProductGroup"))
        Assert.Equal({"1|D1|1"}, Rows(center, "SELECT ProductDeptID, ProductDeptCode, ProductGroupID FROM DB_ProductDept"))
        Assert.Equal({"1|P1|Rice", "2|P2|Soup"}, Rows(center, "SELECT ProductItemID, ProductItemCode, ProductItemName FROM DB_ProductItem ORDER BY ProductItemID"))
        Assert.Equal({"1|PT1|Cash", "2|PT2|Credit card"}, Rows(center, "SELECT PayTypeID, PayTypeCode, PayTypeName FROM DB_PayTypeInfo ORDER BY PayTypeID"))
        Assert.Equal({"3|PR3|Soup deal"}, Rows(center, "SELECT PromotionID, PromotionCode, PromotionName FROM DB_PromotionInfo"))
        Assert.Equal({"1|GV|Gift voucher"}, Rows(center, "SELECT VoucherTypeID, VoucherTypeCode, VoucherTypeName FROM DB_VoucherInfo"))
        ' One log row of data type 10 for each of the two runs.
        Assert.Equal({"10|1", "10|1"}, Rows(center, "SELECT DataType, Success FROM ExporttoCenterDB_Log"))
    End Sub

    <Fact>
    Public Sub EachAutoExportWritesItsLogRow()
        ExportSalesToCenter()

        ' The auto exports take no date range.
        Assert.True(POSCalculateDataForExport.CalculateDashBoardProductMasterForAutoExport_ForCenterDB(dbUtil, shop, center, "", resultText), resultText)
        Assert.True(POSCalculateDataForExport.CalculateDashBoardSummarySaleForAutoExport_ForCenterDB(dbUtil, shop, center, "", resultText), resultText)

        ' The auto exports log in the shop's Export_AutoExportToCenterDBLog under shop 0, with
        ' data type 10 for masters and 11 for the summary, stamped today.
        Assert.Equal({"10|0|1", "11|0|1"}, Rows(shop, "SELECT DataType, ShopID, DATE(LastExportDateTime) = CURDATE() FROM Export_AutoExportToCenterDBLog ORDER BY DataType"))
        ' Only the days up to 2 December are checked, each holding one bill.
        Assert.Equal({"2026-12-01|1", "2026-12-02|1"}, Rows(center, "SELECT DATE_FORMAT(SaleDate, '%Y-%m-%d'), TotalBill FROM DB_SumSaleByDate WHERE SaleDate <= '2026-12-02' ORDER BY SaleDate"))
    End Sub
End Class
