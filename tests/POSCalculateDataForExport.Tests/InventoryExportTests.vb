''' <summary>
''' Checks the inventory export of purchase and transfer documents from the shop to the center. It
''' covers headers with VAT totals, lines with unit ratios and stock movement, the one-document and
''' auto variants, and the rollback when an export fails. AddDocuments seeds the master rows each
''' document joins. Whether a Property row exists decides the year form of document numbers.
''' </summary>
Public Class InventoryExportTests
    Inherits TestDatabase

    ''' <summary>
    ''' Shared by the all-day test and the failure test, which expect the same figures for document
    ''' 1.
    ''' </summary>
    Private Const DocumentColumns As String = "SELECT DocumentID, DocumentNo, InventoryCode, ToInventoryCode, VendorName, TermOfPayment, DocumentTotalPriceBeforeVAT, DocumentTotalPriceVAT, DocumentDiscountPriceVAT, DocumentNetPriceBeforeVAT, DocumentNetPriceVAT FROM Inventory_Document ORDER BY DocumentID"

    ''' <summary>
    ''' Purchase 7 from a vendor with two lines taxed at 7% (one with a 10.00 discount) and transfer 8
    ''' to the warehouse with one untaxed line.
    ''' </summary>
    Private Sub AddDocuments()
        Exec(shop, "INSERT INTO ProductLevel(ProductLevelID, ProductLevelCode, ProductLevelName) VALUES (1, 'S01', 'Shop one'), (2, 'W02', 'Warehouse')")
        ' DocumentTypeHeader gives the number prefix PO or TR. MovementInStock gives the 1 or -1
        ' copied to each exported line.
        Exec(shop, "INSERT INTO DocumentType(DocumentTypeID, ShopID, ComputerID, LangID, DocumentTypeHeader, DocumentTypeName, MovementInStock) VALUES (3, 1, 0, 1, 'PO', 'Purchase', 1), (4, 1, 0, 1, 'TR', 'Transfer', -1)")
        Exec(shop, "INSERT INTO Vendors VALUES (5, 'V5', 'Fresh farm')")
        Exec(shop, "INSERT INTO TermOfPayment VALUES (1, 1, '30 days')")
        Exec(shop, "INSERT INTO MaterialGroup VALUES (1, 'MG', 'Dry')")
        Exec(shop, "INSERT INTO MaterialDept VALUES (1, 1, 'MD', 'Rice')")
        Exec(shop, "INSERT INTO Materials(MaterialID, MaterialCode, MaterialName, MaterialDeptID, UnitSmallID) VALUES (10, 'M10', 'Jasmine rice', 1, 1), (11, 'M11', 'Sticky rice', 1, 1)")
        Exec(shop, "INSERT INTO UnitLarge VALUES (1, 'Bag')")
        Exec(shop, "INSERT INTO UnitSmall VALUES (1, 'Kg')")
        ' Document 2 has ToInvID 2, which the export shows as ToInventoryCode W02. It has no
        ' vendor or term of payment, so those columns stay empty.
        Exec(shop, "INSERT INTO Document(DocumentID, ShopID, ProductLevelID, DocumentTypeID, DocumentYear, DocumentMonth, DocumentNumber, DocumentDate, DocumentStatus, TermOfPayment, VendorID, ToInvID, VATPercent, UpdateDate) VALUES " &
                   "(1, 1, 1, 3, 2026, 12, 7, '2026-12-01', 2, 1, 5, 0, 7, '2026-12-01 09:00'), (2, 1, 1, 4, 2026, 12, 8, '2026-12-02', 2, 0, 0, 2, 0, '2026-12-02 09:00')")
        ' UnitSmallAmount divided by ProductAmount gives the exported UnitRatio: 10 / 2, 5 / 1 and
        ' 15 / 3 all make 5.
        Exec(shop, "INSERT INTO DocDetail(DocDetailID, DocumentID, ShopID, ProductID, ProductAmount, ProductPricePerUnit, ProductTaxType, ProductDiscountAmount, ProductTax, ProductNetPrice, UnitSmallAmount, UnitID, ProductUnit) VALUES " &
                   "(1, 1, 1, 10, 2, 100, 1, 0, 14, 200, 10, 1, 1), (2, 1, 1, 11, 1, 50, 1, 10, 2.8, 40, 5, 1, 1), (1, 2, 1, 10, 3, 100, 0, 0, 0, 300, 15, 1, 1)")
    End Sub

    <Fact>
    Public Sub AllDayExportWritesDocumentsAndLinesAndReplacesThemOnRerun()
        AddDocuments()
        ' The Property row selects the year form of document numbers. Tests without it write 2026
        ' as 26.
        Exec(shop, "INSERT INTO Property VALUES (2)")

        Assert.True(POSCalculateDataForExport.CalculateInventoryDataForExportForAllDay_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, 1, "", resultText), resultText)
        ' The rerun runs under a culture with a decimal comma and writes the same figures.
        UnderCommaCulture(Sub() Assert.True(POSCalculateDataForExport.CalculateInventoryDataForExportForAllDay_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, 1, "", resultText), resultText))

        ' YearSetting 2 counts the year in the Buddhist era: 2026 + 543.
        Assert.Equal({"1|PO6912/000007|S01||Fresh farm|30 days|250.0000|17.5000|0.7000|240.0000|16.8000", "2|TR6912/000008|S01|W02|||300.0000|0.0000|0.0000|300.0000|0.0000"}, Rows(center, DocumentColumns))
        Assert.Equal({"1|1|M10|200.0000|14.0000|0.0000|0.0000|Bag|5.0000|1", "1|2|M11|50.0000|3.5000|10.0000|0.7000|Bag|5.0000|1", "2|1|M10|300.0000|0.0000|0.0000|0.0000|Bag|5.0000|-1"},
                     Rows(center, "SELECT DocumentID, DetailID, MaterialCode, RetailPriceBeforeTax, RetailPriceTax, DiscountBeforeTax, DiscountTax, UnitName, UnitRatio, MovementInStock FROM Inventory_DocumentDetail ORDER BY DocumentID, DetailID"))
        ' Data type 2, one log row per run.
        Assert.Equal({"2|1", "2|1"}, Rows(center, "SELECT DataType, Success FROM ExporttoCenterDB_Log"))
    End Sub

    <Fact>
    Public Sub OneDocumentExportSendsThatDocumentOnly()
        AddDocuments()

        ' Asks for document 2 only, so document 1 and its two lines stay out of the center.
        Assert.True(POSCalculateDataForExport.CalculateInventoryDataForExportForOneDocument_ForCenterDB(dbUtil, shop, center, 2, 1, "", resultText), resultText)

        ' Without a Property row the year is written as 26.
        Assert.Equal({"2|TR2612/000008"}, Rows(center, "SELECT DocumentID, DocumentNo FROM Inventory_Document"))
        Assert.Equal({"1"}, Rows(center, "SELECT COUNT(*) FROM Inventory_DocumentDetail"))
    End Sub

    <Fact>
    Public Sub AutoExportWritesItsLogRowUnderTheInventory()
        AddDocuments()

        Assert.True(POSCalculateDataForExport.CalculateInventoryDataForExportForAutoExport_ForCenterDB(dbUtil, shop, center, 1, "", resultText), resultText)

        Assert.Equal({"2"}, Rows(center, "SELECT COUNT(*) FROM Inventory_Document"))
        ' This log row carries shop 1, the shop passed in, while the member, master, payment and
        ' dashboard auto exports log under shop 0.
        Assert.Equal({"2|1|1"}, Rows(shop, "SELECT DataType, ShopID, DATE(LastExportDateTime) = CURDATE() FROM Export_AutoExportToCenterDBLog"))
    End Sub

    <Fact>
    Public Sub AFailureInsideTheTransactionKeepsTheCenterRows()
        AddDocuments()
        ' A first export puts document 1 in the center with net lines of 200.00 and 40.00.
        Assert.True(POSCalculateDataForExport.CalculateInventoryDataForExportForOneDocument_ForCenterDB(dbUtil, shop, center, 1, 1, "", resultText), resultText)
        ' Changes the shop's figures so that a second export, had it gone through, would show
        ' 100.00.
        Exec(shop, "UPDATE DocDetail SET ProductNetPrice = 100 WHERE DocumentID = 1")
        ' Renaming VendorName makes the second export fail inside its transaction.
        WhileRenamed(center, "Inventory_Document", "VendorName", Sub() Assert.False(POSCalculateDataForExport.CalculateInventoryDataForExportForOneDocument_ForCenterDB(dbUtil, shop, center, 1, 1, "", resultText)))

        Assert.StartsWith("Calculate Inventory Data For Export Failed For DocumentID = 1, ShopID = 1", resultText)
        Assert.Equal({"1|PO2612/000007|S01||Fresh farm|30 days|250.0000|17.5000|0.7000|240.0000|16.8000"}, Rows(center, DocumentColumns))
        ' The lines keep the first export's 200.00 and 40.00, so the failed run's removals and
        ' inserts were undone together.
        Assert.Equal({"200.0000", "40.0000"}, Rows(center, "SELECT TotalNetPriceBeforeTax FROM Inventory_DocumentDetail ORDER BY DetailID"))
        ' Both runs are logged: the first with Success 1, the failed one with 0.
        Assert.Equal({"2|1", "2|0"}, Rows(center, "SELECT DataType, Success FROM ExporttoCenterDB_Log ORDER BY Success DESC"))
    End Sub
End Class
