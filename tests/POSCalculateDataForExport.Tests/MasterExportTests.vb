''' <summary>
''' Checks the product and material master exports to the center: which products the update-date
''' range picks, with their prices and sale modes; material units; the auto variants; and a product
''' load larger than one batch. AddMasters seeds one product inside and one outside the December
''' range. Each ranged call runs twice to show that a rerun replaces rows.
''' </summary>
Public Class MasterExportTests
    Inherits TestDatabase

    ''' <summary>
    ''' Rice (updated in December, priced in two sale modes) and Soup (updated in November), and one
    ''' material with its unit.
    ''' </summary>
    Private Sub AddMasters()
        Exec(shop, "INSERT INTO ProductGroup(ProductGroupID, ProductGroupCode, ProductGroupName) VALUES (1, 'G1', 'Food')")
        Exec(shop, "INSERT INTO ProductDept(ProductDeptID, ProductGroupID, ProductDeptCode, ProductDeptName) VALUES (1, 1, 'D1', 'Main')")
        ' Soup's November update date keeps it, and its price, out of the December export.
        Exec(shop, "INSERT INTO Products(ProductID, ProductCode, ProductName, ProductDeptID, UpdateDate) VALUES (1, 'P1', 'Rice', 1, '2026-12-05 10:00'), (2, 'P2', 'Soup', 1, '2026-11-05 10:00')")
        ' Sale mode 3 carries 1 in its last column and is left out of MasterData_SaleMode.
        Exec(shop, "INSERT INTO SaleMode VALUES (1, 'Dine in', 0), (2, 'Take away', 0), (3, 'Old', 1)")
        ' Rice has a price in sale modes 1 and 2. Price 3 belongs to Soup.
        Exec(shop, "INSERT INTO ProductPrice VALUES (1, 1, 1, 50, '2026-01-01', '2099-12-31'), (2, 1, 2, 55, '2026-01-01', '2099-12-31'), (3, 2, 1, 40, '2026-01-01', '2099-12-31')")
        Exec(shop, "INSERT INTO MaterialGroup VALUES (1, 'MG', 'Dry')")
        Exec(shop, "INSERT INTO MaterialDept VALUES (1, 1, 'MD', 'Rice')")
        Exec(shop, "INSERT INTO Materials(MaterialID, MaterialCode, MaterialName, MaterialDeptID, UnitSmallID, UpdateDate) VALUES (10, 'M10', 'Jasmine rice', 1, 1, '2026-12-01')")
        Exec(shop, "INSERT INTO UnitLarge VALUES (1, 'Bag')")
        Exec(shop, "INSERT INTO UnitSmall VALUES (1, 'Kg')")
        Exec(shop, "INSERT INTO UnitRatio VALUES (1, 1, 1, 5, 0)")
    End Sub

    <Fact>
    Public Sub ProductsUpdatedInTheRangeReachTheCenterWithPricesAndSaleModes()
        AddMasters()

        Assert.True(POSCalculateDataForExport.CalculateProductMasterForExport_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, "", resultText), resultText)
        ' The rerun runs under a culture with a decimal comma and writes the same figures.
        UnderCommaCulture(Sub() Assert.True(POSCalculateDataForExport.CalculateProductMasterForExport_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, "", resultText), resultText))

        ' Only Rice arrives, with the codes of its department and group.
        Assert.Equal({"1|P1|Rice|D1|G1|1"}, Rows(center, "SELECT ProductID, ProductCode, ProductName, ProductDeptCode, ProductGroupCode, Activated FROM MasterData_Product"))
        Assert.Equal({"1|1|50.0000|1|2026-01-01", "2|1|55.0000|2|2026-01-01"}, Rows(center, "SELECT ProductPriceID, ProductID, ProductPrice, SaleMode, DATE_FORMAT(FromDate, '%Y-%m-%d') FROM MasterData_ProductPrice ORDER BY ProductPriceID"))
        Assert.Equal({"1|Dine in", "2|Take away"}, Rows(center, "SELECT SaleMode, SaleModeName FROM MasterData_SaleMode ORDER BY SaleMode"))
        ' Data type 7, one log row per run.
        Assert.Equal({"7|1", "7|1"}, Rows(center, "SELECT DataType, Success FROM ExporttoCenterDB_Log"))
    End Sub

    <Fact>
    Public Sub MaterialsAndUnitsReachTheCenter()
        AddMasters()

        ' The material export takes no date range.
        Assert.True(POSCalculateDataForExport.CalculateMaterialMasterForExport_ForCenterDB(dbUtil, shop, center, "", resultText), resultText)
        Assert.True(POSCalculateDataForExport.CalculateMaterialMasterForExport_ForCenterDB(dbUtil, shop, center, "", resultText), resultText)

        Assert.Equal({"10|M10|Jasmine rice|MD|1|MG|1"}, Rows(center, "SELECT MaterialID, MaterialCode, MaterialName, MaterialDeptCode, MaterialGroupID, MaterialGroupCode, UnitSmallID FROM MasterData_Material"))
        ' The unit row joins the small unit Kg and the large unit Bag with the ratio 5 from
        ' UnitRatio.
        Assert.Equal({"1|1|Kg|Bag|5|1"}, Rows(center, "SELECT UnitSmallID, UnitID, UnitSmallName, UnitLargeName, UnitSmallRatio, UnitLargeRatio FROM MasterData_MaterialUnit"))
        ' Data type 8, one log row per run.
        Assert.Equal({"8|1", "8|1"}, Rows(center, "SELECT DataType, Success FROM ExporttoCenterDB_Log"))
    End Sub

    <Fact>
    Public Sub EachAutoExportWritesItsLogRow()
        AddMasters()

        Assert.True(POSCalculateDataForExport.CalculateProductMasterForAutoExport_ForCenterDB(dbUtil, shop, center, "", resultText), resultText)
        Assert.True(POSCalculateDataForExport.CalculateMaterialMasterForAutoExport_ForCenterDB(dbUtil, shop, center, "", resultText), resultText)

        ' Logged in the shop under shop 0, with data types 7 and 8, stamped today.
        Assert.Equal({"7|0|1", "8|0|1"}, Rows(shop, "SELECT DataType, ShopID, DATE(LastExportDateTime) = CURDATE() FROM Export_AutoExportToCenterDBLog ORDER BY DataType"))
        ' Both products arrive, Soup included, so the auto product export is not held to the
        ' December range.
        Assert.Equal({"2|1"}, Rows(center, "SELECT (SELECT COUNT(*) FROM MasterData_Product), (SELECT COUNT(*) FROM MasterData_Material)"))
    End Sub

    <Fact>
    Public Sub MoreProductsThanOneBatchAllArriveOnce()
        AddMasters()
        ' seq_1_to_3001 is a MariaDB sequence table. It adds products 101 to 3101, all updated in
        ' December, and each gets a price from the next statement.
        Exec(shop, "INSERT INTO Products(ProductID, ProductCode, ProductName, ProductDeptID, UpdateDate) SELECT seq + 100, CONCAT('B', seq), 'Batch', 1, '2026-12-06' FROM seq_1_to_3001")
        Exec(shop, "INSERT INTO ProductPrice SELECT seq + 100, seq + 100, 1, 10, '2026-01-01', '2099-12-31' FROM seq_1_to_3001")

        Assert.True(POSCalculateDataForExport.CalculateProductMasterForExport_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, "", resultText), resultText)
        Assert.True(POSCalculateDataForExport.CalculateProductMasterForExport_ForCenterDB(dbUtil, shop, center, #12/1/2026#, #12/31/2026#, "", resultText), resultText)

        ' After two runs, the 3001 batch products plus Rice give 3002 rows, each ProductID once,
        ' with 3101 as the highest ID.
        Assert.Equal({"3002|3002|3101"}, Rows(center, "SELECT COUNT(*), COUNT(DISTINCT ProductID), MAX(ProductID) FROM MasterData_Product"))
        ' The 3001 batch prices plus Rice's two prices give 3003 rows.
        Assert.Equal({"3003|3003"}, Rows(center, "SELECT COUNT(*), COUNT(DISTINCT ProductPriceID) FROM MasterData_ProductPrice"))
    End Sub
End Class
