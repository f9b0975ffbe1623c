' Copies redeem-point orders and master data (products, prices, sale modes, materials, units,
' payment types, shops, product groups and departments) from the local database into center-side
' tables. Get methods read the source rows, returning one table and filling others through ByRef
' parameters. StringFor methods turn one row into a VALUES tuple without its outer parentheses,
' and AddDataFor methods put the column list in front of a caller-built group of parenthesized,
' comma-joined tuples and run it on the caller's transaction. Delete methods clear center tables
' and should run on the same transaction before the matching inserts, so the clear and the reload
' commit or roll back together.
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports pRoMiSeUtil.pRoMiSeUtil

Imports POSDBSQLFront.FrontSQL
Imports POSDBSQLFront.CenterTransactionSQL
Imports POSDBSQLFront.CenterMasterSQL
Imports POSDBSQLFront.CenterDashBoardSQL

Partial Public Class CalculateDataSQL

#Region "Export Member to Center DB"

    ''' <summary>
    ''' Writes many redeem detail rows in a single INSERT. groupOfRedeemDetail must hold at least
    ''' one tuple, because an empty group leaves nothing after VALUES. Its tuples must come from
    ''' StringForExportMember_RedeemOrderDetail_ForCenterDB, built with the same dtRedeemOrderField,
    ''' so that their column count matches the list here.
    ''' </summary>
    Public Shared Function AddDataForExportMember_RedeemOrderDetail_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, _
                                                                                ByVal dtRedeemOrderField As DataTable, _
                                                                                ByVal groupOfRedeemDetail As String) As Integer

        Dim extraField As String = ""
        ' The same UpdateDate test decides whether
        ' StringForExportMember_RedeemOrderDetail_ForCenterDB appends a value. Passing different
        ' tables to the two methods would give a column list and tuples of different lengths.
        If HasFieldInDataTable(dtRedeemOrderField, "UpdateDate") Then
            extraField += ", UpdateDate "
        End If

        Dim sqlStr As String = _
            "INSERT INTO Member_RedeemOrderDetail(TransactionID, ComputerID, OrderDetailID, RedeemID, RedeemName, ProductID, ProductCode, ProductName, " & _
            " Amount, RedeemType, VoucherTypeID, VoucherTypeName, VoucherNumber, PointPerUnit, PointPerPaymentAmount, " & _
            " TotalPoint, PaymentAmount" & extraField & ") VALUES " & groupOfRedeemDetail

        ' The statement runs inside objTrans, so a rollback by the caller also undoes these rows.
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Builds one redeem detail tuple. updateDate is appended exactly as given, with no quoting, so
    ''' the caller must pass a ready SQL literal or expression. It is used only when
    ''' dtRedeemOrderField has an UpdateDate column. Str puts a leading space before non-negative
    ''' numbers, so for example a totalPoint of 2.5 appears as " 2.5" in the tuple.
    ''' </summary>
    Public Shared Function StringForExportMember_RedeemOrderDetail_ForCenterDB(ByVal dtRedeemOrderField As DataTable, _
                                                                                ByVal transID As Integer, ByVal transComID As Integer, ByVal orderID As Integer, ByVal redeemID As Integer, _
                                                                                ByVal redeemName As String, ByVal productID As Integer, ByVal productCode As String, ByVal productName As String, _
                                                                                ByVal amount As Decimal, ByVal redeemType As Integer, ByVal voucherTypeID As Integer, ByVal voucherTypeName As String, ByVal voucherNumber As String, _
                                                                                ByVal pointPerUnit As Decimal, ByVal pointPerPaymentAmount As Decimal, ByVal totalPoint As Decimal, ByVal paymentAmount As Decimal, _
                                                                                ByVal updateDate As String) As String
        Dim extraValue As String = ""
        If HasFieldInDataTable(dtRedeemOrderField, "UpdateDate") Then
            extraValue += ", " & updateDate & " "
        End If

        ' This builds one VALUES row without its parentheses, in the same column order as the
        ' INSERT list. Text fields go through ReplaceSuitableStringForSQL and single quotes.
        ' Numbers go in as plain text, and Decimal values through Str, which writes a period as the
        ' decimal separator whatever the culture.
        Dim sqlStr As String = _
            transID & ", " & transComID & ", " & orderID & ", " & redeemID & ", " & _
            "'" & ReplaceSuitableStringForSQL(redeemName) & "', " & productID & ", " & _
            "'" & ReplaceSuitableStringForSQL(productCode) & "', '" & ReplaceSuitableStringForSQL(productName) & "', " & _
            Str(amount) & ", " & redeemType & ", " & _
            voucherTypeID & ", " & _
            "'" & ReplaceSuitableStringForSQL(voucherTypeName) & "', " & _
            "'" & ReplaceSuitableStringForSQL(voucherNumber) & "', " & _
            Str(pointPerUnit) & ", " & Str(pointPerPaymentAmount) & ", " & _
            Str(totalPoint) & ", " & Str(paymentAmount) & _
            extraValue & " "

        ' The caller adds the parentheses and joins the tuples with commas before handing the
        ' group to AddDataForExportMember_RedeemOrderDetail_ForCenterDB.
        Return sqlStr
    End Function

    ''' <summary>
    ''' Reads one redeem date range twice. The detail rows go into dtRedeemOrderDetail, and the
    ''' transaction header rows are the return value. startRedeemDate and endRedeemDate are
    ''' concatenated as they are, so they must already be SQL date literals, and both ends are
    ''' inclusive.
    ''' </summary>
    Public Shared Function GetRedeemOrderTransactionAndDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                                              ByVal startRedeemDate As String, ByVal endRedeemDate As String, _
                                                              ByRef dtRedeemOrderDetail As DataTable) As DataTable
        Dim sqlStr As String
        ' Products join only when IsCreateVoucherCoupon is 0, and vouchers only when it is 1. So a
        ' row has either ProductCode and ProductName or VoucherTypeName filled, and the other side
        ' is DBNull. The inner join to RedeemPointSetting leaves out details whose RedeemID has no
        ' setting row.
        sqlStr = _
            "Select od.*, vd.VoucherTypeName, p.ProductCode, p.ProductName, rs.RedeemName, rs.RedeemTypeID " & _
            "From RedeemPointOrderTransaction ot " & _
            "INNER JOIN RedeemPointOrderDetail od ON ot.TransactionID = od.TransactionID AND ot.ComputerID = od.ComputerID  " & _
            "INNER JOIN RedeemPointSetting rs ON od.RedeemID = rs.RedeemID  " & _
            "LEFT OUTER JOIN Products p ON od.ProductID = p.ProductID AND od.IsCreateVoucherCoupon = " & 0 & "  " & _
            "LEFT OUTER JOIN VoucherDetail vd ON od.VoucherTypeID = vd.VoucherTypeID AND od.IsCreateVoucherCoupon = " & 1 & "  " & _
            "LEFT OUTER JOIN RewardPointType rt ON od.IsCreateVoucherCoupon = rt.PointTypeID " & _
            "Where ot.RedeemDate >= " & startRedeemDate & " AND ot.RedeemDate <= " & endRedeemDate & " " & _
            "Order By ot.RedeemDate, od.ComputerID, od.TransactionID, od.OrderDetailID "
        ' Sorting by date, computer, transaction and detail keeps each transaction's details
        ' together, so callers can walk them in step with the header rows.
        dtRedeemOrderDetail = dbUtil.List(sqlStr, objCnn)


        ' Inner joins to Members, MemberGroup, ComputerName and ProductLevel leave out any header
        ' that lacks one of those rows, while its details can still be in dtRedeemOrderDetail.
        ' ShopID is matched against ProductLevelID. The document header is taken from the
        ' shop-level DocumentType with ComputerID 0 and LangID 1, and is DBNull when there is
        ' none.
        sqlStr = _
            "Select ot.*, m.MemberCode, m.MemberFirstName, m.MemberLastName, mg.MemberGroupID, mg.MemberGroupCode, mg.MemberGroupName, " & _
                " pl.ProductLevelCode, pl.ProductLevelName, dt.DocumentTypeHeader, c.RegistrationNumber as ComputerRegisterNumber " & _
            "From RedeemPointOrderTransaction ot " & _
            "INNER JOIN Members m ON ot.MemberID = m.MemberID  " & _
            "INNER JOIN MemberGroup mg ON m.MemberGroupID = mg.MemberGroupID  " & _
            "INNER JOIN ComputerName c ON c.ComputerID = ot.ComputerID  " & _
            "INNER JOIN ProductLevel pl ON ot.ShopID = pl.ProductLevelID  " & _
            "LEFT OUTER JOIN DocumentType dt ON ot.DocType = dt.DocumentTypeID AND dt.ComputerID = 0 AND dt.LangID = 1 AND dt.ShopID = ot.ShopID " & _
            "Where ot.RedeemDate >= " & startRedeemDate & " AND ot.RedeemDate <= " & endRedeemDate & " " & _
            "Order By ot.RedeemDate, ot.ShopID, ot.ReceiptID "
        ' Headers are sorted by date, then shop, then receipt number, which differs from the
        ' detail order above.
        Return dbUtil.List(sqlStr, objCnn)
    End Function

    ''' <summary>
    ''' Finds one sale transaction by TransactionID and ComputerID and formats its receipt number
    ''' through GetReceiptHeader. For DocType 8 the document header comes from the closing
    ''' computer's row with ShopID 0. For other types it comes from the shop's row with ComputerID
    ''' 0. For example, a DocType 8 receipt closed on computer 4 matches DocumentType ComputerID 4,
    ''' ShopID 0.
    ''' </summary>
    Public Shared Function GetTransactionReceiptNo(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                                    ByVal transID As Integer, ByVal transComID As Integer) As String
        Dim sqlStr As String = _
                "Select ot.ReceiptID, ot.ReceiptMonth, ot.ReceiptYear, dt.DocumentTypeHeader " & _
                "From OrderTransaction ot " & _
                "LEFT OUTER JOIN DocumentType dt ON ot.DocType = dt.DocumentTypeID AND dt.LangID = 1 AND " & _
                " ((dt.ComputerID = ot.CloseComputerID AND dt.ShopID = 0 AND ot.DocType = 8) OR (dt.ComputerID = 0 AND dt.ShopID = ot.ShopID AND ot.DocType <> 8)) " & _
                "Where ot.TransactionID = " & transID & " AND ot.ComputerID = " & transComID

        Dim dtReceipt As DataTable = dbUtil.List(sqlStr, objCnn)

        ' An unknown transaction gives an empty string instead of an error.
        If dtReceipt.Rows.Count = 0 Then
            Return ""
        End If

        ' CStr throws on DBNull, so a missing header is set to an empty string in the table before
        ' conversion, and the receipt number is built without a prefix.
        If IsDBNull(dtReceipt.Rows(0).Item("DocumentTypeHeader")) Then
            dtReceipt.Rows(0).Item("DocumentTypeHeader") = ""
        End If

        Return GetReceiptHeader(CStr(dtReceipt.Rows(0).Item("DocumentTypeHeader")), CInt(dtReceipt.Rows(0).Item("ReceiptYear")), CInt(dtReceipt.Rows(0).Item("ReceiptMonth")), CStr(dtReceipt.Rows(0).Item("ReceiptID")))
    End Function

#End Region

#Region "Export Product to Center DB"

    ''' <summary>
    ''' Removes every row of MasterData_SaleMode with no filter, ready for a full reload through
    ''' AddDataForExportProduct_SaleMode_ForCenterDB.
    ''' </summary>
    Public Shared Function DeleteMasterSaleMode(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction) As Integer
        Dim sqlStr As String = _
            "Delete From MasterData_SaleMode "

        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' groupOfProductID is a comma-separated ID list placed inside IN (...). It must not be empty,
    ''' or the clause becomes "IN ()".
    ''' </summary>
    Public Shared Function DeleteExportProductMaster(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfProductID As String) As Integer
        Dim sqlStr As String = _
            "Delete From MasterData_Product Where ProductID IN (" & groupOfProductID & ") "
        ' The product delete's result is discarded. Only the price delete's result is returned.
        dbUtil.sqlExecute(sqlStr, objCnn, objTrans)

        ' Price rows are removed for the same IDs, so both tables can be reloaded for those
        ' products within the one transaction.
        sqlStr = "Delete From MasterData_ProductPrice Where ProductID IN (" & groupOfProductID & ") "

        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Loads everything needed to export products changed within an inclusive UpdateDate range.
    ''' startDate and endDate must be SQL literals because they are concatenated directly.
    ''' </summary>
    Public Shared Function GetProductDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                            ByVal startDate As String, ByVal endDate As String, _
                                            ByRef dtProductPrice As DataTable, ByRef dtSaleMode As DataTable) As DataTable
        Dim sqlStr As String
        sqlStr = _
            "Select * From SaleMode Where Deleted = 0 "
        ' All sale modes that are not flagged deleted are loaded, whatever the date range.
        dtSaleMode = dbUtil.List(sqlStr, objCnn)

        ' Prices are filtered by their product's UpdateDate, not their own, so every price of a
        ' changed product is exported again.
        sqlStr = _
            "Select pp.* From Products p, ProductPrice pp " & _
            "Where pp.ProductID = p.ProductID AND p.UpdateDate >= " & startDate & " AND p.UpdateDate <= " & endDate & " " & _
            "Order By pp.ProductPriceID, pp.ProductID "
        ' Price rows go back through the ByRef parameter. Products without a department or group
        ' still have their prices here, although the product query below drops them.
        dtProductPrice = dbUtil.List(sqlStr, objCnn)


        ' The comma joins act as inner joins, so a product is returned only when its department
        ' and that department's group both exist.
        sqlStr = _
            "Select p.*, pd.ProductDeptCode, pd.ProductDeptName, pg.ProductGroupID, pg.ProductGroupCode, pg.ProductGroupName " & _
            "From Products p, ProductDept pd, ProductGroup pg " & _
            "Where p.ProductDeptID = pd.ProductDeptID AND pd.ProductGroupID = pg.ProductGroupID AND  p.UpdateDate >= " & startDate & " AND p.UpdateDate <= " & endDate & " " & _
            "Order By p.ProductID "
        Return dbUtil.List(sqlStr, objCnn)
    End Function

    ''' <summary>
    ''' Inserts products in one statement. Each tuple in groupOProductData must follow this column
    ''' order, as built by StringForExportProduct_Product_ForCenterDB.
    ''' </summary>
    Public Shared Function AddDataForExportProduct_Product_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOProductData As String) As Integer
        Dim sqlStr As String = _
                "INSERT INTO MasterData_Product(ProductID, ProductCode, ProductName, ProductDeptID, ProductDeptCode, ProductDeptName, " & _
                " ProductGroupID, ProductGroupCode, ProductGroupName, ProductSetType, VATType, HasServiceCharge, Activated, Deleted, " & _
                " UpdateDate, SyncDateTime) VALUES " & groupOProductData
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Builds one product tuple. The text fields are quoted, and the ID and flag values go in as
    ''' integers. updateDate and syncDateTime are appended unquoted, so they must already be SQL
    ''' literals or expressions.
    ''' </summary>
    Public Shared Function StringForExportProduct_Product_ForCenterDB(ByVal productID As Integer, ByVal productCode As String, ByVal productName As String, ByVal productDeptID As Integer, ByVal productDeptCode As String, ByVal productDeptName As String, _
                                                    ByVal productGroupID As Integer, ByVal productGroupCode As String, ByVal productGroupName As String, ByVal productSetType As Integer, ByVal VATType As Integer, _
                                                    ByVal hasServiceCharge As Integer, ByVal activated As Integer, ByVal deleted As Integer, ByVal updateDate As String, ByVal syncDateTime As String) As String

        Dim sqlStr As String = _
            productID & ", " & _
            "'" & ReplaceSuitableStringForSQL(productCode) & "', '" & ReplaceSuitableStringForSQL(productName) & "', " & productDeptID & ", " & _
            "'" & ReplaceSuitableStringForSQL(productDeptCode) & "', '" & ReplaceSuitableStringForSQL(productDeptName) & "', " & _
            productGroupID & ", " & _
            "'" & ReplaceSuitableStringForSQL(productGroupCode) & "', '" & ReplaceSuitableStringForSQL(productGroupName) & "', " & _
            productSetType & ", " & _
            VATType & ", " & _
            hasServiceCharge & ", " & _
            activated & ", " & _
            deleted & ", " & _
            updateDate & ", " & _
            syncDateTime & " "
        Return sqlStr
    End Function

    ''' <summary>
    ''' Tuples must come from StringForExportProduct_ProductPrice_ForCenterDB so that the six values
    ''' match this column order.
    ''' </summary>
    Public Shared Function AddDataForExportProduct_ProductPrice_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOProductPriceData As String) As Integer
        Dim sqlStr As String = _
                "INSERT INTO MasterData_ProductPrice(ProductPriceID, ProductID, ProductPrice, SaleMode, FromDate, ToDate) VALUES " & groupOProductPriceData
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Builds one price tuple. fromDate and toDate are taken raw. For example, ProductPriceID 10,
    ''' ProductID 25, price 45.5 and sale mode 1 give "10, 25,  45.5, 1, " followed by the two
    ''' dates, where Str adds the extra space before 45.5.
    ''' </summary>
    Public Shared Function StringForExportProduct_ProductPrice_ForCenterDB(ByVal productPriceID As Integer, ByVal productID As Integer, ByVal productPrice As Decimal, ByVal saleMode As Integer, ByVal fromDate As String, ByVal toDate As String) As String
        'ProductPriceID, ProductID, ProductPrice, SaleMode, FromDate, ToDate
        Dim sqlStr As String = _
            productPriceID & ", " & productID & ", " & Str(productPrice) & ", " & saleMode & ", " & _
            fromDate & ", " & toDate & " "
        Return sqlStr
    End Function

    ''' <summary>
    ''' Usually follows DeleteMasterSaleMode on the same transaction, so the table holds just the
    ''' freshly loaded modes.
    ''' </summary>
    Public Shared Function AddDataForExportProduct_SaleMode_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfSaleMode As String) As Integer
        'SaleMode, SaleModeName
        Dim sqlStr As String = _
                "INSERT INTO MasterData_SaleMode(SaleMode, SaleModeName) VALUES " & groupOfSaleMode
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Only the name is quoted, after ReplaceSuitableStringForSQL. The sale mode number goes in as
    ''' a bare integer.
    ''' </summary>
    Public Shared Function StringForExportProduct_SaleMode_ForCenterDB(ByVal saleMode As Integer, ByVal saleModeName As String) As String

        'SaleMode, SaleModeName
        Dim sqlStr As String = _
            saleMode & ", " & _
            "'" & ReplaceSuitableStringForSQL(saleModeName) & "' "
        Return sqlStr
    End Function

#End Region

#Region "Export Material to Center DB"

    ''' <summary>
    ''' Clears the whole material table. GetMaterialDetail reads all materials without a date
    ''' filter, so the export is a full replace.
    ''' </summary>
    Public Shared Function DeleteExportMaterialMaster(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction) As Integer
        Dim sqlStr As String = _
            "Delete From MasterData_Material "
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' groupOMaterialData must hold tuples from StringForExportMaterial_Material_ForCenterDB, in
    ''' this fourteen-column order.
    ''' </summary>
    Public Shared Function AddDataForExportMaterial_Material_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOMaterialData As String) As Integer
        Dim sqlStr As String = _
                "INSERT INTO MasterData_Material(MaterialID, MaterialCode, MaterialName, MaterialDeptID, MaterialDeptCode, MaterialDeptName, " & _
                " MaterialGroupID, MaterialGroupCode, MaterialGroupName, TaxType, UnitSmallID, Deleted, UpdateDate, SyncDateTime) VALUES " & groupOMaterialData
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Builds one material tuple. The codes and names are quoted, and updateDate and syncDateTime
    ''' are appended raw, so they must be SQL literals.
    ''' </summary>
    Public Shared Function StringForExportMaterial_Material_ForCenterDB(ByVal materialID As Integer, ByVal materialCode As String, ByVal materialName As String, _
                                                                        ByVal materialDeptID As Integer, ByVal materialDeptCode As String, ByVal materialDeptName As String, _
                                                                        ByVal materialGroupID As Integer, ByVal materialGroupCode As String, ByVal materialGroupName As String, ByVal taxType As Integer, ByVal unitSmallID As Integer, _
                                                                        ByVal deleted As Integer, ByVal updateDate As String, ByVal syncDateTime As String) As String

        'MaterialID, MaterialCode, MaterialName, MaterialDeptID, MaterialDeptCode, MaterialDeptName, MaterialGroupID, 
        'MaterialGroupCode, MaterialGroupName, TaxType, UnitSmallID, Deleted, UpdateDate, SyncDateTime
        Dim sqlStr As String = _
            materialID & ", " & _
            "'" & ReplaceSuitableStringForSQL(materialCode) & "', '" & ReplaceSuitableStringForSQL(materialName) & "', " & _
            materialDeptID & ", " & _
            "'" & ReplaceSuitableStringForSQL(materialDeptCode) & "', '" & ReplaceSuitableStringForSQL(materialDeptName) & "', " & _
            materialGroupID & ", " & _
            "'" & ReplaceSuitableStringForSQL(materialGroupCode) & "', '" & ReplaceSuitableStringForSQL(materialGroupName) & "', " & _
            taxType & ", " & unitSmallID & ", " & _
            deleted & ", " & _
            updateDate & ", " & _
            syncDateTime & " "
        Return sqlStr
    End Function

    ''' <summary>
    ''' Clears every unit row before a full reload from GetMaterialDetail's unit table.
    ''' </summary>
    Public Shared Function DeleteExportMaterialUnit(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction) As Integer
        Dim sqlStr As String = _
            "Delete From MasterData_MaterialUnit "
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' The values must follow the column order UnitSmallID, UnitID, UnitSmallName, UnitLargeName,
    ''' UnitSmallRatio, UnitLargeRatio.
    ''' </summary>
    Public Shared Function AddDataForExportMaterial_Unit_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOMaterialData As String) As Integer
        Dim sqlStr As String = _
                "INSERT INTO MasterData_MaterialUnit(UnitSmallID, UnitID, UnitSmallName, UnitLargeName, UnitSmallRatio, UnitLargeRatio) VALUES " & groupOMaterialData
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Both ratios are integers, so a fractional ratio in the source would already have been
    ''' converted by the caller before it reaches the tuple.
    ''' </summary>
    Public Shared Function StringForExportMaterial_Unit_ForCenterDB(ByVal unitSmallID As Integer, ByVal unitID As Integer, ByVal unitSmallName As String, ByVal unitLargeName As String, _
                                                                    ByVal unitSmallRatio As Integer, ByVal unitLargeRatio As Integer) As String

        Dim sqlStr As String = _
            unitSmallID & ", " & unitID & ", " & _
            "'" & ReplaceSuitableStringForSQL(unitSmallName) & "', '" & ReplaceSuitableStringForSQL(unitLargeName) & "', " & _
            unitSmallRatio & ", " & unitLargeRatio & " "
        Return sqlStr
    End Function

    ''' <summary>
    ''' Returns materials with their department and group, and fills dtUnit with unit ratios.
    ''' Neither query filters by date.
    ''' </summary>
    Public Shared Function GetMaterialDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, _
                                            ByRef dtUnit As DataTable) As DataTable
        Dim sqlStr As String
        ' Only ratios not flagged deleted are read. Each ratio carries its small and large unit
        ' names, and a ratio whose small or large unit is missing is dropped by the comma joins.
        sqlStr = _
            "Select ur.*, us.UnitSmallName, ul.UnitLargeName From UnitSmall us, UnitLarge ul, UnitRatio ur " & _
            "Where us.UnitSmallID = ur.UnitSmallID AND ur.UnitLargeID = ul.UnitLargeID AND ur.Deleted = 0 " & _
            "Order By us.UnitSmallID, ur.UnitSmallRatio "
        ' Sorting by small unit, then ratio, keeps each small unit's conversions together.
        dtUnit = dbUtil.List(sqlStr, objCnn)


        ' Materials are not filtered on Deleted. Deleted ones are exported too, with their Deleted
        ' flag copied into MasterData_Material.
        sqlStr = _
            "Select m.*, md.MaterialDeptCode, md.MaterialDeptName, mg.MaterialGroupID, mg.MaterialGroupCode, mg.MaterialGroupName " & _
            "From Materials m, MaterialDept md, MaterialGroup mg " & _
            "Where m.MaterialDeptID = md.MaterialDeptID AND md.MaterialGroupID = mg.MaterialGroupID " & _
            "Order By m.UpdateDate "
        Return dbUtil.List(sqlStr, objCnn)
    End Function

