' Works out the date windows for automatic export to a center database and moves inventory
' documents and their detail lines into the Inventory_Document and Inventory_DocumentDetail
' tables. The two date-range getters read the last-export logs and the SessionEndDayDetail table,
' and InsertAutoExportDataToCenterDBLog records how far an export got. For documents, the
' Get…ForCalculateData readers return joined source rows, the StringFor… builders turn each row
' into one value tuple, and the Add… methods wrap the tuples in an INSERT. The Delete… methods
' remove existing rows, and they and the Add… methods run on the caller's connection and
' transaction. All SQL is built by concatenation, so date arguments must already be SQL literals.
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports POSDBSQLFront
Imports pRoMiSeUtil

Partial Public Class CalculateDataSQL

    ''' <summary>
    ''' Finds the range of end-of-day-closed sessions that has not yet been exported for one shop.
    ''' First a lower bound comes from the export log. Then the upper bound becomes the day before
    ''' the earliest session that is still open (IsEndDay = 0). Finally both values are replaced by
    ''' the Min and Max closed session dates inside that range. Example: if the last logged sale day
    ''' is D and the first open session is on D+5, the window starts at D+1 and ends at D+4. The end
    ''' narrows further if closed sessions stop earlier. Date.MinValue in either output means no
    ''' session was found.
    ''' </summary>
    Public Shared Sub GetStartAndEndExportDateForSaleFromAutoExportToCenterDB(ByVal dbUtil As CDBUtil, _
                                                                              ByVal objCnn As MySqlConnection, _
                                                                              ByVal shopID As Integer, _
                                                                              ByVal dataType As Integer, _
                                                                              ByRef startDate As Date, _
                                                                              ByRef endDate As Date)
        Dim dt As DataTable
        Dim strSQL As String
        ' MAX without GROUP BY returns one row even when nothing matches, with a NULL value. An
        ' empty sale log therefore takes the IsDBNull branch, and startDate stays Date.MinValue.
        If dataType = POSCalculateDataForExport.EXPORTCENTERDB_DATATYPE_SALE Then
            strSQL = "Select Max(SaleDate) as SaleDate From Export_Sale_AutoExportToCenterDBLog Where ProductLevelID = " & shopID

            dt = dbUtil.List(strSQL, objCnn)
            If dt.Rows.Count = 0 Then
                startDate = Date.MinValue
            Else
                If (IsDBNull(dt.Rows(0).Item("SaleDate"))) Then
                    startDate = Date.MinValue
                Else
                    startDate = CDate(dt.Rows(0).Item("SaleDate"))
                    ' Starts the day after the last logged sale day, so that day is not sent
                    ' again.
                    startDate = startDate.AddDays(1)
                End If
            End If
        Else
            ' The other data types read the single log row that InsertAutoExportDataToCenterDBLog
            ' keeps per DataType and ShopID. Only the first row is used.
            strSQL = "Select * From Export_AutoExportToCenterDBLog Where DataType = " & dataType & " AND ShopID = " & shopID
            dt = dbUtil.List(strSQL, objCnn)
            If dt.Rows.Count = 0 Then
                startDate = Date.MinValue
            Else
                If (IsDBNull(dt.Rows(0).Item("LastExportDateTime"))) Then
                    startDate = Date.MinValue
                Else
                    startDate = CDate(dt.Rows(0).Item("LastExportDateTime"))
                    ' Truncating to the date means SessionDate >= startDate includes the day of
                    ' the last export itself.
                    startDate = startDate.Date
                End If
            End If

            ' The ten-year fallback applies only to non-sale types. In the sale branch a
            ' Date.MinValue start survives, and the session queries below then skip their lower
            ' bound.
            If startDate = Date.MinValue Then
                startDate = Now.AddYears(-10)
            End If
        End If

        ' Earliest session on or after startDate that has not been closed by end of day. It caps
        ' the window so that no partly finished day is exported.
        strSQL = "Select Min(SessionDate) as SessionDate From SessionEndDayDetail Where ProductLevelID = " & shopID & " AND IsEndDay = 0 " 'Get DATA in Detail
        If startDate <> Date.MinValue Then
            strSQL = strSQL & " AND SessionDate >= " & FormatDateForMySQL(startDate)
        End If

        dt = dbUtil.List(strSQL, objCnn)
        If dt.Rows.Count = 0 Then
            endDate = Date.MinValue
        Else
            ' No open session gives NULL here, so endDate stays Date.MinValue and the next query
            ' has no upper bound.
            If (IsDBNull(dt.Rows(0).Item("SessionDate"))) Then
                endDate = Date.MinValue
            Else
                endDate = CDate(dt.Rows(0).Item("SessionDate"))
                ' Stepping back one day excludes the first open session's day from the window.
                endDate = endDate.AddDays(-1)
            End If
        End If

        ' Both outputs are overwritten here. If the open-session cap falls before startDate, or no
        ' closed sessions lie in the range, MIN and MAX are NULL and both results become
        ' Date.MinValue.
        strSQL = "Select Max(SessionDate) as EndSessionDate, Min(SessionDate) as StartSessionDate From SessionEndDayDetail Where ProductLevelID = " & shopID & " AND IsEndDay = 1 " 'Get DATA in Summary
        If startDate <> Date.MinValue Then
            strSQL = strSQL & " AND SessionDate >= " & FormatDateForMySQL(startDate)
        End If
        If endDate <> Date.MinValue Then
            strSQL = strSQL & " AND SessionDate <= " & FormatDateForMySQL(endDate)
        End If

        dt = dbUtil.List(strSQL, objCnn)
        If dt.Rows.Count = 0 Then
            startDate = Date.MinValue
            endDate = Date.MinValue
        Else
            If (IsDBNull(dt.Rows(0).Item("StartSessionDate"))) Then
                startDate = Date.MinValue
            Else
                startDate = CDate(dt.Rows(0).Item("StartSessionDate"))
            End If

            If (IsDBNull(dt.Rows(0).Item("EndSessionDate"))) Then
                endDate = Date.MinValue
            Else
                endDate = CDate(dt.Rows(0).Item("EndSessionDate"))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps exactly one log row per DataType and ShopID by deleting and then inserting.
    ''' exportDateTime is placed unquoted, so it must be a ready SQL literal or expression. The
    ''' return value is sqlExecute's result for the insert only. The two statements run without a
    ''' transaction, so a failed insert leaves no row.
    ''' GetStartAndEndExportDateFromAutoExportToCenterDB then falls back to ten years back.
    ''' </summary>
    Public Shared Function InsertAutoExportDataToCenterDBLog(ByVal dbUtil As CDBUtil, _
                                                          ByVal objCnn As MySqlConnection, _
                                                          ByVal dataType As Integer, _
                                                          ByVal shopID As Integer, _
                                                          ByVal exportDateTime As String) As Integer

        Dim strSQL As String

        strSQL = "Delete From Export_AutoExportToCenterDBLog Where DataType = " & dataType & " AND ShopID = " & shopID
        dbUtil.sqlExecute(strSQL, objCnn)

        strSQL = "Insert INTO Export_AutoExportToCenterDBLog(DataType, ShopID, LastExportDateTime) " & _
                 "VALUES(" & dataType & ", " & shopID & ", " & exportDateTime & ") "

        Return dbUtil.sqlExecute(strSQL, objCnn)

    End Function

    ''' <summary>
    ''' Range for non-sale auto exports. The start is the logged LastExportDateTime, or ten years
    ''' before the local clock when there is no row or the value is NULL. The end is the database
    ''' server's current time. Both are cut to whole days. As a result, the day of the last export
    ''' and today are both inside the range.
    ''' </summary>
    Public Shared Sub GetStartAndEndExportDateFromAutoExportToCenterDB(ByVal dbUtil As CDBUtil, _
                                                                       ByVal objCnn As MySqlConnection, _
                                                                       ByVal dataType As Integer, _
                                                                       ByVal shopID As Integer, _
                                                                       ByRef startDate As Date, _
                                                                       ByRef endDate As Date)
        Dim dt As DataTable
        Dim strSQL As String

        strSQL = "Select * From Export_AutoExportToCenterDBLog Where DataType = " & dataType & " AND ShopID = " & shopID
        dt = dbUtil.List(strSQL, objCnn)
        If dt.Rows.Count = 0 Then
            startDate = Date.MinValue
        Else
            If (IsDBNull(dt.Rows(0).Item("LastExportDateTime"))) Then
                startDate = Date.MinValue
            Else
                startDate = CDate(dt.Rows(0).Item("LastExportDateTime"))
            End If
        End If

        If startDate = Date.MinValue Then
            startDate = Now.AddYears(-10)
        End If

        ' The end date comes from the server clock, while the ten-year fallback above uses the
        ' local clock.
        endDate = POSUtilSQL.GetServerCurrentDateTime(dbUtil, objCnn)
        ' Truncation happens after the fallback, so the outputs always carry no time of day.
        startDate = startDate.Date
        endDate = endDate.Date

    End Sub

    ''' <summary>
    ''' Removes one document header by its DocumentID and ShopID pair inside the caller's
    ''' transaction. Running this before AddDataForExportInventory_Document_CenterDB in the same
    ''' transaction replaces a document instead of duplicating it.
    ''' </summary>
    Public Shared Function DeleteExportInventory_Document(ByVal dbUtil As CDBUtil, _
                                                          ByVal objCnn As MySqlConnection, _
                                                          ByVal objTrans As MySqlTransaction, _
                                                          ByVal docID As Integer, _
                                                          ByVal docShopID As Integer) As Integer
        Dim strSQL As String
        strSQL = "Delete From Inventory_Document Where DocumentID = " & docID & " AND ShopID = " & docShopID
        Return dbUtil.sqlExecute(strSQL, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' groupOfAddDocument must be one or more tuples from
    ''' StringForExportInventory_Document_CenterDB. Each tuple needs its own parentheses, and the
    ''' tuples are joined by commas, because that builder returns bare values. The column list here
    ''' has 40 entries in the same order as that builder's 40 parameters.
    ''' </summary>
    Public Shared Function AddDataForExportInventory_Document_CenterDB(ByVal dbUtil As CDBUtil, _
                                                                       ByVal objCnn As MySqlConnection, _
                                                                       ByVal objTrans As MySqlTransaction, _
                                                                       ByVal groupOfAddDocument As String) As Integer
        Dim strSQL As String
        strSQL = "INSERT INTO Inventory_Document(DocumentID, ShopID, DocumentTypeID, DocumentTypeName, DocumentNo, " & _
                 "InventoryID, InventoryCode, InventoryName, FromInventoryID, FromInventoryCode, FromInventoryName, " & _
                 "ToInventoryID, ToInventoryCode, ToInventoryName, DocumentDate, DocumentStatus, DocumentStatusNote, " & _
                 "AlreadyReferFromOtherDocument, InvoiceRef, DocumentNote, TermOfPaymentID, TermOfPayment, DueDate, " & _
                 "ReferenceFromDocumentNo, ReferenceFromDocumentID, ReferenceFromDocumentShopID, VendorID, VendorCode, VendorName, " & _
                 "TaxPercent, DocumentTotalPriceBeforeVAT, DocumentTotalPriceVAT, DocumentDiscountPriceBeforeVAT, DocumentDiscountPriceVAT, " & _
                 "DocumentNetPriceBeforeVAT, DocumentNetPriceVAT, InputDate, ApproveDate, CancelDate, UpdateDate) VALUES " & groupOfAddDocument
        Return dbUtil.sqlExecute(strSQL, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Returns the value list for one Inventory_Document row, without surrounding parentheses, in
    ''' the column order used by AddDataForExportInventory_Document_CenterDB. Integers are
    ''' concatenated as they are.
    ''' </summary>
    Public Shared Function StringForExportInventory_Document_CenterDB(ByVal docID As Integer, ByVal docShopID As Integer, ByVal docType As Integer, _
                                                                      ByVal docTypeName As String, ByVal docNo As String, ByVal invID As Integer, _
                                                                      ByVal invCode As String, ByVal invName As String, ByVal fromInvID As Integer, _
                                                                      ByVal fromInvCode As String, ByVal fromInvName As String, ByVal toInvID As Integer, _
                                                                      ByVal toInvCode As String, ByVal toInvName As String, ByVal docDate As String, _
                                                                      ByVal docStatus As Integer, ByVal docStatusNote As String, ByVal alreadyReferFromOtherDoc As Integer, _
                                                                      ByVal invoiceRef As String, ByVal docNote As String, ByVal termOfPaymentID As Integer, _
                                                                      ByVal termOfPayment As String, ByVal dueDate As String, ByVal refDocNo As String, _
                                                                      ByVal refDocID As Integer, ByVal refDocShopID As Integer, ByVal vendorID As Integer, _
                                                                      ByVal vendorCode As String, ByVal vendorName As String, ByVal taxPercent As Decimal, _
                                                                      ByVal totalPriceBeforeVAT As Decimal, ByVal totalPriceVAT As Decimal, _
                                                                      ByVal discountPriceBeforeVAT As Decimal, ByVal discountPriceVAT As Decimal, _
                                                                      ByVal netPriceBeforeVAT As Decimal, ByVal netPriceVAT As Decimal, _
                                                                      ByVal inputDate As String, ByVal approveDate As String, _
                                                                      ByVal cancelDate As String, ByVal updateDate As String) As String
        Dim strSQL As String
        ' Text values are passed through ReplaceSuitableStringForSQL and wrapped in single quotes.
        ' Date values are inserted unquoted, so callers pass ready SQL literals or NULL. Decimals
        ' go through Str, which writes a period as the decimal separator whatever the culture.
        strSQL = docID & ", " & docShopID & ", " & docType & ", '" & ReplaceSuitableStringForSQL(docTypeName) & "', '" & _
                 ReplaceSuitableStringForSQL(docNo) & "', " & invID & ", '" & ReplaceSuitableStringForSQL(invCode) & "', '" & _
                 ReplaceSuitableStringForSQL(invName) & "', " & fromInvID & ", '" & ReplaceSuitableStringForSQL(fromInvCode) & "', '" & _
                 ReplaceSuitableStringForSQL(fromInvName) & "', " & toInvID & ", '" & ReplaceSuitableStringForSQL(toInvCode) & "', '" & _
                 ReplaceSuitableStringForSQL(toInvName) & "', " & docDate & ", " & docStatus & ", '" & _
                 ReplaceSuitableStringForSQL(docStatusNote) & "', " & alreadyReferFromOtherDoc & ", '" & _
                 ReplaceSuitableStringForSQL(invoiceRef) & "', '" & ReplaceSuitableStringForSQL(docNote) & "', " & _
                 termOfPaymentID & ", '" & ReplaceSuitableStringForSQL(termOfPayment) & "', " & dueDate & ", '" & _
                 ReplaceSuitableStringForSQL(refDocNo) & "', " & refDocID & ", " & refDocShopID & ", " & vendorID & ", '" & _
                 ReplaceSuitableStringForSQL(vendorCode) & "', '" & ReplaceSuitableStringForSQL(vendorName) & "', " & _
                 Str(taxPercent) & ", " & Str(totalPriceBeforeVAT) & ", " & Str(totalPriceVAT) & ", " & _
                 Str(discountPriceBeforeVAT) & ", " & Str(discountPriceVAT) & ", " & Str(netPriceBeforeVAT) & ", " & Str(netPriceVAT) & ", " & _
                 inputDate & ", " & approveDate & ", " & cancelDate & ", " & updateDate & " "
        ' Str puts a leading space before non-negative numbers, so 7.5 becomes " 7.5", which SQL
        ' ignores. The trailing space is likewise harmless inside a VALUES list.
        Return strSQL
    End Function

    ''' <summary>
    ''' Detail counterpart of DeleteExportInventory_Document. It removes every line of one document
    ''' so the lines can be re-inserted in the same transaction.
    ''' </summary>
    Public Shared Function DeleteExportInventory_DocumentDetail(ByVal dbUtil As CDBUtil, _
                                                                ByVal objCnn As MySqlConnection, _
                                                                ByVal objTrans As MySqlTransaction, _
                                                                ByVal docID As Integer, _
                                                                ByVal docShopID As Integer) As Integer
        Dim strSQL As String
        strSQL = "Delete From Inventory_DocumentDetail Where DocumentID = " & docID & " AND ShopID = " & docShopID
        Return dbUtil.sqlExecute(strSQL, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Builds the INSERT for detail tuples made by
    ''' StringForExportInventory_DocumentDetail_CenterDB. Tuples need the same parentheses and
    ''' commas as the header insert. dtDocDetailField decides whether the UpdateDate column is
    ''' present. The same table must be passed to the tuple builder, or the column count and the
    ''' value count will differ.
    ''' </summary>
    Public Shared Function AddDataForExportInventory_DocumentDetail_CenterDB(ByVal dbUtil As CDBUtil, _
                                                                             ByVal objCnn As MySqlConnection, _
                                                                             ByVal objTrans As MySqlTransaction, _
                                                                             ByVal dtDocDetailField As DataTable, _
                                                                             ByVal groupOfAddDetail As String) As Integer
        Dim strAddField As String = ""
        Dim strSQL As String
        ' UpdateDate is listed only when HasFieldInDataTable reports that field in
        ' dtDocDetailField.
        If HasFieldInDataTable(dtDocDetailField, "UpdateDate") Then
            strAddField &= ", UpdateDate "
        End If
        strSQL = "INSERT INTO Inventory_DocumentDetail(DocumentID, ShopID, DetailID, MaterialGroupID, MaterialGroupCode, MaterialGroupName, " & _
                 "MaterialDeptID, MaterialDeptCode, MaterialDeptName, MaterialID, MaterialCode, MaterialName, PricePerUnit, Amount, " & _
                 "TaxType, RetailPriceBeforeTax, RetailPriceTax, DiscountBeforeTax, DiscountTax, TotalNetPriceBeforeTax, TotalNetPriceTax, " & _
                 "UnitSmallAmount, UnitID, UnitName, UnitSmallID, UnitSmallName, UnitRatio, ExtraValue1, ExtraValue2, ExtraValue3, " & _
                 "ExtraValue4, ExtraValue5, ExtraText1, ExtraText2, ExtraText3, ExtraText4, ExtraText5, MovementInStock, InventoryID, " & _
                 "DocumentDate" & strAddField & ") VALUES " & groupOfAddDetail
        Return dbUtil.sqlExecute(strSQL, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Returns the value list for one Inventory_DocumentDetail row, without parentheses, in the
    ''' column order of AddDataForExportInventory_DocumentDetail_CenterDB. Text goes through
    ''' ReplaceSuitableStringForSQL and single quotes. Decimals go through Str, and docDate and
    ''' updateDate are placed unquoted as SQL literals.
    ''' </summary>
    Public Shared Function StringForExportInventory_DocumentDetail_CenterDB(ByVal dtDocDetailField As DataTable, ByVal docID As Integer, _
                                                                            ByVal docShopID As Integer, ByVal detailID As Integer, _
                                                                            ByVal materialGroupID As Integer, ByVal materialGroupCode As String, _
                                                                            ByVal materialGroupName As String, ByVal materialDeptID As Integer, _
                                                                            ByVal materialDeptCode As String, ByVal materialDeptName As String, _
                                                                            ByVal materialID As Integer, ByVal materialCode As String, _
                                                                            ByVal materialName As String, ByVal pricePerUnit As Decimal, _
                                                                            ByVal amount As Decimal, ByVal taxType As Integer, _
                                                                            ByVal retailPriceBeforeTax As Decimal, ByVal retailPriceTax As Decimal, _
                                                                            ByVal discountPriceBeforeTax As Decimal, ByVal discountPriceTax As Decimal, _
                                                                            ByVal netPriceBeforeTax As Decimal, ByVal netPriceTax As Decimal, _
                                                                            ByVal unitSmallAmount As Decimal, ByVal unitID As Integer, _
                                                                            ByVal unitName As String, ByVal unitSmallID As Integer, _
                                                                            ByVal unitSmallName As String, ByVal unitRatio As Decimal, _
                                                                            ByVal extraValue1 As Integer, ByVal extraValue2 As Integer, _
                                                                            ByVal extraValue3 As Integer, ByVal extraValue4 As Integer, _
                                                                            ByVal extraValue5 As Integer, ByVal extraText1 As String, _
                                                                            ByVal extraText2 As String, ByVal extraText3 As String, _
                                                                            ByVal extraText4 As String, ByVal extraText5 As String, _
                                                                            ByVal movementInStock As Integer, ByVal invID As Integer, _
                                                                            ByVal docDate As String, ByVal updateDate As String) As String
        Dim strAddValue As String = ""
        Dim strSQL As String
        ' The same field check as in the insert builder. When it fails, updateDate is ignored and
        ' the tuple ends at DocumentDate.
        If HasFieldInDataTable(dtDocDetailField, "UpdateDate") Then
            strAddValue = strAddValue & ", " & updateDate & " "
        End If
        strSQL = docID & ", " & docShopID & ", " & detailID & ", " & materialGroupID & ", '" & _
                 ReplaceSuitableStringForSQL(materialGroupCode) & "', '" & ReplaceSuitableStringForSQL(materialGroupName) & "', " & _
                 materialDeptID & ", '" & ReplaceSuitableStringForSQL(materialDeptCode) & "', '" & _
                 ReplaceSuitableStringForSQL(materialDeptName) & "', " & materialID & ", '" & _
                 ReplaceSuitableStringForSQL(materialCode) & "', '" & ReplaceSuitableStringForSQL(materialName) & "'," & _
                 Str(pricePerUnit) & ", " & Str(amount) & ", " & taxType & ", " & Str(retailPriceBeforeTax) & ", " & Str(retailPriceTax) & ", " & _
                 Str(discountPriceBeforeTax) & ", " & Str(discountPriceTax) & ", " & Str(netPriceBeforeTax) & ", " & Str(netPriceTax) & ", " & _
                 Str(unitSmallAmount) & ", " & unitID & ", '" & ReplaceSuitableStringForSQL(unitName) & "', " & _
                 unitSmallID & ", '" & ReplaceSuitableStringForSQL(unitSmallName) & "', " & Str(unitRatio) & ", " & _
                 extraValue1 & ", " & extraValue2 & ", " & extraValue3 & ", " & extraValue4 & ", " & extraValue5 & ", '" & _
                 ReplaceSuitableStringForSQL(extraText1) & "', '" & ReplaceSuitableStringForSQL(extraText2) & "', '" & _
                 ReplaceSuitableStringForSQL(extraText3) & "', '" & ReplaceSuitableStringForSQL(extraText4) & "', '" & _
                 ReplaceSuitableStringForSQL(extraText5) & "', " & movementInStock & ", " & invID & ", " & _
                 docDate & strAddValue & " "
        Return strSQL
    End Function

    ''' <summary>
    ''' Lists the documents of one inventory (ProductLevelID) for export, with display codes and
    ''' names joined in. Only documents with a non-zero DocumentNumber and DocumentStatus of at
    ''' least 2 are included. Results are ordered by DocumentDate and then UpdateDate. Only the
    ''' center-database path builds a query.
    ''' </summary>
    Public Shared Function GetAllDocumentForCalculateData(ByVal dbUtil As CDBUtil, _
                                                          ByVal objCnn As MySqlConnection, _
                                                          ByVal invID As Integer, _
                                                          ByVal startDate As String, _
                                                          ByVal endDate As String, _
                                                          ByVal forCenterDB As Boolean) As DataTable
        Dim strWhere As String = ""
        Dim strSQL As String
        ' startDate and endDate are inserted unquoted, so they must be ready SQL date literals. An
        ' empty string leaves that side of the range open.
        If startDate <> "" Then
            strWhere = strWhere & " AND d.DocumentDate >= " & startDate
        End If
        If endDate <> "" Then
            strWhere = strWhere & " AND d.DocumentDate <= " & endDate
        End If
        If forCenterDB = False Then
            strSQL = ""
        Else
            ' The INNER JOIN drops documents whose ProductLevelID has no ProductLevel row. The
            ' LEFT JOINs guarded by "<> 0" leave the To, From, vendor and term columns NULL when
            ' the ID is zero, without dropping the document. The DocumentType join takes the
            ' shop's row for ComputerID 0 and LangID 1.
            strSQL = "Select d.*, pl.ProductLevelCode as InventoryCode, pl.ProductLevelName as InventoryName, topl.ProductLevelCode as ToInventoryCode, " & _
                     " topl.ProductLevelName as ToInventoryName, frompl.ProductLevelCode as FromInventoryCode, frompl.ProductLevelName as FromInventoryName, " & _
                     " dt.MovementInStock, dt.DocumentTypeName, dt.DocumentTypeHeader, v.VendorCode, v.VendorName, tp.TermHeader From Document d INNER JOIN ProductLevel pl ON d.ProductLevelID = pl.ProductLevelID " & _
                     " LEFT OUTER JOIN DocumentType dt ON d.DocumentTypeID = dt.DocumentTypeID AND dt.ComputerID = 0 AND dt.ShopID = d.ShopID AND dt.LangID = 1 " & _
                     " LEFT OUTER JOIN ProductLevel topl ON d.ToInvID = topl.ProductLevelID AND d.ToInvID <> 0 " & _
                     " LEFT OUTER JOIN ProductLevel frompl ON d.FromInvID = frompl.ProductLevelID AND d.FromInvID <> 0 " & _
                     " LEFT OUTER JOIN Vendors v ON d.VendorID = v.VendorID AND d.VendorID <> 0 " & _
                     " LEFT OUTER JOIN TermOfPayment tp ON d.TermOfPayment = tp.TermOfPaymentID AND d.TermOfPayment <> 0 AND tp.LangID = 1" & _
                     " Where d.ProductLevelID = " & invID & " AND d.DocumentNumber <> 0 AND  d.DocumentStatus >= 2 " & strWhere & _
                     " Order By d.DocumentDate, d.UpdateDate "
        End If
        Return dbUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Single-document form of GetAllDocumentForCalculateData, with the same joins and columns. It
    ''' selects by DocumentID and ShopID, with no status, number or date filter, so cancelled or
    ''' draft documents are returned too.
    ''' </summary>
    Public Shared Function GetDocumentForCalculateData(ByVal dbUtil As CDBUtil, _
                                                       ByVal objCnn As MySqlConnection, _
                                                       ByVal docID As Integer, _
                                                       ByVal docShopID As Integer, _
                                                       ByVal forCenterDB As Boolean) As DataTable
        Dim strSQL As String
        If forCenterDB = False Then
            strSQL = ""
        Else
            strSQL = "Select d.*, pl.ProductLevelCode as InventoryCode, pl.ProductLevelName as InventoryName, topl.ProductLevelCode as ToInventoryCode, " & _
                     " topl.ProductLevelName as ToInventoryName, frompl.ProductLevelCode as FromInventoryCode, frompl.ProductLevelName as FromInventoryName, " & _
                     " dt.MovementInStock, dt.DocumentTypeName, dt.DocumentTypeHeader, v.VendorCode, v.VendorName, tp.TermHeader From Document d INNER JOIN ProductLevel pl ON d.ProductLevelID = pl.ProductLevelID " & _
                     " LEFT OUTER JOIN DocumentType dt ON d.DocumentTypeID = dt.DocumentTypeID AND dt.ComputerID = 0 AND dt.ShopID = d.ShopID AND dt.LangID = 1 " & _
                     " LEFT OUTER JOIN ProductLevel topl ON d.ToInvID = topl.ProductLevelID AND d.ToInvID <> 0 " & _
                     " LEFT OUTER JOIN ProductLevel frompl ON d.FromInvID = frompl.ProductLevelID AND d.FromInvID <> 0 " & _
                     " LEFT OUTER JOIN Vendors v ON d.VendorID = v.VendorID AND d.VendorID <> 0 " & _
                     " LEFT OUTER JOIN TermOfPayment tp ON d.TermOfPayment = tp.TermOfPaymentID AND d.TermOfPayment <> 0 AND tp.LangID = 1" & _
                     " Where d.DocumentID = " & docID & " AND d.ShopID = " & docShopID
        End If
        Return dbUtil.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Lists the detail lines of one document with material, department, group and unit information
    ''' joined in. The INNER JOIN on Materials drops lines whose ProductID has no material row.
    ''' dd.UnitID is matched to the large unit and dd.ProductUnit to the small unit. UnitRatio needs
    ''' both to match, so its ratio columns are NULL when either unit is missing.
    ''' </summary>
    Public Shared Function GetDocumentDeteailForCalculateData(ByVal dbUtil As CDBUtil, _
                                                              ByVal objCnn As MySqlConnection, _
                                                              ByVal docID As Integer, _
                                                              ByVal docShopID As Integer, _
                                                              ByVal forCenterDB As Boolean) As DataTable
        Dim strSQL As String
        If forCenterDB = False Then
            strSQL = ""
        Else
            strSQL = "Select dd.*, m.MaterialCode, m.MaterialName, md.MaterialDeptID, md.MaterialDeptCode, md.MaterialDeptName, " & _
                     " mg.MaterialGroupID, mg.MaterialGroupCode, mg.MaterialGroupName, ul.UnitLargeName, us.UnitSmallName, " & _
                     " ur.UnitLargeRatio, ur.UnitSmallRatio From DocDetail dd INNER JOIN Materials m ON dd.ProductID = m.MaterialID " & _
                     " LEFT OUTER JOIN MaterialDept md ON m.MaterialDeptID = md.MaterialDeptID " & _
                     " LEFT OUTER JOIN MaterialGroup mg ON md.MaterialGroupID = mg.MaterialGroupID " & _
                     " LEFT OUTER JOIN UnitLarge ul ON dd.UnitID = ul.UnitLargeID " & _
                     " LEFT OUTER JOIN UnitSmall us ON dd.ProductUnit = us.UnitSmallID " & _
                     " LEFT OUTER JOIN UnitRatio ur ON ul.UnitLargeID = ur.UnitLargeID AND us.UnitSmallID = ur.UnitSmallID" & _
                     " Where dd.DocumentID = " & docID & " AND dd.ShopID = " & docShopID
        End If
        Return dbUtil.List(strSQL, objCnn)
    End Function

End Class
