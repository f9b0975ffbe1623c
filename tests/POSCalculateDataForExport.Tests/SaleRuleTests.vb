''' <summary>
''' The rules the local sale export rests on, each through CalculateDataForExportForOneTransaction.
''' </summary>
Public Class SaleRuleTests
    Inherits SaleShop

    ''' <summary>
    ''' Runs the one-transaction export, failing with resultText as the message if it returns False,
    ''' then returns the named columns of each exported line as a "|"-joined string, ordered by
    ''' OrderDetailID so expected arrays match line by line.
    ''' </summary>
    Private Function ExportedLines(ByVal columns As String) As String()
        Assert.True(POSCalculateDataForExport.CalculateDataForExportForOneTransaction(dbUtil, shop, 3, 1, False, resultText), resultText)
        Return Rows(shop, "SELECT OrderDetailID, " & columns & " FROM Export_Sale_OrderDetail ORDER BY OrderDetailID")
    End Function

    <Fact>
    Public Sub VATFollowsTheRetailVATTypeOfEachLine()
        AddShop()
        ' IncludeVAT 107.00 holds 7.00, NotCalVAT 100.00 gets 7.00 on top, VATExempt 50.00 has none.
        AddSale(3, "2026-12-03", 264, 0, 0, 14, {1, 1, 1, 1, 107, 107}, {2, 2, 1, 2, 100, 100}, {3, 3, 1, 0, 50, 50})
        Exec(shop, "UPDATE OrderTransaction SET TransactionExcludeVAT = 7")

        Assert.Equal({"1|107.0000|100.0000|7.0000", "2|107.0000|100.0000|7.0000", "3|50.0000|50.0000|0.0000"}, ExportedLines("SalePrice, SalePriceBeforeVAT, SalePriceVAT"))
        ' Receipt totals are the line sums: 107+107+50 = 264, 100+100+50 = 250 and 7+7+0 = 14.
        Assert.Equal({"264.0000|250.0000|14.0000"}, Rows(shop, "SELECT TotalRetailPrice, TotalRetailPriceBeforeVAT, TotalRetailPriceVAT FROM Export_Sale_OrderTransaction"))
    End Sub

    ''' <summary>
    ''' The lines' service charge sums to 27.63, that is 25.82 plus its VAT 1.81; type 2 takes 10%
    ''' of the sale price 96.30 (9.63) and type 1 takes 10% of the retail price 107 (10.70), the VAT
    ''' being 7/107 of that. The last line gets the rest: 27.63 - 9.63 = 18.00 and 1.81 - 0.63 =
    ''' 1.18.
    ''' </summary>
    <Theory>
    <InlineData(2, "1|9.6300|0.6300", "2|18.0000|1.1800")>
    <InlineData(1, "1|10.7000|0.7000", "2|16.9300|1.1100")>
    Public Sub ServiceChargeIsTakenFromTheShopsBaseAndTheLastLineTakesTheRest(ByVal serviceChargeType As Integer, ByVal firstLine As String, ByVal lastLine As String)
        AddShop()
        Exec(shop, "UPDATE ProductLevel SET ServiceChargeType = @p0", serviceChargeType)
        AddSale(3, "2026-12-03", 303.93D, 25.82D, 1.81D, 19.88D, {1, 1, 1, 1, 107, 96.3D}, {2, 2, 2, 1, 200, 180})

        Assert.Equal({firstLine, lastLine}, ExportedLines("ServiceCharge, ServiceChargeVAT"))
    End Sub

    <Fact>
    Public Sub ServiceChargeInsideThePriceIsTakenOutOfTheLine()
        AddShop()
        Exec(shop, "INSERT INTO Export_Sale_ShopConfigSetting VALUES (1, 3, 10, NULL)")
        AddSale(3, "2026-12-03", 330, 0, 0, 21.59D, {1, 1, 1, 1, 110, 110}, {2, 2, 2, 1, 220, 220})
        ' AddSale stores 0 here because its service charge argument is 0.
        Exec(shop, "UPDATE OrderTransaction SET IsCalculateServiceCharge = 1")

        ' Each price is 110% of its base: 110 splits into 100 and 10, and 220 into 200 and 20,
        ' with 200 over 2 units giving 100.
        Assert.Equal({"1|10.0000|100.0000|100.0000", "2|20.0000|200.0000|100.0000"}, ExportedLines("ServiceCharge, SalePrice, PricePerUnit"))
    End Sub

    <Fact>
    Public Sub WithoutTheExportTableNothingIsWrittenAndTheRunSucceeds()
        AddTwoSales()
        WhileRenamed(shop, "Export_Sale_OrderTransaction", "", Sub() Assert.True(POSCalculateDataForExport.CalculateDataForExportForAllDay(dbUtil, shop, #12/1/2026#, #12/31/2026#, 1, resultText)))

        Assert.Equal("", resultText)
        Assert.Equal({"0"}, Rows(shop, "SELECT COUNT(*) FROM Export_Sale_OrderDetail"))
    End Sub
End Class
