' Recalculates inventory documents and, when the target is the center database, rewrites each
' document and its detail lines into the center's export tables.
' CalculateInventoryDataForExportProcess walks the supplied document rows and hands each one to
' CalculateInventoryDataForExport. That function reads the VAT decimal and year settings, builds
' an Export_CalDocument_Data through SetDocumentDataForExport, and fills its DocDetailList and
' totals through ExportInventory_CalculateListOfDocumentDetail. Only after both of those have run
' does it open a transaction on the center connection to delete the old copy and insert the new
' one. The first document that fails stops the run, and for a center run one log entry with a
' success flag is written for the whole batch.
Imports POSDBSQLFront.POSUtilSQL
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl.CDBUtil

Module CalculateInventoryForExport

    ''' <summary>
    ''' Exports every row of dtDocForCalculateData in order and returns False at the first document
    ''' that fails, leaving resultText holding the prefixed error. Documents before it were
    ''' committed by their own transactions and stay in place. On success resultText is cleared.
    ''' With an empty table the loop does nothing, and a center run still logs a success entry.
    ''' </summary>
    Friend Function CalculateInventoryDataForExportProcess(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, _
                                                           ByVal dtDocForCalculateData As DataTable, ByVal forCenterDB As Boolean, _
                                                           ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim rowIndex As Integer
        Dim showText As String
        Dim exportProcessDateTime As String

        ' The start time comes from the server of the connection the run targets, so for the
        ' center both the start and end times logged below are center-server clock readings.
        If forCenterDB Then
            exportProcessDateTime = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
        Else
            exportProcessDateTime = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))
        End If

        ' The loop has no retry; one failing row ends the whole batch through the Return inside
        ' it.
        For rowIndex = 0 To dtDocForCalculateData.Rows.Count - 1
            If forCenterDB Then
                showText = "Export Inventory Data For DocumentID = " & dtDocForCalculateData.Rows(rowIndex)("DocumentID") & ", ShopID = " & dtDocForCalculateData.Rows(rowIndex)("ShopID")
                WriteDataLogFile(writeLogFolder, showText, "")
            End If
            ' resultText is passed ByRef so the callee's error text can be wrapped with the
            ' DocumentID and ShopID below.
            If (Not CalculateInventoryDataForExport(dbUtil, objCnn, objCenterCnn, dtDocForCalculateData.Rows(rowIndex), _
                                                    forCenterDB, writeLogFolder, resultText)) Then
                resultText = "Calculate Inventory Data For Export Failed For DocumentID = " & dtDocForCalculateData.Rows(rowIndex)("DocumentID") & ", ShopID = " & _
                    dtDocForCalculateData.Rows(rowIndex)("ShopID") & " : " & resultText
                ' Only a center run writes the failure to the log file and the center log table; a
                ' local run reports failure through the return value and resultText alone.
                If forCenterDB Then
                    WriteDataLogFile(writeLogFolder, resultText, " ")

                    Dim endProcessDateTime As String = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
                    ' Records the failed batch with flag 0 and the error text, using the start
                    ' time captured before the loop.
                    CalculateDataSQL.InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, _
                                                              2, _
                                                              exportProcessDateTime, endProcessDateTime, resultText, _
                                                              0)
                End If

                Return False
            End If
        Next

        If forCenterDB Then
            showText = "Export Inventory Data For CenterDB : Success"
            WriteDataLogFile(writeLogFolder, showText, " ")

            Dim endProcessDateTime As String = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCenterCnn))
            ' The success entry uses the same start time, an empty message and flag 1.
            CalculateDataSQL.InsertExportDataToCenterDBLog_ForCenterDB(dbUtil, objCenterCnn, _
                                                      2, _
                                                      exportProcessDateTime, endProcessDateTime, "", _
                                                      1)
        End If
        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Exports one document row. It gathers settings, builds the document and its detail lines in
    ''' memory, and writes them only for the center target. A local run computes everything and then
    ''' returns True without writing. A missing Inventory_Document table on the center counts as
    ''' success, so the batch continues.
    ''' </summary>
    Private Function CalculateInventoryDataForExport(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal objCenterCnn As MySqlConnection, ByVal rDocData As DataRow, _
                                                     ByVal forCenterDB As Boolean, ByVal writeLogFolder As String, ByRef resultText As String) As Boolean
        Dim objTran As MySqlTransaction
        Dim docDetailData As Export_CalDocDetail_Data
        Dim findDocData As Export_CalDocument_Data
        Dim tableInfo As DataTable
        Dim tableSetting As DataTable
        Dim noDecimal As Integer
        Dim yearSetting As Integer

        ' A local run reads its settings from objCnn and needs no table info. A center run reads
        ' both from objCenterCnn, after checking that the center holds the export table.
        If Not forCenterDB Then
            tableInfo = New DataTable
            tableSetting = CalculateDataSQL.GetExportSaleSetting(dbUtil, objCnn)
        Else
            'Check temp Table to import
            If Not POSDBSQLFront.POSUtilSQL.IsTableExist(dbUtil, objCenterCnn, "Inventory_Document") Then
                resultText = "No Inventory_Document Table"
                WriteDataLogFile(writeLogFolder, resultText, " ")
                ' Returning True lets CalculateInventoryDataForExportProcess move to the next row
                ' instead of aborting the batch; the message set here only reaches the log file.
                Return True
            End If

            ' The detail table's column info is handed to the CalculateDataSQL string builder for
            ' every detail row and to the batched insert. The local path uses an empty table
            ' because it never inserts.
            tableInfo = POSDBSQLFront.POSUtilSQL.GetTableInfo(dbUtil, objCenterCnn, "Inventory_DocumentDetail")
            tableSetting = CalculateDataSQL.GetExportSaleSetting(dbUtil, objCenterCnn)
        End If

        ' A missing setting row and a stored 0 both fall back to 2 digits; for example,
        ' NoDecimalDigitForCalculateVAT = 0 gives noDecimal = 2. This digit count drives every
        ' rounding in the detail calculation.
        If tableSetting.Rows.Count = 0 Then
            noDecimal = 0
        Else
            noDecimal = tableSetting.Rows(0)("NoDecimalDigitForCalculateVAT")
        End If
        If noDecimal = 0 Then
            noDecimal = 2
        End If

        ' tableSetting is reused for the main properties, which are read from objCnn even in a
        ' center run. With no row the year setting is 1, and the value is used only for building
        ' document numbers.
        tableSetting = GetMainProperty(dbUtil, objCnn)
        If tableSetting.Rows.Count = 0 Then
            yearSetting = 1
        Else
            yearSetting = tableSetting.Rows(0)("YearSetting")
        End If

        findDocData = New Export_CalDocument_Data

        ' SetDocumentDataForExport takes findDocData ByRef and assigns a new instance, so the one
        ' created just above is replaced.
        If Not SetDocumentDataForExport(dbUtil, objCnn, rDocData, yearSetting, noDecimal, _
                                        forCenterDB, findDocData, resultText) Then
            If forCenterDB Then WriteDataLogFile(writeLogFolder, resultText, " ")
            Return False
        End If

        ' Only the date part, which is stamped on every detail row below.
        Dim docDate As String = pRoMiSeUtil.pRoMiSeUtil.FormatDateForMySQL(findDocData.DocumentDate)

        Dim processText As String = "Calculate DocumentDetail List"
        ' Must run after SetDocumentDataForExport because it needs DocumentID, ShopID and
        ' TaxPercent. It fills DocDetailList and resets the document totals that the insert
        ' strings read.
        ExportInventory_CalculateListOfDocumentDetail(dbUtil, objCnn, noDecimal, forCenterDB, findDocData)

        Dim exportProcessDateTime As String

        ' One timestamp per document, taken from objCnn's server, is written into the detail rows
        ' and the document row so that they share the same export time.
        exportProcessDateTime = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(GetServerCurrentDateTime(dbUtil, objCnn))

        ' When forCenterDB is False this branch is empty: the calculated document is dropped and
        ' the function returns True.
        If Not forCenterDB Then
        Else
            Dim docStatus As String = ""
            Dim dueDate, inputDate, approveDate, cancelDate As String

            ' A date left at Nothing by SetDocumentDataForExport, because its column was DBNull,
            ' is passed as the text NULL, so the insert gets a null instead of a formatted default
            ' date.
            If CBool(findDocData.DueDate = Nothing) Then
                dueDate = "NULL"
            Else
                dueDate = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(findDocData.DueDate)
            End If
            If CBool(findDocData.InputDate = Nothing) Then
                inputDate = "NULL"
            Else
                inputDate = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(findDocData.InputDate)
            End If
            If CBool(findDocData.ApproveDate = Nothing) Then
                approveDate = "NULL"
            Else
                approveDate = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(findDocData.ApproveDate)
            End If
            If CBool(findDocData.CancelDate = Nothing) Then
                cancelDate = "NULL"
            Else
                cancelDate = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(findDocData.CancelDate)
            End If

            ''Add Document Data Into DB
            objTran = objCenterCnn.BeginTransaction(IsolationLevel.Serializable)
            ' The old document and its details are deleted before the inserts inside one
            ' serializable transaction. A rerun therefore replaces the center copy, and any
            ' failure rolls back both deletes and any inserts already made.
            Try

                processText = "Delete Current Document Data Into DB"
                CalculateDataSQL.DeleteExportInventory_Document(dbUtil, objCenterCnn, objTran, _
                                                                findDocData.DocumentID, findDocData.ShopID)

                processText = "Delete Current DocumentDetail Into DB"
                CalculateDataSQL.DeleteExportInventory_DocumentDetail(dbUtil, objCenterCnn, objTran, _
                                                                      findDocData.DocumentID, findDocData.ShopID)

                processText = "Add Document Data Into DB"
                Dim strInsertDocDetail As New System.Text.StringBuilder
                Dim countDocDetail As Integer = 0
                Dim runID As Integer
                Dim IsInsertNow As Boolean
                Dim strInsertDocDetailProcess As String
                ' Status 99 is marked VOID. Every other status gets an empty text, including the 2
                ' that SetDocumentDataForExport assigns for source statuses 3 and 4.
                Select Case findDocData.DocumentStatusID
                    Case 2 ' Remove Draft Document Status
                        docStatus = ""
                    Case 99 ' if status is void
                        docStatus = "VOID"
                    Case Else
                        docStatus = ""
                End Select

                ' Runs one step past the last index, and that extra pass only flushes the
                ' remaining rows. A flush happens when more than 30 rows are buffered, so full
                ' batches hold 31 rows. Example: 70 lines flush 31 rows at runID 31, 31 more at
                ' runID 62, then 8 at runID 70. With no lines only runID 0 runs and no detail
                ' insert is made.
                For runID = 0 To findDocData.DocDetailList.Count
                    If runID = 0 Then
                        IsInsertNow = False
                    ElseIf countDocDetail > 30 Then
                        IsInsertNow = True
                    ElseIf runID = findDocData.DocDetailList.Count Then
                        IsInsertNow = True
                    Else
                        IsInsertNow = False
                    End If

                    If IsInsertNow Then
                        strInsertDocDetailProcess = strInsertDocDetail.ToString
                        ' Each buffered row ends with a comma and a space, so dropping the last
                        ' two characters leaves a row list that ends at the closing parenthesis.
                        strInsertDocDetailProcess = Mid(strInsertDocDetailProcess, 1, Len(strInsertDocDetailProcess) - 2)
                        CalculateDataSQL.AddDataForExportInventory_DocumentDetail_CenterDB(dbUtil, objCenterCnn, objTran, _
                                                                                           tableInfo, strInsertDocDetailProcess)
                        ' A fresh builder and a zero count start the next batch.
                        strInsertDocDetail = New System.Text.StringBuilder
                        countDocDetail = 0
                    End If


                    ' The sentinel pass has no list item, so only real indexes append a row.
                    If runID <> findDocData.DocDetailList.Count Then
                        docDetailData = findDocData.DocDetailList.Item(runID)

                        strInsertDocDetail.Append("(" & CalculateDataSQL.StringForExportInventory_DocumentDetail_CenterDB(tableInfo, _
                                                                                                                          findDocData.DocumentID, findDocData.ShopID, _
                                                                                                                          docDetailData.DetailID, docDetailData.MaterialGroupID, docDetailData.MaterialGroupCode, docDetailData.MaterialGroupName, docDetailData.MaterialDeptID, _
                                                                                                                          docDetailData.MaterialDeptCode, docDetailData.MaterialDeptName, docDetailData.MaterialID, _
                                                                                                                          docDetailData.MaterialCode, docDetailData.MaterialName, docDetailData.PricePerUnit, docDetailData.Amount, _
                                                                                                                          docDetailData.TaxType, docDetailData.TotalRetailPriceBeforeVAT, docDetailData.TotalRetailPriceVAT, _
                                                                                                                          docDetailData.DiscountPriceBeforeVAT, docDetailData.DiscountPriceVAT, _
                                                                                                                          docDetailData.NetPriceBeforeVAT, docDetailData.NetPriceVAT, _
                                                                                                                          docDetailData.UnitSmallAmount, _
                                                                                                                          docDetailData.UnitID, docDetailData.UnitName, _
                                                                                                                          docDetailData.UnitSmallID, docDetailData.UnitSmallName, _
                                                                                                                          docDetailData.UnitRatio, _
                                                                                                                          docDetailData.ExtraValue1, docDetailData.ExtraValue2, docDetailData.ExtraValue3, _
                                                                                                                          docDetailData.ExtraValue4, docDetailData.ExtraValue5, _
                                                                                                                          docDetailData.ExtraText1, docDetailData.ExtraText2, docDetailData.ExtraText3, _
                                                                                                                          docDetailData.ExtraText4, docDetailData.ExtraText5, _
                                                                                                                          docDetailData.MovementInStock, findDocData.InventoryID, docDate, exportProcessDateTime) & "), ")

                        countDocDetail += 1
                    End If
                Next

                processText = "Add Export_Inventory_Document Into DB"

                ' The document row is built after the loop, from the totals summed in
                ' ExportInventory_CalculateListOfDocumentDetail and the same docDate and export
                ' time as the details.
                strInsertDocDetailProcess = "(" & CalculateDataSQL.StringForExportInventory_Document_CenterDB(findDocData.DocumentID, findDocData.ShopID, _
                                                                                                              findDocData.DocumentTypeID, findDocData.DocumentTypeName, findDocData.DocumentNo, _
                                                                                                              findDocData.InventoryID, findDocData.InventoryCode, findDocData.InventoryName, _
                                                                                                              findDocData.FromInventoryID, findDocData.FromInventoryCode, findDocData.FromInventoryName, _
                                                                                                              findDocData.ToInventoryID, findDocData.ToInventoryCode, findDocData.ToInventoryName, _
                                                                                                              docDate, findDocData.DocumentStatusID, docStatus, findDocData.AlreadyReferFromOtherDocument, _
                                                                                                              findDocData.InvoiceRef, findDocData.DocumentNote, findDocData.TermOfPaymentID, findDocData.TermOfPayment, dueDate, _
                                                                                                              findDocData.RefFromDocumentNo, findDocData.RefFromDocumentID, findDocData.RefFromDocumentShopID, _
                                                                                                              findDocData.VendorID, findDocData.VendorCode, findDocData.VendorName, _
                                                                                                              findDocData.TaxPercent, findDocData.TotalRetailPriceBeforeVAT, findDocData.TotalRetailPriceVAT, _
                                                                                                              findDocData.DiscountPriceBeforeVAT, findDocData.DiscountPriceVAT, _
                                                                                                              findDocData.DocumentNetPriceBeforeVAT, findDocData.DocumentNetPriceVAT, _
                                                                                                              inputDate, approveDate, cancelDate, exportProcessDateTime) & ") "

                CalculateDataSQL.AddDataForExportInventory_Document_CenterDB(dbUtil, objCenterCnn, objTran, _
                                                                             strInsertDocDetailProcess)

                ' Commits only after every detail batch and the document row have been added.
                objTran.Commit()
                processText = "Success"
            Catch ex As Exception
                ' processText names the last step started, so the message shows where it failed;
                ' during the detail batch loop it still reads Add Document Data Into DB. The error
                ' detail is recorded through objCnn, outside the rolled-back center transaction.
                objTran.Rollback()
                resultText = processText & " : " & ex.ToString
                InsertErrorDetail(dbUtil, objCnn, "Calculate Data For Export To CenterDB Failed : " & resultText)

                WriteDataLogFile(writeLogFolder, resultText, " ")
                Return False
            End Try
        End If
        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Copies one document row into a fresh Export_CalDocument_Data. DBNull text columns are first
    ''' overwritten with empty strings, and a DBNull MovementInStock with 0, in the caller's row
    ''' itself, so those values stay in dtDocForCalculateData. Any conversion error is caught and
    ''' returned as False with the exception text.
    ''' </summary>
    Private Function SetDocumentDataForExport(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal rDocData As DataRow, _
                                              ByVal yearSetting As Integer, ByVal noDecimalDigit As Decimal, _
                                              ByVal forCenterDB As Boolean, ByRef docData As Export_CalDocument_Data, ByRef resultText As String) As Boolean
        docData = New Export_CalDocument_Data
        Dim tmpStatus As Integer

        Try
            If IsDBNull(rDocData("DocumentTypeHeader")) Then rDocData("DocumentTypeHeader") = ""
            If IsDBNull(rDocData("DocumentTypeName")) Then rDocData("DocumentTypeName") = ""
            If IsDBNull(rDocData("InventoryCode")) Then rDocData("InventoryCode") = ""
            If IsDBNull(rDocData("ToInventoryCode")) Then rDocData("ToInventoryCode") = ""
            If IsDBNull(rDocData("FromInventoryCode")) Then rDocData("FromInventoryCode") = ""
            If IsDBNull(rDocData("InventoryName")) Then rDocData("InventoryName") = ""
            If IsDBNull(rDocData("ToInventoryName")) Then rDocData("ToInventoryName") = ""
            If IsDBNull(rDocData("FromInventoryName")) Then rDocData("FromInventoryName") = ""
            If IsDBNull(rDocData("VendorCode")) Then rDocData("VendorCode") = ""
            If IsDBNull(rDocData("VendorName")) Then rDocData("VendorName") = ""
            If IsDBNull(rDocData("InvoiceRef")) Then rDocData("InvoiceRef") = ""
            If IsDBNull(rDocData("Remark")) Then rDocData("Remark") = ""
            If IsDBNull(rDocData("TermHeader")) Then rDocData("TermHeader") = ""
            If IsDBNull(rDocData("MovementInStock")) Then rDocData("MovementInStock") = 0

            ' The remaining columns are assigned through implicit conversion; a DBNull in any of
            ' them that was not defaulted above throws and is caught below.
            docData.DocumentID = rDocData("DocumentID")
            docData.ShopID = rDocData("ShopID")
            docData.DocumentTypeID = rDocData("DocumentTypeID")
            docData.DocumentTypeName = rDocData("DocumentTypeName")
            docData.DocumentDate = rDocData("DocumentDate")
            ' The document number is composed by GetDocumentHeader from the type header, year,
            ' month, running number and yearSetting.
            docData.DocumentNo = pRoMiSeUtil.pRoMiSeUtil.GetDocumentHeader(rDocData("DocumentTypeHeader"), rDocData("DocumentYear"), rDocData("DocumentMonth"), rDocData("DocumentNumber"), yearSetting)

            docData.DocumentStatusID = CInt(rDocData("DocumentStatus"))

            ' Statuses 3 and 4 are reported as status 2 with AlreadyReferFromOtherDocument = 1,
            ' and a nonzero ReceiveBy also sets the flag to 1 whatever the status. Example: status
            ' 4 with ReceiveBy 0 gives status 2 and flag 1; status 1 with ReceiveBy 5 keeps status
            ' 1 and flag 1.
            tmpStatus = 0
            Select Case docData.DocumentStatusID
                Case 3, 4
                    tmpStatus = 1
                    docData.DocumentStatusID = 2
            End Select

            If rDocData("ReceiveBy") <> 0 Then
                tmpStatus = 1
            End If

            docData.AlreadyReferFromOtherDocument = tmpStatus

            docData.InventoryID = rDocData("ProductLevelID")
            docData.InventoryCode = rDocData("InventoryCode")
            docData.InventoryName = rDocData("InventoryName")
            docData.FromInventoryID = rDocData("FromInvID")
            docData.FromInventoryCode = rDocData("FromInventoryCode")
            docData.FromInventoryName = rDocData("FromInventoryName")
            docData.ToInventoryID = rDocData("ToInvID")
            docData.ToInventoryCode = rDocData("ToInventoryCode")
            docData.ToInventoryName = rDocData("ToInventoryName")
            docData.InvoiceRef = rDocData("InvoiceRef")
            docData.DocumentNote = rDocData("Remark")
            docData.TermOfPaymentID = rDocData("TermOfPayment")
            docData.TermOfPayment = rDocData("TermHeader")
            ' DBNull dates become Nothing, which CalculateInventoryDataForExport later writes as
            ' NULL.
            If Not IsDBNull(rDocData("DueDate")) Then
                docData.DueDate = rDocData("DueDate")
            Else
                docData.DueDate = Nothing
            End If
            docData.RefFromDocumentID = rDocData("DocumentIDRef")
            docData.RefFromDocumentShopID = rDocData("DocIDRefShopID")
            ' The referenced document's number is looked up only for a nonzero reference ID; 0
            ' skips the lookup and leaves an empty text.
            If docData.RefFromDocumentID <> 0 Then
                docData.RefFromDocumentNo = CalculateDataSQL.GetDocumentNumberHeader(dbUtil, objCnn, docData.RefFromDocumentID, docData.RefFromDocumentShopID, 1, yearSetting)
            Else
                docData.RefFromDocumentNo = ""
            End If
            docData.VendorID = rDocData("VendorID")
            docData.VendorCode = rDocData("VendorCode")
            docData.VendorName = rDocData("VendorName")
            docData.TaxPercent = rDocData("VATPercent")
            If Not IsDBNull(rDocData("InsertDate")) Then
                docData.InputDate = rDocData("InsertDate")
            Else
                docData.InputDate = Nothing
            End If
            If Not IsDBNull(rDocData("ApproveDate")) Then
                docData.ApproveDate = rDocData("ApproveDate")
            Else
                docData.ApproveDate = Nothing
            End If
            If Not IsDBNull(rDocData("CancelDate")) Then
                docData.CancelDate = rDocData("CancelDate")
            Else
                docData.CancelDate = Nothing
            End If

            ' Totals are left at Nothing here. ExportInventory_CalculateListOfDocumentDetail
            ' resets them to 0 and sums them from the detail lines.
            docData.TotalRetailPriceBeforeVAT = Nothing
            docData.TotalRetailPriceVAT = Nothing
            docData.DiscountPriceBeforeVAT = Nothing
            docData.DiscountPriceVAT = Nothing
            docData.DocumentNetPriceBeforeVAT = Nothing
            docData.DocumentNetPriceVAT = Nothing
            ' Copied onto each detail line later.
            docData.MovementInStock = rDocData("MovementInStock")

        Catch ex As Exception
            resultText = ex.ToString
            Return False
        End Try
        resultText = ""
        Return True
    End Function

    ''' <summary>
    ''' Loads the document's detail rows and turns each one into an Export_CalDocDetail_Data.
    ''' Retail, discount and net amounts are split into before-VAT and VAT parts, and each line's
    ''' parts are added into the document totals. The list and totals are rebuilt from scratch on
    ''' every call, so a second call does not double the sums.
    ''' </summary>
    Private Sub ExportInventory_CalculateListOfDocumentDetail(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, _
                                                              ByVal noDecimalDigit As Integer, ByVal forCenterDB As Boolean, _
                                                              ByRef docData As Export_CalDocument_Data)
        docData.DocDetailList = New List(Of Export_CalDocDetail_Data)

        Dim tmpDiscountPrice, tmpUnitRatio As Decimal

        ' A TaxPercent of 0 is treated as 7, and the document row is then written with that rate.
        If docData.TaxPercent = 0 Then
            docData.TaxPercent = 7
        End If

        docData.TotalRetailPriceBeforeVAT = 0
        docData.TotalRetailPriceVAT = 0
        docData.DiscountPriceBeforeVAT = 0
        docData.DiscountPriceVAT = 0
        docData.DocumentNetPriceBeforeVAT = 0
        docData.DocumentNetPriceVAT = 0

        Dim currentDocDetailData As Export_CalDocDetail_Data
        Dim tmpTable As DataTable
        ' Detail rows are always read over objCnn, with forCenterDB passed through to the query
        ' helper.
        tmpTable = CalculateDataSQL.GetDocumentDeteailForCalculateData(dbUtil, objCnn, docData.DocumentID, docData.ShopID, forCenterDB)

        For rowIndex As Integer = 0 To tmpTable.Rows.Count - 1

            ' DBNull names, codes, and group or dept IDs become empty strings or 0 in the fetched
            ' table, so the assignments below do not fail on DBNull.
            If IsDBNull(tmpTable.Rows(rowIndex)("MaterialName")) Then tmpTable.Rows(rowIndex)("MaterialName") = ""
            If IsDBNull(tmpTable.Rows(rowIndex)("MaterialCode")) Then tmpTable.Rows(rowIndex)("MaterialCode") = ""
            If IsDBNull(tmpTable.Rows(rowIndex)("MaterialGroupID")) Then tmpTable.Rows(rowIndex)("MaterialGroupID") = 0
            If IsDBNull(tmpTable.Rows(rowIndex)("MaterialGroupCode")) Then tmpTable.Rows(rowIndex)("MaterialGroupCode") = ""
            If IsDBNull(tmpTable.Rows(rowIndex)("MaterialGroupName")) Then tmpTable.Rows(rowIndex)("MaterialGroupName") = ""
            If IsDBNull(tmpTable.Rows(rowIndex)("MaterialDeptID")) Then tmpTable.Rows(rowIndex)("MaterialDeptID") = 0
            If IsDBNull(tmpTable.Rows(rowIndex)("MaterialDeptCode")) Then tmpTable.Rows(rowIndex)("MaterialDeptCode") = ""
            If IsDBNull(tmpTable.Rows(rowIndex)("MaterialDeptName")) Then tmpTable.Rows(rowIndex)("MaterialDeptName") = ""
            If IsDBNull(tmpTable.Rows(rowIndex)("UnitLargeName")) Then tmpTable.Rows(rowIndex)("UnitLargeName") = ""
            If IsDBNull(tmpTable.Rows(rowIndex)("UnitSmallName")) Then tmpTable.Rows(rowIndex)("UnitSmallName") = ""
            If IsDBNull(tmpTable.Rows(rowIndex)("ExtraText1")) Then tmpTable.Rows(rowIndex)("ExtraText1") = ""
            If IsDBNull(tmpTable.Rows(rowIndex)("ExtraText2")) Then tmpTable.Rows(rowIndex)("ExtraText2") = ""
            If IsDBNull(tmpTable.Rows(rowIndex)("ExtraText3")) Then tmpTable.Rows(rowIndex)("ExtraText3") = ""
            If IsDBNull(tmpTable.Rows(rowIndex)("ExtraText4")) Then tmpTable.Rows(rowIndex)("ExtraText4") = ""
            If IsDBNull(tmpTable.Rows(rowIndex)("ExtraText5")) Then tmpTable.Rows(rowIndex)("ExtraText5") = ""

            currentDocDetailData = New Export_CalDocDetail_Data

            docData.DocDetailList.Add(currentDocDetailData)

            currentDocDetailData.DetailID = tmpTable.Rows(rowIndex)("DocDetailID")
            currentDocDetailData.MaterialGroupID = tmpTable.Rows(rowIndex)("MaterialGroupID")
            currentDocDetailData.MaterialGroupCode = tmpTable.Rows(rowIndex)("MaterialGroupCode")
            currentDocDetailData.MaterialGroupName = tmpTable.Rows(rowIndex)("MaterialGroupName")
            currentDocDetailData.MaterialDeptID = tmpTable.Rows(rowIndex)("MaterialDeptID")
            currentDocDetailData.MaterialDeptCode = tmpTable.Rows(rowIndex)("MaterialDeptCode")
            currentDocDetailData.MaterialDeptName = tmpTable.Rows(rowIndex)("MaterialDeptName")
            currentDocDetailData.MaterialID = tmpTable.Rows(rowIndex)("ProductID")
            currentDocDetailData.MaterialCode = tmpTable.Rows(rowIndex)("MaterialCode")
            currentDocDetailData.MaterialName = tmpTable.Rows(rowIndex)("MaterialName")
            ' Amount is rounded with the pattern GetDecimalPositionString gives for
            ' noDecimalDigit; the retail and unit-ratio calculations below use this rounded value.
            currentDocDetailData.Amount = Format(tmpTable.Rows(rowIndex)("ProductAmount"), pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit))
            currentDocDetailData.TaxType = tmpTable.Rows(rowIndex)("ProductTaxType")

            ' The percent discount, discount amount, tax and net price are rounded in place in the
            ' row before they are compared or copied.
            tmpTable.Rows(rowIndex)("ProductDiscount") = Format(tmpTable.Rows(rowIndex)("ProductDiscount"), pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit))
            tmpTable.Rows(rowIndex)("ProductDiscountAmount") = Format(tmpTable.Rows(rowIndex)("ProductDiscountAmount"), pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit))
            tmpTable.Rows(rowIndex)("ProductTax") = Format(tmpTable.Rows(rowIndex)("ProductTax"), pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit))
            tmpTable.Rows(rowIndex)("ProductNetPrice") = Format(tmpTable.Rows(rowIndex)("ProductNetPrice"), pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit))
            ' A percent discount wins over a fixed discount amount. Example with two digits:
            ' amount 2, price 50 and discount 10 give 2 * 50 * 10 / 100 = 10.00. With discount 0
            ' and a discount amount of 5, the line uses 5.
            If tmpTable.Rows(rowIndex)("ProductDiscount") <> 0 Then
                tmpDiscountPrice = Format((tmpTable.Rows(rowIndex)("ProductAmount") * tmpTable.Rows(rowIndex)("ProductPricePerUnit") * tmpTable.Rows(rowIndex)("ProductDiscount") / 100), _
                                          pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit))
            ElseIf tmpTable.Rows(rowIndex)("ProductDiscountAmount") <> 0 Then
                tmpDiscountPrice = tmpTable.Rows(rowIndex)("ProductDiscountAmount")
            Else
                tmpDiscountPrice = 0
            End If

            currentDocDetailData.PricePerUnit = Format(tmpTable.Rows(rowIndex)("ProductPricePerUnit"), pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit))
            ' Gross amount times price. It stays as the retail figure for tax types 0 and 2 when
            ' there is a discount. It is replaced by NetPrice when there is none, and by the
            ' before-VAT price plus VAT for other tax types.
            currentDocDetailData.TotalRetailPrice = Format(currentDocDetailData.Amount * currentDocDetailData.PricePerUnit, pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit))

            currentDocDetailData.DiscountPrice = tmpDiscountPrice
            currentDocDetailData.NetPriceBeforeVAT = Format(tmpTable.Rows(rowIndex)("ProductNetPrice"), pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit))
            currentDocDetailData.NetPriceVAT = Format(tmpTable.Rows(rowIndex)("ProductTax"), pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit))
            currentDocDetailData.NetPrice = currentDocDetailData.NetPriceBeforeVAT + currentDocDetailData.NetPriceVAT

            ' Without a discount the retail figures are set equal to the net figures, so the line
            ' adds zero to the document discount totals.
            If currentDocDetailData.DiscountPrice = 0 Then
                currentDocDetailData.TotalRetailPrice = currentDocDetailData.NetPrice
                currentDocDetailData.TotalRetailPriceBeforeVAT = currentDocDetailData.NetPriceBeforeVAT
                currentDocDetailData.TotalRetailPriceVAT = currentDocDetailData.NetPriceVAT
                currentDocDetailData.DiscountPrice = 0
                currentDocDetailData.DiscountPriceBeforeVAT = 0
                currentDocDetailData.DiscountPriceVAT = 0
            Else
                ' With a discount, retail VAT is derived per tax type, and the discount is what
                ' remains after subtracting the net parts. Example for tax type 1 at 7%: 2 × 50
                ' gives retail 100. If CalculateProductVATWithDecimalPosition returns 7.00, retail
                ' becomes 107. With net 90 + 6.30 the discount is 10.70, split into 10.00 before
                ' VAT and 0.70 VAT.
                Select Case currentDocDetailData.TaxType
                    Case 0 'Non VAT
                        currentDocDetailData.TotalRetailPriceBeforeVAT = currentDocDetailData.TotalRetailPrice
                        currentDocDetailData.TotalRetailPriceVAT = 0
                    Case 2 'Include VAT
                        ' For tax type 2 the gross already holds VAT, so the VAT part is taken out
                        ' of it and the before-VAT part is the remainder.
                        currentDocDetailData.TotalRetailPriceVAT = pRoMiSeUtil.pRoMiSeUtil.CalculateVATFor4Digit(currentDocDetailData.TotalRetailPrice, docData.TaxPercent, noDecimalDigit)
                        currentDocDetailData.TotalRetailPriceBeforeVAT = currentDocDetailData.TotalRetailPrice - currentDocDetailData.TotalRetailPriceVAT

                    Case Else '1 is exclude VAT
                        currentDocDetailData.TotalRetailPriceVAT = pRoMiSeUtil.pRoMiSeUtil.CalculateProductVATWithDecimalPosition(currentDocDetailData.TotalRetailPrice, docData.TaxPercent, noDecimalDigit)
                        currentDocDetailData.TotalRetailPriceBeforeVAT = currentDocDetailData.TotalRetailPrice
                        currentDocDetailData.TotalRetailPrice = currentDocDetailData.TotalRetailPriceBeforeVAT + currentDocDetailData.TotalRetailPriceVAT
                End Select

                currentDocDetailData.DiscountPrice = currentDocDetailData.TotalRetailPrice - currentDocDetailData.NetPrice
                currentDocDetailData.DiscountPriceBeforeVAT = currentDocDetailData.TotalRetailPriceBeforeVAT - currentDocDetailData.NetPriceBeforeVAT
                currentDocDetailData.DiscountPriceVAT = currentDocDetailData.TotalRetailPriceVAT - currentDocDetailData.NetPriceVAT
            End If

            ' Document totals are running sums of the rounded line parts. The document net totals
            ' come from the line net figures, not from retail minus discount.
            With docData
                .TotalRetailPriceBeforeVAT = .TotalRetailPriceBeforeVAT + currentDocDetailData.TotalRetailPriceBeforeVAT
                .TotalRetailPriceVAT = .TotalRetailPriceVAT + currentDocDetailData.TotalRetailPriceVAT
                .DiscountPriceBeforeVAT = .DiscountPriceBeforeVAT + currentDocDetailData.DiscountPriceBeforeVAT
                .DiscountPriceVAT = .DiscountPriceVAT + currentDocDetailData.DiscountPriceVAT

                .DocumentNetPriceBeforeVAT = .DocumentNetPriceBeforeVAT + currentDocDetailData.NetPriceBeforeVAT
                .DocumentNetPriceVAT = .DocumentNetPriceVAT + currentDocDetailData.NetPriceVAT
            End With
            currentDocDetailData.UnitSmallAmount = Format(tmpTable.Rows(rowIndex)("UnitSmallAmount"), pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit))
            currentDocDetailData.UnitID = tmpTable.Rows(rowIndex)("UnitID")
            currentDocDetailData.UnitName = tmpTable.Rows(rowIndex)("UnitLargeName")
            currentDocDetailData.UnitSmallID = tmpTable.Rows(rowIndex)("ProductUnit")
            currentDocDetailData.UnitSmallName = tmpTable.Rows(rowIndex)("UnitSmallName")

            ' Small units per large unit. With a nonzero amount it is UnitSmallAmount / Amount,
            ' e.g. 24 / 2 = 12. Otherwise UnitSmallRatio / UnitLargeRatio is used when both are
            ' present, and a zero UnitLargeRatio is set to 1 so the division cannot fail. If
            ' either ratio is DBNull the value stays 1.
            tmpUnitRatio = 1
            If currentDocDetailData.Amount <> 0 Then
                tmpUnitRatio = currentDocDetailData.UnitSmallAmount / currentDocDetailData.Amount
            ElseIf (Not IsDBNull(tmpTable.Rows(rowIndex)("UnitSmallRatio"))) And (Not IsDBNull(tmpTable.Rows(rowIndex)("UnitLargeRatio"))) Then
                If tmpTable.Rows(rowIndex)("UnitLargeRatio") = 0 Then tmpTable.Rows(rowIndex)("UnitLargeRatio") = 1
                tmpUnitRatio = tmpTable.Rows(rowIndex)("UnitSmallRatio") / tmpTable.Rows(rowIndex)("UnitLargeRatio")
            End If
            currentDocDetailData.UnitRatio = Format(tmpUnitRatio, pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit))

            currentDocDetailData.ExtraValue1 = tmpTable.Rows(rowIndex)("ExtraValue1")
            currentDocDetailData.ExtraValue2 = tmpTable.Rows(rowIndex)("ExtraValue2")
            currentDocDetailData.ExtraValue3 = tmpTable.Rows(rowIndex)("ExtraValue3")
            currentDocDetailData.ExtraValue4 = tmpTable.Rows(rowIndex)("ExtraValue4")
            currentDocDetailData.ExtraValue5 = tmpTable.Rows(rowIndex)("ExtraValue5")
            currentDocDetailData.ExtraText1 = tmpTable.Rows(rowIndex)("ExtraText1")
            currentDocDetailData.ExtraText2 = tmpTable.Rows(rowIndex)("ExtraText2")
            currentDocDetailData.ExtraText3 = tmpTable.Rows(rowIndex)("ExtraText3")
            currentDocDetailData.ExtraText4 = tmpTable.Rows(rowIndex)("ExtraText4")
            currentDocDetailData.ExtraText5 = tmpTable.Rows(rowIndex)("ExtraText5")
            ' Every line inherits the document's stock movement value.
            currentDocDetailData.MovementInStock = docData.MovementInStock
        Next

    End Sub

End Module
