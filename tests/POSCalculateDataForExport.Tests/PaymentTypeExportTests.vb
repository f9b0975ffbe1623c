''' <summary>
''' Checks the pay type export to the center: which pay types go and how their flags map, the log
''' rows and log file, and the rollback on failure.
''' </summary>
Public Class PaymentTypeExportTests
    Inherits TestDatabase

    Private Sub AddPayTypes()
        ' Pay type 3 is deleted and is not exported. Credit card is not available and has
        ' IsOtherReceipt set.
        Exec(shop, "INSERT INTO PayType(TypeID, DisplayName, IsSale, IsVAT, IsOtherReceipt, IsAvailable, Deleted) VALUES " &
                   "(1, 'Cash', 1, 0, 0, 1, 0), (2, 'Credit card', 1, 1, 1, 0, 0), (3, 'Removed', 1, 0, 0, 1, 1)")
    End Sub

    <Fact>
    Public Sub ExportsPayTypesToCenterAndReplacesThemOnRerun()
        AddPayTypes()

        Assert.True(POSCalculateDataForExport.CalculatePaymentTypeForExport_ForCenterDB(dbUtil, shop, center, logFolder, resultText), resultText)
        Assert.True(POSCalculateDataForExport.CalculatePaymentTypeForExport_ForCenterDB(dbUtil, shop, center, logFolder, resultText), resultText)

        ' IsOtherReceipt arrives as IsStockOnly and IsAvailable as it is. Two runs still leave two
        ' rows.
        Assert.Equal({"1|Cash|1|1|0|0", "2|Credit card|0|1|1|1"}, Rows(center, "SELECT PayTypeID, PayTypeName, IsAvailable, IsSale, IsVAT, IsStockOnly FROM MasterData_PaymentType ORDER BY PayTypeID"))
        ' Data type 9, one log row per run.
        Assert.Equal({"9|1", "9|1"}, Rows(center, "SELECT DataType, Success FROM ExporttoCenterDB_Log"))
        ' logFolder gets exactly one file, and it holds the success line.
        Assert.Contains("Export Payment For CenterDB : Success.", IO.File.ReadAllText(IO.Directory.GetFiles(logFolder).Single()))
    End Sub

    <Fact>
    Public Sub AutoExportWritesItsLogRow()
        AddPayTypes()

        Assert.True(POSCalculateDataForExport.CalculatePaymentTypeForAutoExport_ForCenterDB(dbUtil, shop, center, "", resultText), resultText)

        Assert.Equal({"9|0|1"}, Rows(shop, "SELECT DataType, ShopID, DATE(LastExportDateTime) = CURDATE() FROM Export_AutoExportToCenterDBLog"))
        Assert.Equal({"2"}, Rows(center, "SELECT COUNT(*) FROM MasterData_PaymentType"))
    End Sub

    <Fact>
    Public Sub FailureRollsBackAndRecordsTheError()
        AddPayTypes()
        Exec(center, "INSERT INTO MasterData_PaymentType(PayTypeID, PayTypeName) VALUES (7, 'Kept')")
        ' Renaming IsStockOnly makes the insert fail.
        WhileRenamed(center, "MasterData_PaymentType", "IsStockOnly", Sub() Assert.False(POSCalculateDataForExport.CalculatePaymentTypeForExport_ForCenterDB(dbUtil, shop, center, "", resultText)))

        Assert.StartsWith("Add Payment Data Into DB", resultText)
        ' The row seeded beforehand is still the only one, so the failed run left the table as it
        ' was.
        Assert.Equal({"Kept"}, Rows(center, "SELECT PayTypeName FROM MasterData_PaymentType"))
        Assert.Equal({"0"}, Rows(center, "SELECT Success FROM ExporttoCenterDB_Log WHERE DataType = 9"))
        Assert.Equal({"1"}, Rows(shop, "SELECT COUNT(*) FROM ErrorDetail WHERE ErrorDetail LIKE '%Payment Data To CenterDB Failed%'"))
    End Sub
End Class