#End Region

#Region "Export Payment to Center DB"

    ''' <summary>
    ''' Removes every payment type so the following insert leaves only the current list.
    ''' </summary>
    Public Shared Function DeleteExportPaymentMaster(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction) As Integer
        Dim sqlStr As String = _
            "Delete From MasterData_PaymentType "

        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' groupOfPaymentData must hold tuples from StringForExportPaymentMaster_ForCenterDB, in this
    ''' seven-column order.
    ''' </summary>
    Public Shared Function AddDataForExportPaymentMaster_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfPaymentData As String) As Integer
        Dim sqlStr As String = _
                "INSERT INTO MasterData_PaymentType(PayTypeID, PayTypeName, IsAvailable, IsSale, IsVAT, IsStockOnly, SyncDateTime) VALUES " & groupOfPaymentData

        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Builds one payment type tuple. Only the name is quoted, and syncDateTime is appended raw, so
    ''' it must be a ready SQL literal or expression.
    ''' </summary>
    Public Shared Function StringForExportPaymentMaster_ForCenterDB(ByVal payTypeID As Integer, ByVal payTypeName As String, ByVal isAvailable As Integer, ByVal isSale As Integer, ByVal isVAT As Integer, ByVal isStockOnly As Integer, ByVal syncDateTime As String) As String
        Dim sqlStr As String = _
            payTypeID & ", " & _
            "'" & ReplaceSuitableStringForSQL(payTypeName) & "', " & _
            isAvailable & ", " & isSale & ", " & _
            isVAT & ", " & _
            isStockOnly & ", " & _
            syncDateTime & " "

        Return sqlStr
    End Function

    ''' <summary>
    ''' Reads the payment types not flagged deleted, ordered by TypeID, as the source for the
    ''' payment and dashboard exports.
    ''' </summary>
    Public Shared Function GetPaymentType(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
        Dim sqlStr As String
        sqlStr = _
            "Select * From PayType Where Deleted = 0 Order By TypeID "

        Return dbUtil.List(sqlStr, objCnn)
    End Function

    ''' <summary>
    ''' Fills the dashboard payment table. No delete for DB_PayTypeInfo runs here, so any clearing
    ''' before the insert is up to the caller.
    ''' </summary>
    Public Shared Function AddDataForExportDashBoardMasterData_PayTypeInfo_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfPayTypeInfoData As String) As Integer
        Dim sqlStr As String = _
                "INSERT INTO DB_PayTypeInfo(PayTypeID, ShopID, PayTypeCode, PayTypeName, EDCType, Ordering) VALUES " & groupOfPayTypeInfoData
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Builds one dashboard payment tuple, scoped by shopID. The code and name are quoted, and the
    ''' EDC type and ordering go in as integers.
    ''' </summary>
    Public Shared Function StringForExportDashBoardMasterData_PayTypeInfo_ForCenterDB(ByVal payTypeID As Integer, ByVal shopID As Integer, ByVal payTypeCode As String, ByVal payTypeName As String, ByVal edcType As Integer, ByVal ordering As Integer) As String
        Dim sqlStr As String = _
            payTypeID & ", " & shopID & ", " & _
            "'" & ReplaceSuitableStringForSQL(payTypeCode) & "', '" & ReplaceSuitableStringForSQL(payTypeName) & "', " & _
            edcType & ", " & ordering & " "
        Return sqlStr
    End Function

#End Region

#Region "Export DashBoardMasterData to Center DB"

    ''' <summary>
    ''' Inserts shop rows for the dashboard tables. Tuples come from
    ''' StringForExportDashBoardMasterData_ShopInfo_ForCenterDB.
    ''' </summary>
    Public Shared Function AddDataForExportDashBoardMasterData_ShopInfo_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfShopInfoData As String) As Integer
        Dim sqlStr As String = _
                "INSERT INTO DB_ShopInfo(ShopID, ShopName, RegionID, Ordering, Activate) VALUES " & groupOfShopInfoData
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Builds one shop tuple. Only shopName is quoted, and the region, ordering and activate values
    ''' go in as integers.
    ''' </summary>
    Public Shared Function StringForExportDashBoardMasterData_ShopInfo_ForCenterDB(ByVal shopID As Integer, ByVal shopName As String, ByVal regionID As Integer, ByVal ordering As Integer, ByVal activate As Integer) As String
        Dim sqlStr As String = _
            shopID & ", " & _
            "'" & ReplaceSuitableStringForSQL(shopName) & "', " & regionID & ", " & ordering & ", " & activate & " "
        Return sqlStr
    End Function

    ''' <summary>
    ''' The tuples must give ProductGroupID and ShopID first, then code, name and ordering, matching
    ''' StringForExportDashBoardMasterData_ProductGroup_ForCenterDB.
    ''' </summary>
    Public Shared Function AddDataForExportDashBoardMasterData_ProductGroup_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfProductGroupData As String) As Integer
        Dim sqlStr As String = _
                "INSERT INTO DB_ProductGroup(ProductGroupID, ShopID, ProductGroupCode, ProductGroupName, Ordering) VALUES " & groupOfProductGroupData
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Builds one dashboard product group tuple, with shopID placing the group under a shop.
    ''' </summary>
    Public Shared Function StringForExportDashBoardMasterData_ProductGroup_ForCenterDB(ByVal productGroupID As Integer, ByVal shopID As Integer, ByVal productGroupCode As String, ByVal productGroupName As String, ByVal ordering As Integer) As String
        Dim sqlStr As String = _
            productGroupID & ", " & shopID & ", " & _
            "'" & ReplaceSuitableStringForSQL(productGroupCode) & "', '" & ReplaceSuitableStringForSQL(productGroupName) & "', " & ordering & " "
        Return sqlStr
    End Function

    ''' <summary>
    ''' Each department row carries its ProductGroupID, which links it to the group rows inserted by
    ''' AddDataForExportDashBoardMasterData_ProductGroup_ForCenterDB.
    ''' </summary>
    Public Shared Function AddDataForExportDashBoardMasterData_ProductDept_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfProductDeptData As String) As Integer
        Dim sqlStr As String = _
                "INSERT INTO DB_ProductDept(ProductDeptID, ShopID, ProductDeptCode, ProductDeptName, ProductGroupID, Ordering) VALUES " & groupOfProductDeptData
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

    ''' <summary>
    ''' Builds one dashboard department tuple. The code and name are quoted, and the group ID and
    ''' ordering go in as integers.
    ''' </summary>
    Public Shared Function StringForExportDashBoardMasterData_ProductDept_ForCenterDB(ByVal productDeptID As Integer, ByVal shopID As Integer, ByVal productDeptCode As String, ByVal productDeptName As String, ByVal productGroupID As Integer, ByVal ordering As Integer) As String
        Dim sqlStr As String = _
            productDeptID & ", " & shopID & ", " & _
            "'" & ReplaceSuitableStringForSQL(productDeptCode) & "', '" & ReplaceSuitableStringForSQL(productDeptName) & "', " & _
            productGroupID & ", " & ordering & " "
        Return sqlStr
    End Function

    ''' <summary>
    ''' Product rows go into DB_ProductItem. Each tuple must list ProductItemID, ShopID, the quoted
    ''' code, the quoted name, ProductDeptID and Ordering, in that order.
    ''' </summary>
    Public Shared Function AddDataForExportDashBoardMasterData_Product_ForCenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupOfProductData As String) As Integer
        Dim sqlStr As String = _
                "INSERT INTO DB_ProductItem(ProductItemID, ShopID, ProductItemCode, ProductItemName, ProductDeptID, Ordering) VALUES " & groupOfProductData
        Return dbUtil.sqlExecute(sqlStr, objCnn, objTrans)
    End Function

#End Region

End Class
