' Copies product, price and sale mode, material and unit, and payment type master data from the
' shop database into the center database, with one Friend function per group. Each function reads
' source rows through objCnn and turns every row into an export record with a private Set helper,
' which replaces some null text columns with empty strings. The function stops with False at the
' first row that fails to convert. Only when forCenterDB is True does it open a serializable
' transaction on objCenterCnn, call the matching delete routines, insert the records as multi-row
' value strings in batches, and commit once at the end. A failure rolls back, records the error in
' the shop database, the log folder and the center export log, and returns False with the stage
' name and exception text in resultText; on success resultText is empty.
Imports System.Text
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports POSDBSQLFront.POSUtilSQL
Imports pRoMiSeUtil.pRoMiSeUtil

Module CalculateProductMaterialPayTypeForExport
    ''' <summary>
    ''' Reads products in the date window together with their prices and sale modes, and builds
    ''' export records. On a center run it rewrites them in the center database inside one
    ''' transaction, logging under code 7. When forCenterDB is False no log file or center row is
    ''' written: the method only converts every row and returns True. A row that fails to convert
    ''' returns False before anything reaches the center database or its log.
    ''' </summary>
    Friend Function CalculateProductForExportProcess(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal forCenterDB As Boolean, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim strStartDate As String
        Dim strEndDate As String
        Dim strExportDate As String
        Dim strInsertDate As String
        Dim strText As String
        Dim strAddText As String
        Dim strValueText As String
        Dim strSql As String
        Dim dtProduct As DataTable
        Dim dtProductPrice As DataTable
        Dim dtSaleMode As DataTable
        Dim i As Integer
        Dim j As Integer
        Dim objTran As MySqlTransaction
        Dim rdExportProduct As Export_Product_Data
        Dim rdExportProductPrice As Export_ProductPrice_Data
        Dim lstExportProduct As List(Of Export_Product_Data)
        Dim lstExportProductPrice As List(Of Export_ProductPrice_Data)
        Dim batchBuilder As StringBuilder
        Dim isExecute As Boolean
        Dim updateDateStr As String

        ' The export timestamp comes from the center server clock on a center run and from the
        ' shop server otherwise. It is later written to the center log beside the finish time.
        If forCenterDB = True Then
            strExportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        Else
            strExportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        End If
        strText = "Get Product and ProductPrice Data For Export"
        strStartDate = FormatDateForMySQL(startDate)
        ' The end date is moved one day on before formatting, so a range of the 1st to the 10th
        ' reaches GetProductDetail as the 1st and the 11th.
        strEndDate = FormatDateForMySQL(endDate.AddDays(1))

        If forCenterDB = True Then
            WriteDataLogFile(writeLogFolder, strText, "")
        End If

        ' Both tables start empty and are handed to GetProductDetail; the price and sale mode
        ' stages below read whatever rows they hold afterwards.
        dtSaleMode = New DataTable
        dtProductPrice = New DataTable
        dtProduct = GetProductDetail(dbUtil, objCnn, strStartDate, strEndDate, dtProductPrice, dtSaleMode)

        strText = "Set Product Data And Add To List"
        If forCenterDB = True Then
            WriteDataLogFile(writeLogFolder, strText, "")
        End If
        lstExportProduct = New List(Of Export_Product_Data)
        rdExportProduct = New Export_Product_Data
        ' Each SetProductDataForExport call assigns a new record to rdExportProduct, so every list
        ' entry is its own record even though the variable is reused. The first failing row ends
        ' the method with its exception text in resultText.
        For i = 0 To dtProduct.Rows.Count - 1
            If SetProductDataForExport(dbUtil, objCnn, dtProduct.Rows(i), forCenterDB, rdExportProduct, resultText) = False Then
                Return False
            End If
            lstExportProduct.Add(rdExportProduct)
        Next

        strText = "Set ProductPrice And Add To List"
        If forCenterDB = True Then
            WriteDataLogFile(writeLogFolder, strText, "")
        End If
        lstExportProductPrice = New List(Of Export_ProductPrice_Data)
        rdExportProductPrice = New Export_ProductPrice_Data
        ' Price rows follow the same pattern. One bad price row also abandons the products already
        ' converted, since nothing has been written yet.
        For i = 0 To dtProductPrice.Rows.Count - 1
            If SetProductPriceDataForExport(dbUtil, objCnn, dtProductPrice.Rows(i), forCenterDB, rdExportProductPrice, resultText) = False Then
                Return False
            End If
            lstExportProductPrice.Add(rdExportProductPrice)
        Next

        strText = "Insert Product/ ProductPrice Data To DB"
        ' The insert date is read from the shop server through objCnn even on a center run, while
        ' the export and log times use the center clock. Every product row inserted in this run
        ' carries this one value.
        strInsertDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        ' The empty branch means a shop-only run writes nothing; all delete and insert work below
        ' happens only for the center database.
        If forCenterDB <> True Then
        Else
            If forCenterDB = True Then
                WriteDataLogFile(writeLogFolder, strText, "")
            End If
            ' Serializable isolation on the center connection. Every delete and insert below is
            ' given objTran, so the whole rewrite is committed or rolled back as one unit.
            objTran = objCenterCnn.BeginTransaction(IsolationLevel.Serializable)
            Try
                ' strText is reset before each stage so the catch block can report which stage
                ' failed.
                strText = "Delete Product/ ProductPrice Data Into DB"

                j = 0
                batchBuilder = New StringBuilder
                ' The loop runs one step past the last index: at i = Count nothing is appended and
                ' what remains in the builder is flushed before Exit For. The i = 0 test comes
                ' first, so an empty list deletes nothing. A batch goes out once j passes 3000,
                ' i.e. with 3001 IDs; 7000 products are deleted at i = 3001, 6002 and 7000 with
                ' 3001, 3001 and 998 IDs.
                For i = 0 To lstExportProduct.Count
                    If i = 0 Then
                        isExecute = False
                    ElseIf j > 3000 Then  'ลบแยก SQL 3000 record
                        isExecute = True
                    ElseIf i = lstExportProduct.Count Then
                        isExecute = True
                    Else
                        isExecute = False
                    End If

                    If isExecute = True Then
                        strSql = batchBuilder.ToString
                        If strSql <> "" Then
                            ' Drops the trailing ", " left by the last Append, so IDs 5, 9 and 12
                            ' are sent as "5, 9, 12".
                            strSql = Mid(strSql, 1, Len(strSql) - 2)
                            ' Only the IDs of products being re-exported are passed, unlike the
                            ' material, payment and sale mode deletes, which take no ID list.
                            DeleteExportProductMaster(dbUtil, objCenterCnn, objTran, strSql)
                        End If

                        batchBuilder = New StringBuilder
                        j = 0
                    End If
                    If i = lstExportProduct.Count Then
                        Exit For
                    End If
                    rdExportProduct = lstExportProduct.Item(i)

                    batchBuilder.Append(rdExportProduct.ProductID & ", ")
                    j += 1
                Next

                strText = "Add Product Data Into DB"
                batchBuilder = New StringBuilder
                j = 0
                ' Inserts use the same pattern with a limit of j > 1000, so each batch carries at
                ' most 1001 value groups: 2500 products go out at i = 1001, 2002 and 2500 as 1001,
                ' 1001 and 498 groups.
                For i = 0 To lstExportProduct.Count
                    If i = 0 Then
                        isExecute = False
                    ElseIf j > 1000 Then
                        isExecute = True
                    ElseIf i = lstExportProduct.Count Then
                        isExecute = True
                    Else
                        isExecute = False
                    End If

                    If isExecute = True Then
                        strValueText = batchBuilder.ToString
                        ' Removes the final ", " after the last ")". A flush never sees an empty
                        ' builder, because an empty list exits at i = 0 and every later flush
                        ' follows at least one Append.
                        strValueText = Mid(strValueText, 1, Len(strValueText) - 2)
                        AddDataForExportProduct_Product_ForCenterDB(dbUtil, objCenterCnn, objTran, strValueText)

                        batchBuilder = New StringBuilder
                        j = 0
                    End If
                    If i = lstExportProduct.Count Then
                        Exit For
                    End If
                    rdExportProduct = lstExportProduct.Item(i)

                    ' SetProductDataForExport maps a null UpdateDate column to Nothing; that case
                    ' is sent as the SQL keyword NULL, and real dates go through the date-time
                    ' formatter.
                    If rdExportProduct.UpdateDate = Nothing Then
                        updateDateStr = "NULL"
                    Else
                        updateDateStr = FormatDateTimeForMySQL(rdExportProduct.UpdateDate)
                    End If
                    ' Each record becomes one "(...), " group, with strInsertDate as the last
                    ' argument after the product's own fields.
                    batchBuilder.Append("(" & StringForExportProduct_Product_ForCenterDB(rdExportProduct.ProductID, rdExportProduct.ProductCode, rdExportProduct.ProductName, rdExportProduct.ProductDeptID, rdExportProduct.ProductDeptCode, rdExportProduct.ProductDeptName, rdExportProduct.ProductGroupID, rdExportProduct.ProductGroupCode, rdExportProduct.ProductGroupName, rdExportProduct.ProductSetType, rdExportProduct.VATType, rdExportProduct.HasServiceCharge, rdExportProduct.Activated, rdExportProduct.Deleted, updateDateStr, strInsertDate) & "), ")
                    j += 1
                Next

                strText = "Add ProductPrice Data Into DB"
                batchBuilder = New StringBuilder
                j = 0
                ' Prices are inserted in the same 1001-group batches, after all product batches,
                ' inside the same transaction.
                For i = 0 To lstExportProductPrice.Count
                    If i = 0 Then
                        isExecute = False
                    ElseIf j > 1000 Then
                        isExecute = True
                    ElseIf i = lstExportProductPrice.Count Then
                        isExecute = True
                    Else
                        isExecute = False
                    End If

                    If isExecute = True Then
                        strValueText = batchBuilder.ToString
                        strValueText = Mid(strValueText, 1, Len(strValueText) - 2)
                        AddDataForExportProduct_ProductPrice_ForCenterDB(dbUtil, objCenterCnn, objTran, strValueText)

                        batchBuilder = New StringBuilder
                        j = 0
                    End If
                    If i = lstExportProductPrice.Count Then
                        Exit For
                    End If
                    rdExportProductPrice = lstExportProductPrice.Item(i)

                    ' FromDate and ToDate go through the date formatter rather than the date-time
                    ' formatter used for UpdateDate.
                    batchBuilder.Append("(" & StringForExportProduct_ProductPrice_ForCenterDB(rdExportProductPrice.ProductPriceID, rdExportProductPrice.ProductID, rdExportProductPrice.ProductPrice, rdExportProductPrice.SaleMode, FormatDateForMySQL(rdExportProductPrice.FromDate), FormatDateForMySQL(rdExportProductPrice.ToDate)) & "), ")
                    j += 1
                Next

                ' Sale modes are cleared with no ID list, after the product and price inserts, and
                ' every row of dtSaleMode is then inserted.
                DeleteMasterSaleMode(dbUtil, objCenterCnn, objTran)

                strText = "Add Salemode Data Into DB"
                batchBuilder = New StringBuilder
                j = 0
                For i = 0 To dtSaleMode.Rows.Count
                    If i = 0 Then
                        isExecute = False
                    ElseIf j > 1000 Then
                        isExecute = True
                    ElseIf i = dtSaleMode.Rows.Count Then
                        isExecute = True
                    Else
                        isExecute = False
                    End If

                    If isExecute = True Then
                        strValueText = batchBuilder.ToString
                        strValueText = Mid(strValueText, 1, Len(strValueText) - 2)
                        AddDataForExportProduct_SaleMode_ForCenterDB(dbUtil, objCenterCnn, objTran, strValueText)

                        batchBuilder = New StringBuilder
                        j = 0
                    End If
                    If i = dtSaleMode.Rows.Count Then
                        Exit For
                    End If

                    ' A null name is replaced in dtSaleMode itself before CStr, because CStr on
                    ' DBNull throws. A null SaleModeID still throws in CInt and rolls back the
                    ' whole transaction.
                    If IsDBNull(dtSaleMode.Rows(i)("SaleModeName")) = True Then
                        dtSaleMode.Rows(i)("SaleModeName") = ""
                    End If
                    batchBuilder.Append("(" & StringForExportProduct_SaleMode_ForCenterDB(CInt(dtSaleMode.Rows(i)("SaleModeID")), CStr(dtSaleMode.Rows(i)("SaleModeName"))) & "), ")
                    j += 1
                Next


                ' The commit comes only after every batch of all three tables has gone out, so a
                ' failure at the sale mode stage also undoes the product and price changes.
                objTran.Commit()
                strText = "Success"

            Catch ex As Exception
                ' The rollback comes first. The error detail then goes to the shop database and
                ' the failure row to the center log, and that insert is not given objTran, so the
                ' record is not undone with the data.
                objTran.Rollback()
                resultText = strText & " : " & ex.ToString
                InsertErrorDetail(dbUtil, objCnn, "Calculate Data For Product Master Data To CenterDB Failed : " & resultText)
                WriteDataLogFile(writeLogFolder, resultText, "")
                strAddText = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
                InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 7, strExportDate, strAddText, resultText, 0)
                Return False
            End Try
        End If

        ' Reached after a commit or on a shop-only run. Only a center run writes the success row,
        ' with status 1 and the same code 7 used for failure.
        If forCenterDB = True Then
            strText = "Export Product And ProductPrice For CenterDB : Success."
            WriteDataLogFile(writeLogFolder, strText, "")
            strAddText = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
            InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 7, strExportDate, strAddText, "", 1)
        End If

        resultText = ""
        Return True
    End Function
    ''' <summary>
    ''' Same flow as the product export but with no date range: materials and their units are read,
    ''' converted and, on a center run, rewritten inside one serializable transaction and logged
    ''' under code 8. A shop-only run only converts the rows and returns True.
    ''' </summary>
    Friend Function CalculateMaterialForExportProcess(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal forCenterDB As Boolean, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim strExportDate As String
        Dim strInsertDate As String
        Dim strText As String
        Dim strAddText As String
        Dim strValueText As String
        Dim dtMaterial As DataTable
        Dim dtUnit As DataTable
        Dim i As Integer
        Dim j As Integer
        Dim objTran As MySqlTransaction
        Dim rdExportMaterial As Export_Material_Data
        Dim rdExportMaterialUnit As Export_MaterialUnit_Data
        Dim lstExportMaterial As List(Of Export_Material_Data)
        Dim lstExportMaterialUnit As List(Of Export_MaterialUnit_Data)
        Dim batchBuilder As StringBuilder
        Dim isExecute As Boolean
        Dim updateDateStr As String

        If forCenterDB = True Then
            strExportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        Else
            strExportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        End If
        strText = "Get Material and Unit Data For Export"
        If forCenterDB = True Then
            WriteDataLogFile(writeLogFolder, strText, "")
        End If

        ' dtUnit starts empty and is passed to GetMaterialDetail; the unit stage reads whatever
        ' rows it holds afterwards.
        dtUnit = New DataTable
        dtMaterial = GetMaterialDetail(dbUtil, objCnn, dtUnit)

        strText = "Set Material Data And Add To List"
        If forCenterDB = True Then
            WriteDataLogFile(writeLogFolder, strText, "")
        End If
        lstExportMaterial = New List(Of Export_Material_Data)
        rdExportMaterial = New Export_Material_Data
        ' Each conversion assigns a new record. The first failing material row returns False
        ' before any transaction is begun.
        For i = 0 To dtMaterial.Rows.Count - 1
            If SetMaterialDataForExport(dbUtil, objCnn, dtMaterial.Rows(i), forCenterDB, rdExportMaterial, resultText) = False Then
                Return False
            End If
            lstExportMaterial.Add(rdExportMaterial)
        Next


        strText = "Set Material Unit Data And Add To List"
        If forCenterDB = True Then
            WriteDataLogFile(writeLogFolder, strText, "")
        End If
        lstExportMaterialUnit = New List(Of Export_MaterialUnit_Data)
        rdExportMaterialUnit = New Export_MaterialUnit_Data
        For i = 0 To dtUnit.Rows.Count - 1
            If SetMaterialUnitDataForExport(dbUtil, objCnn, dtUnit.Rows(i), forCenterDB, rdExportMaterialUnit, resultText) = False Then
                Return False
            End If
            lstExportMaterialUnit.Add(rdExportMaterialUnit)
        Next

        strText = "Insert Material/ Unit Data To DB"
        ' As in the product export, the insert date comes from the shop clock while log times use
        ' the center clock.
        strInsertDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        If forCenterDB <> True Then
        Else
            If forCenterDB = True Then
                WriteDataLogFile(writeLogFolder, strText, "")
            End If
            objTran = objCenterCnn.BeginTransaction(IsolationLevel.Serializable)
            Try
                strText = "Delete Material Data Data Into DB"
                ' This delete takes no ID list. It runs inside objTran before the inserts, so a
                ' later failure brings the deleted rows back on rollback.
                DeleteExportMaterialMaster(dbUtil, objCenterCnn, objTran)

                strText = "Add Material Data Into DB"
                batchBuilder = New StringBuilder
                j = 0
                ' Material batches flush once j passes 3000, so each insert carries up to 3001
                ' groups: 4000 materials go out as 3001 and then 999.
                For i = 0 To lstExportMaterial.Count
                    If i = 0 Then
                        isExecute = False
                    ElseIf j > 3000 Then
                        isExecute = True
                    ElseIf i = lstExportMaterial.Count Then
                        isExecute = True
                    Else
                        isExecute = False
                    End If

                    If isExecute = True Then
                        strValueText = batchBuilder.ToString
                        strValueText = Mid(strValueText, 1, Len(strValueText) - 2)
                        AddDataForExportMaterial_Material_ForCenterDB(dbUtil, objCenterCnn, objTran, strValueText)

                        batchBuilder = New StringBuilder
                        j = 0
                    End If
                    If i = lstExportMaterial.Count Then
                        Exit For
                    End If
                    rdExportMaterial = lstExportMaterial.Item(i)

                    ' A null source UpdateDate arrives as Nothing and is sent as the SQL keyword
                    ' NULL.
                    If rdExportMaterial.UpdateDate = Nothing Then
                        updateDateStr = "NULL"
                    Else
                        updateDateStr = FormatDateTimeForMySQL(rdExportMaterial.UpdateDate)
                    End If
                    batchBuilder.Append("(" & StringForExportMaterial_Material_ForCenterDB(rdExportMaterial.MaterialID, rdExportMaterial.MaterialCode, rdExportMaterial.MaterialName, rdExportMaterial.MaterialDeptID, rdExportMaterial.MaterialDeptCode, rdExportMaterial.MaterialDeptName, rdExportMaterial.MaterialGroupID, rdExportMaterial.MaterialGroupCode, rdExportMaterial.MaterialGroupName, rdExportMaterial.TaxType, rdExportMaterial.UnitSmallID, rdExportMaterial.Deleted, updateDateStr, strInsertDate) & "), ")
                    j += 1
                Next

                strText = "Delete MaterialUnit Data Into DB"
                ' Units are deleted only after all material batches have gone out, still inside
                ' objTran.
                DeleteExportMaterialUnit(dbUtil, objCenterCnn, objTran)

                strText = "Add MaterialUnit Data Into DB"
                batchBuilder = New StringBuilder
                j = 0
                For i = 0 To lstExportMaterialUnit.Count
                    If i = 0 Then
                        isExecute = False
                    ElseIf j > 3000 Then
                        isExecute = True
                    ElseIf i = lstExportMaterialUnit.Count Then
                        isExecute = True
                    Else
                        isExecute = False
                    End If

                    If isExecute = True Then
                        strValueText = batchBuilder.ToString
                        strValueText = Mid(strValueText, 1, Len(strValueText) - 2)
                        AddDataForExportMaterial_Unit_ForCenterDB(dbUtil, objCenterCnn, objTran, strValueText)

                        batchBuilder = New StringBuilder
                        j = 0
                    End If
                    If i = lstExportMaterialUnit.Count Then
                        Exit For
                    End If
                    rdExportMaterialUnit = lstExportMaterialUnit.Item(i)

                    ' SetMaterialUnitDataForExport stores the source UnitLargeID as UnitID, and
                    ' both ratios are already integers here.
                    batchBuilder.Append("(" & StringForExportMaterial_Unit_ForCenterDB(rdExportMaterialUnit.UnitSmallID, rdExportMaterialUnit.UnitID, rdExportMaterialUnit.UnitSmallName, rdExportMaterialUnit.UnitLargeName, rdExportMaterialUnit.UnitSmallRatio, rdExportMaterialUnit.UnitLargeRatio) & "), ")
                    j += 1
                Next

                ' One commit covers the material delete and inserts and the unit delete and
                ' inserts.
                objTran.Commit()
                strText = "Success"

            Catch ex As Exception
                ' As in the product export, the rollback comes before the error is written to the
                ' shop database and the log rows, which are not given objTran.
                objTran.Rollback()
                resultText = strText & " : " & ex.ToString
                InsertErrorDetail(dbUtil, objCnn, "Calculate Data For Material/ Unit Data To CenterDB Failed : " & resultText)
                WriteDataLogFile(writeLogFolder, resultText, "")
                strAddText = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
                InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 8, strExportDate, strAddText, resultText, 0)
                Return False
            End Try
        End If

        If forCenterDB = True Then
            strText = "Export Material And Unit For CenterDB : Success."
            WriteDataLogFile(writeLogFolder, strText, "")
            strAddText = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
            InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 8, strExportDate, strAddText, "", 1)
        End If

        resultText = ""
        Return True
    End Function
    ''' <summary>
    ''' Builds one product export record in a fresh rsData. Null code and name columns for product,
    ''' department and group are replaced with "" in the source DataRow, so the caller's table
    ''' changes too. Null ID, flag or type columns are not replaced, so CInt throws and the method
    ''' returns False with the exception text. A null UpdateDate becomes Nothing.
    ''' </summary>
    Private Function SetProductDataForExport(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal rProductData As DataRow, ByVal forCenterDB As Boolean, ByRef rsData As Export_Product_Data, ByRef resultText As String) As Boolean
        rsData = New Export_Product_Data
        Try
            If IsDBNull(rProductData("ProductCode")) = True Then
                rProductData("ProductCode") = ""
            End If
            If IsDBNull(rProductData("ProductName")) = True Then
                rProductData("ProductName") = ""
            End If
            If IsDBNull(rProductData("ProductDeptCode")) = True Then
                rProductData("ProductDeptCode") = ""
            End If
            If IsDBNull(rProductData("ProductDeptName")) = True Then
                rProductData("ProductDeptName") = ""
            End If
            If IsDBNull(rProductData("ProductGroupCode")) = True Then
                rProductData("ProductGroupCode") = ""
            End If
            If IsDBNull(rProductData("ProductGroupName")) = True Then
                rProductData("ProductGroupName") = ""
            End If

            rsData.ProductID = CInt(rProductData("ProductID"))
            rsData.ProductCode = CStr(rProductData("ProductCode"))
            rsData.ProductName = CStr(rProductData("ProductName"))
            rsData.ProductDeptID = CInt(rProductData("ProductDeptID"))
            rsData.ProductDeptCode = CStr(rProductData("ProductDeptCode"))
            rsData.ProductDeptName = CStr(rProductData("ProductDeptName"))
            rsData.ProductGroupID = CInt(rProductData("ProductGroupID"))
            rsData.ProductGroupCode = CStr(rProductData("ProductGroupCode"))
            rsData.ProductGroupName = CStr(rProductData("ProductGroupName"))
            ' Source column names differ from the record fields here: ProductSet feeds
            ' ProductSetType and ProductActivate feeds Activated.
            rsData.ProductSetType = CInt(rProductData("ProductSet"))
            rsData.VATType = CInt(rProductData("VATType"))
            rsData.HasServiceCharge = CInt(rProductData("HasServiceCharge"))
            rsData.Activated = CInt(rProductData("ProductActivate"))
            rsData.Deleted = CInt(rProductData("Deleted"))
            If IsDBNull(rProductData("UpdateDate")) = True Then
                rsData.UpdateDate = Nothing
            Else
                rsData.UpdateDate = CDate(rProductData("UpdateDate"))
            End If
        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try

        resultText = ""
        Return True
    End Function
    ''' <summary>
    ''' One ProductPrice row. A null ID, price or date makes the method return False.
    ''' </summary>
    Private Function SetProductPriceDataForExport(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal rPriceData As DataRow, ByVal forCenterDB As Boolean, ByRef rsData As Export_ProductPrice_Data, ByRef resultText As String) As Boolean
        ' rsData is replaced before the Try, so after a failure the caller's variable holds a new,
        ' partly filled record.
        rsData = New Export_ProductPrice_Data
        Try
            rsData.ProductPriceID = CInt(rPriceData("ProductPriceID"))
            rsData.ProductID = CInt(rPriceData("ProductID"))
            rsData.SaleMode = CInt(rPriceData("SaleMode"))
            ' CDec keeps the price as Decimal, so fractional prices are not rounded here.
            rsData.ProductPrice = CDec(rPriceData("ProductPrice"))
            rsData.FromDate = CDate(rPriceData("FromDate"))
            rsData.ToDate = CDate(rPriceData("ToDate"))
        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try

        resultText = ""
        Return True
    End Function
    ''' <summary>
    ''' Material version of the product conversion: the six code and name columns are defaulted to
    ''' "" in the source row, and a null ID or flag column makes CInt throw, so the method returns
    ''' False.
    ''' </summary>
    Private Function SetMaterialDataForExport(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal rMaterialData As DataRow, ByVal forCenterDB As Boolean, ByRef rsData As Export_Material_Data, ByRef resultText As String) As Boolean
        rsData = New Export_Material_Data
        Try
            If IsDBNull(rMaterialData("MaterialCode")) = True Then
                rMaterialData("MaterialCode") = ""
            End If
            If IsDBNull(rMaterialData("MaterialName")) = True Then
                rMaterialData("MaterialName") = ""
            End If
            If IsDBNull(rMaterialData("MaterialDeptCode")) = True Then
                rMaterialData("MaterialDeptCode") = ""
            End If
            If IsDBNull(rMaterialData("MaterialDeptName")) = True Then
                rMaterialData("MaterialDeptName") = ""
            End If
            If IsDBNull(rMaterialData("MaterialGroupCode")) = True Then
                rMaterialData("MaterialGroupCode") = ""
            End If
            If IsDBNull(rMaterialData("MaterialGroupName")) = True Then
                rMaterialData("MaterialGroupName") = ""
            End If

            rsData.MaterialID = CInt(rMaterialData("MaterialID"))
            rsData.MaterialCode = CStr(rMaterialData("MaterialCode"))
            rsData.MaterialName = CStr(rMaterialData("MaterialName"))
            rsData.MaterialDeptID = CInt(rMaterialData("MaterialDeptID"))
            rsData.MaterialDeptCode = CStr(rMaterialData("MaterialDeptCode"))
            rsData.MaterialDeptName = CStr(rMaterialData("MaterialDeptName"))
            rsData.MaterialGroupID = CInt(rMaterialData("MaterialGroupID"))
            rsData.MaterialGroupCode = CStr(rMaterialData("MaterialGroupCode"))
            rsData.MaterialGroupName = CStr(rMaterialData("MaterialGroupName"))
            ' The source column MaterialTaxType feeds the TaxType field.
            rsData.TaxType = CInt(rMaterialData("MaterialTaxType"))
            rsData.UnitSmallID = CInt(rMaterialData("UnitSmallID"))
            rsData.Deleted = CInt(rMaterialData("Deleted"))
            If IsDBNull(rMaterialData("UpdateDate")) = True Then
                rsData.UpdateDate = Nothing
            Else
                rsData.UpdateDate = CDate(rMaterialData("UpdateDate"))
            End If
        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try

        resultText = ""
        Return True
    End Function
    ''' <summary>
    ''' Only the two unit names are defaulted to ""; IDs and ratios must be present or the row
    ''' fails.
    ''' </summary>
    Private Function SetMaterialUnitDataForExport(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal rUnitData As DataRow, ByVal forCenterDB As Boolean, ByRef rsData As Export_MaterialUnit_Data, ByRef resultText As String) As Boolean
        rsData = New Export_MaterialUnit_Data
        Try
            If IsDBNull(rUnitData("UnitSmallName")) = True Then
                rUnitData("UnitSmallName") = ""
            End If

            If IsDBNull(rUnitData("UnitLargeName")) = True Then
                rUnitData("UnitLargeName") = ""
            End If

            rsData.UnitSmallID = CInt(rUnitData("UnitSmallID"))
            rsData.UnitID = CInt(rUnitData("UnitLargeID"))
            rsData.UnitSmallName = CStr(rUnitData("UnitSmallName"))
            rsData.UnitLargeName = CStr(rUnitData("UnitLargeName"))
            ' CInt rounds a fractional ratio to the nearest integer with ties going to the even
            ' value, so 2.5 becomes 2 and 3.5 becomes 4. A value outside the Integer range throws
            ' and fails the row.
            rsData.UnitSmallRatio = CInt(rUnitData("UnitSmallRatio"))
            rsData.UnitLargeRatio = CInt(rUnitData("UnitLargeRatio"))
        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try

        resultText = ""
        Return True
    End Function
    ''' <summary>
    ''' Only DisplayName is defaulted to "". TypeID feeds PayTypeID and IsOtherReceipt feeds
    ''' IsStockOnly; any other null column fails the row.
    ''' </summary>
    Private Function SetPaymentTypeDataForExport(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal rPayTypeData As DataRow, ByVal forCenterDB As Boolean, ByRef rpData As Export_PaymentType_Data, ByRef resultText As String) As Boolean
        rpData = New Export_PaymentType_Data
        Try

            If IsDBNull(rPayTypeData("DisplayName")) = True Then
                rPayTypeData("DisplayName") = ""
            End If

            rpData.PayTypeID = CInt(rPayTypeData("TypeID"))
            rpData.PayTypeName = CStr(rPayTypeData("DisplayName"))
            rpData.IsSale = CInt(rPayTypeData("IsSale"))
            rpData.IsVAT = CInt(rPayTypeData("IsVAT"))
            rpData.IsStockOnly = CInt(rPayTypeData("IsOtherReceipt"))
            rpData.IsAvailable = CInt(rPayTypeData("IsAvailable"))

        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try

        resultText = ""
        Return True
    End Function
    ''' <summary>
    ''' Payment type export with no date range. It follows the same convert-then-rewrite flow as the
    ''' material export and logs under code 9; a shop-only run only converts the rows.
    ''' </summary>
    Friend Function CalculatePayTypeForExportProcess(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal forCenterDB As Boolean, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim strExportDate As String
        Dim strInsertDate As String
        Dim strText As String
        Dim strAddText As String
        Dim strValueText As String
        Dim dtPayType As DataTable
        Dim i As Integer
        Dim j As Integer
        Dim objTran As MySqlTransaction
        Dim rdExportPaymentType As Export_PaymentType_Data
        Dim lstExportPaymentType As List(Of Export_PaymentType_Data)
        Dim batchBuilder As StringBuilder
        Dim isExecute As Boolean

        If forCenterDB = True Then
            strExportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        Else
            strExportDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        End If
        strText = "Get PayType Data For Export"
        If forCenterDB = True Then
            WriteDataLogFile(writeLogFolder, strText, "")
        End If

        ' Unlike the other two exports, no extra table is passed in; GetPaymentType returns the
        ' only table this method reads.
        dtPayType = GetPaymentType(dbUtil, objCnn)
        strText = "Set PayType Data And Add To List"
        If forCenterDB = True Then
            WriteDataLogFile(writeLogFolder, strText, "")
        End If
        lstExportPaymentType = New List(Of Export_PaymentType_Data)
        rdExportPaymentType = New Export_PaymentType_Data
        For i = 0 To dtPayType.Rows.Count - 1
            If SetPaymentTypeDataForExport(dbUtil, objCnn, dtPayType.Rows(i), forCenterDB, rdExportPaymentType, resultText) = False Then
                Return False
            End If
            lstExportPaymentType.Add(rdExportPaymentType)
        Next

        strText = "Insert Payment Data To DB"
        ' The shop clock supplies the insert date carried by every payment row, while log times
        ' use the center clock.
        strInsertDate = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        If forCenterDB <> True Then
        Else
            If forCenterDB = True Then
                WriteDataLogFile(writeLogFolder, strText, "")
            End If
            objTran = objCenterCnn.BeginTransaction(IsolationLevel.Serializable)
            Try
                strText = "Delete Payment Data Data Into DB"
                ' All payment rows are cleared with no ID list before the inserts, inside objTran.
                DeleteExportPaymentMaster(dbUtil, objCenterCnn, objTran)

                strText = "Add Payment Data Into DB"
                batchBuilder = New StringBuilder
                j = 0
                ' Batches flush once j passes 3000, so each insert carries up to 3001 payment
                ' groups, and an empty list inserts nothing.
                For i = 0 To lstExportPaymentType.Count
                    If i = 0 Then
                        isExecute = False
                    ElseIf j > 3000 Then
                        isExecute = True
                    ElseIf i = lstExportPaymentType.Count Then
                        isExecute = True
                    Else
                        isExecute = False
                    End If

                    If isExecute = True Then
                        strValueText = batchBuilder.ToString
                        strValueText = Mid(strValueText, 1, Len(strValueText) - 2)
                        AddDataForExportPaymentMaster_ForCenterDB(dbUtil, objCenterCnn, objTran, strValueText)

                        batchBuilder = New StringBuilder
                        j = 0
                    End If
                    If i = lstExportPaymentType.Count Then
                        Exit For
                    End If
                    rdExportPaymentType = lstExportPaymentType.Item(i)

                    ' IsAvailable is passed before IsSale, IsVAT and IsStockOnly, which is not the
                    ' order the fields are filled in the helper, so changes here must follow the
                    ' parameter order of StringForExportPaymentMaster_ForCenterDB.
                    batchBuilder.Append("(" & StringForExportPaymentMaster_ForCenterDB(rdExportPaymentType.PayTypeID, rdExportPaymentType.PayTypeName, rdExportPaymentType.IsAvailable, rdExportPaymentType.IsSale, rdExportPaymentType.IsVAT, rdExportPaymentType.IsStockOnly, strInsertDate) & "), ")
                    j += 1
                Next

                objTran.Commit()
                strText = "Success"

            Catch ex As Exception
                ' The rollback runs first; the error record and log rows written after it are not
                ' given objTran.
                objTran.Rollback()
                resultText = strText & " : " & ex.ToString
                InsertErrorDetail(dbUtil, objCnn, "Calculate Data For Payment Data To CenterDB Failed : " & resultText)
                WriteDataLogFile(writeLogFolder, resultText, "")
                strAddText = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
                InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 9, strExportDate, strAddText, resultText, 0)
                Return False
            End Try
        End If

        ' Only a center run writes the success row, with status 1 and the same code 9 used for
        ' failure.
        If forCenterDB = True Then
            strText = "Export Payment For CenterDB : Success."
            WriteDataLogFile(writeLogFolder, strText, "")
            strAddText = FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
            InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, 9, strExportDate, strAddText, "", 1)
        End If

        resultText = ""
        Return True
    End Function

End Module
