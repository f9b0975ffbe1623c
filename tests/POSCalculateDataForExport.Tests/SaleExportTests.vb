''' <summary>
''' Checks the sale export into the shop's Export_Sale tables: the VAT split of headers, lines,
''' promotions and payments. It also covers the report key variant, which takes only keyed days, and
''' the one-transaction variant, which reads either the Front tables or the main ones. The figures
''' rest on the two sales of SaleShop, where the 7% VAT is included in the prices.
''' </summary>
Public Class SaleExportTests
    Inherits SaleShop

    Private Const HeaderColumns As String = "SELECT TransactionID, ReceiptNo, TotalRetailPrice, TotalRetailPriceBeforeVAT, TotalRetailPriceVAT, DiscountPrice, DiscountPriceVAT, ServiceCharge, ServiceChargeVAT, ReceiptSalePrice, ReceiptSalePriceVAT FROM Export_Sale_OrderTransaction ORDER BY TransactionID"
    Private Const LineColumns As String = "SELECT TransactionID, OrderDetailID, VATType, TotalRetailPrice, TotalRetailPriceVAT, DiscountPrice, DiscountPriceVAT, ServiceCharge, ServiceChargeVAT, SalePrice, SalePriceBeforeVAT, SalePriceVAT FROM Export_Sale_OrderDetail ORDER BY TransactionID, OrderDetailID"

    <Fact>
    Public Sub AllDayExportSplitsVATAndReplacesRowsOnRerun()
        AddTwoSales()

        Assert.True(POSCalculateDataForExport.CalculateDataForExportForAllDay(dbUtil, shop, #12/1/2026#, #12/31/2026#, 1, resultText), resultText)
        ' The rerun runs under a culture with a decimal comma and writes the same figures.
        UnderCommaCulture(Sub() Assert.True(POSCalculateDataForExport.CalculateDataForExportForAllDay(dbUtil, shop, #12/1/2026#, #12/31/2026#, 1, resultText), resultText))

        ' Sale 1: 307.00 × 7 / 107 gives VAT of 20.08. The discount carries 1.31 and the service
        ' charge 1.88, so the receipt VAT is 20.08 − 1.31 + 1.88 = 20.65. Sale 2's 6.54 is the VAT
        ' of its taxed 100.00 line alone.
        Assert.Equal({"1|RC2612/000001|307.0000|286.9200|20.0800|20.0000|1.3100|28.7000|1.8800|315.7000|20.6500",
                      "2|RC2612/000002|150.0000|143.4600|6.5400|0.0000|0.0000|0.0000|0.0000|150.0000|6.5400"}, Rows(shop, HeaderColumns))
        Assert.Equal({"1|1|1|107.0000|7.0000|0.0000|0.0000|10.7000|0.7000|107.0000|100.0000|7.0000",
                      "1|2|1|200.0000|13.0800|20.0000|1.3100|18.0000|1.1800|180.0000|168.2300|11.7700",
                      "2|1|1|100.0000|6.5400|0.0000|0.0000|0.0000|0.0000|100.0000|93.4600|6.5400",
                      "2|2|0|50.0000|0.0000|0.0000|0.0000|0.0000|0.0000|50.0000|50.0000|0.0000"}, Rows(shop, LineColumns))
        Assert.Equal({"1|2|1|3|20.0000|18.6900|1.3100"}, Rows(shop, "SELECT TransactionID, OrderDetailID, TypeID, PriceGroupID, DiscountPrice, DiscountPriceBeforeVAT, DiscountPriceVAT FROM Export_Sale_OrderPromotionDiscountDetail"))
        ' Pay VAT follows the taxed share: 215.70 × 7 / 107 = 14.11, but sale 2's 150.00 carries
        ' only 6.54, the VAT of its taxed line.
        Assert.Equal({"1|1|1|100.0000|6.5400", "1|2|2|215.7000|14.1100", "2|1|1|150.0000|6.5400"}, Rows(shop, "SELECT TransactionID, PayDetailID, PayTypeID, PayPrice, PayPriceVAT FROM Export_Sale_PaymentDetail ORDER BY TransactionID, PayDetailID"))
    End Sub

    <Fact>
    Public Sub ReportKeyExportTakesTheKeyedDaysOnly()
        AddTwoSales()
        ' K1 keys 2 December with 19 and 1 December with 18. K2 keys 1 December with 19.
        Exec(shop, "INSERT INTO ReportSummaryForReCreateSummary VALUES ('K1', 19, 1, '2026-12-02'), ('K1', 18, 1, '2026-12-01'), ('K2', 19, 1, '2026-12-01')")

        Assert.True(POSCalculateDataForExport.CalculateSaleDataForExportForReportKeyFromPreGenData(dbUtil, shop, "K1", resultText), resultText)

        ' For K1 only sale 2, on 2 December, is exported.
        Assert.Equal({"2"}, Rows(shop, "SELECT TransactionID FROM Export_Sale_OrderTransaction"))
        Assert.Equal({"2|1", "2|2"}, Rows(shop, "SELECT TransactionID, OrderDetailID FROM Export_Sale_OrderDetail ORDER BY OrderDetailID"))
    End Sub

    <Fact>
    Public Sub OneTransactionExportReadsTheFrontTablesWhenAsked()
        AddTwoSales()
        For Each table As String In {"OrderTransaction", "OrderDetail", "PayDetail", "OrderPromotionDiscountDetail"}
            ' Transaction 1 moves wholly into the Front tables, so only a read of them can find
            ' it.
            Exec(shop, "INSERT INTO " & table & "Front SELECT * FROM " & table & " WHERE TransactionID = 1")
            Exec(shop, "DELETE FROM " & table & " WHERE TransactionID = 1")
        Next
        ' Its discount details go into OrderDetailPriceCalculateTemp.
        Exec(shop, "INSERT INTO OrderDetailPriceCalculateTemp SELECT * FROM OrderDiscountDetail WHERE TransactionID = 1")
        ' Without a settings row the export keeps its defaults: 2 decimal digits, no pay type conversion.
        Exec(shop, "DELETE FROM Export_Sale_Setting")

        ' True asks the export to read the Front tables.
        Assert.True(POSCalculateDataForExport.CalculateDataForExportForOneTransaction(dbUtil, shop, 1, 1, True, resultText), resultText)

        ' The figures match the export from the main tables.
        Assert.Equal({"1|RC2612/000001|307.0000|286.9200|20.0800|20.0000|1.3100|28.7000|1.8800|315.7000|20.6500"}, Rows(shop, HeaderColumns))
        ' Each payment is spread over the lines by their sale price with service charge: 117.70 and 198.00.
        Assert.Equal({"1|1|37.2800|2.4400", "1|2|80.4200|5.2600", "2|1|62.7200|4.1000", "2|2|135.2800|8.8500"},
                     Rows(shop, "SELECT OrderDetailID, PayDetailID, PayPrice, PayPriceVAT FROM Export_Sale_PaymentByOrderDetail ORDER BY OrderDetailID, PayDetailID"))

        ' Sale 2 is of a document type that the shop, not the computer, names.
        Exec(shop, "INSERT INTO DocumentType(DocumentTypeID, ShopID, ComputerID, LangID, DocumentTypeHeader) VALUES (1, 1, 0, 1, 'IV')")
        Exec(shop, "UPDATE OrderTransaction SET DocType = 1 WHERE TransactionID = 2")
        ' False reads the main tables.
        Assert.True(POSCalculateDataForExport.CalculateDataForExportForOneTransaction(dbUtil, shop, 2, 1, False, resultText), resultText)
        ' The prefix IV comes from the shop-level document type, the one with ComputerID 0.
        Assert.Equal({"2|IV2612/000002"}, Rows(shop, "SELECT TransactionID, ReceiptNo FROM Export_Sale_OrderTransaction WHERE TransactionID = 2"))
    End Sub
End Class
