' Reads one sale transaction's order lines, promotion discounts and export settings from MySQL,
' and builds the SQL that copies them into export sale tables. The read functions pick between the
' front tables (OrderDetailFront with its price calculation table) and the final tables
' (OrderDetail with OrderDiscountDetail), and add product group data when reading for a center
' database. Writes go delete, then insert: a Delete function clears a transaction's rows, a String
' builder renders one VALUES tuple per line, and the caller joins the tuples into groupOfAddOrder
' for the matching Add function, all inside the caller's MySqlTransaction. Optional columns are
' written only when the field table passed in contains them, and the builder and the Add function
' must receive the same field table so that column and value counts agree.
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports pRoMiSeUtil.pRoMiSeUtil
Partial Public Class CalculateDataSQL
  ''' <summary>
  ''' Returns every row of Export_Sale_Setting. Any exception yields a new DataTable with no
  ''' columns, so a caller sees a failed read the same way as an empty settings table.
  ''' </summary>
  Public Shared Function GetExportSaleSetting(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
    Try
      Dim strSql As String = "Select * From Export_Sale_Setting "
      Return dbUtil.List(strSql, objCnn)
    Catch ex As Exception
      Return New DataTable
    End Try
  End Function
  ''' <summary>
  ''' Returns the shop config rows for one level, with the same empty-table result on any exception.
  ''' </summary>
  Public Shared Function GetExportShopConfigSetting(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer) As DataTable
    Try
      ' The shopID argument is matched against the ProductLevelID column, not a shop column.
      Dim strSql As String = "Select * From Export_Sale_ShopConfigSetting Where ProductLevelID = " & shopID
      Return dbUtil.List(strSql, objCnn)
    Catch ex As Exception
      Return New DataTable
    End Try
  End Function
  ''' <summary>
  ''' Chooses one of four queries by two flags. isFrontTable picks OrderDetailFront joined to
  ''' OrderDetailPriceCalculateTemp rather than OrderDetail joined to OrderDiscountDetail.
  ''' forCenterDB adds a ProductGroup join. All four return the same column names, so callers read
  ''' the result the same way whichever path ran. Unlike the two setting readers, no Try wraps this
  ''' query.
  ''' </summary>
  Public Shared Function GetOrderDeteailForCalculateData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isFrontTable As Boolean, ByVal forCenterDB As Boolean) As DataTable
    ' Builds the product set list for the NOT IN. Order lines with these ProductSetType values
    ' are left out of every variant below.
    Dim strProductSetType As String = Sale.Sale_OrderDetail_Info.enumProductSet.DefaultProduct & ", " & Sale.Sale_OrderDetail_Info.enumProductSet.CurrencyInput
    Dim strSql As String
    ' Local branch: ProductGroupID comes from the department row, and ProductGroupCode and
    ' ProductGroupName are empty string constants because ProductGroup is not joined.
    If Not forCenterDB Then
      If isFrontTable Then
        ' Front variant. The INNER JOIN drops any order line that has no price calculation row,
        ' and the temp table's OrderID is matched to OrderDetailID. Its FoodRetailPrice,
        ' FoodTotalPrice and CalculatePrice are aliased to the final-table names. ProductID 0
        ' marks a free-text item: its code is blank and its name comes from OtherFoodName. Because
        ' the Products join requires ProductID <> 0, such lines carry null department columns.
        ' OrderLinkID is null when no product set link row exists.
        strSql = "Select od.TransactionID, od.ComputerID, od.OrderDetailID, od.ProductID, " & _
                "IF (od.ProductID=0, '', p.ProductCode) as ProductCode, " & _
                "IF (od.ProductID=0, od.OtherFoodName, p.ProductName) as ProductName, " & _
                " od.ProductSetType, od.SaleMode, od.OrderStatusID, od.Amount, od.VATType, od.HasServiceCharge, od.RetailPrice, od.Price, " & _
                " odd.FoodRetailPrice as TotalRetailPrice, odd.FoodTotalPrice as TotalPrice, odd.CalculatePrice as SalePrice, " & _
                " pd.ProductDeptID, pd.ProductDeptCode, pd.ProductDeptName, pd.ProductGroupID, '' as ProductGroupCode, '' as ProductGroupName, " & _
                " osl.OrderLinkID" & _
                " From OrderDetailFront od" & _
                " INNER JOIN OrderDetailPriceCalculateTemp odd ON " & _
                " od.OrderDetailID = odd.OrderID AND od.ComputerID = odd.ComputerID AND od.TransactionID = odd.TransactionID " & _
                " LEFT OUTER JOIN OrderProductSetLinkDetailFront osl ON od.TransactionID = osl.TransactionID AND od.ComputerID = osl.ComputerID AND " & _
                " od.OrderDetailID = osl.OrderDetailID " & _
                " LEFT OUTER JOIN Products p ON od.ProductID = p.ProductID AND od.ProductID <> 0 " & _
                " LEFT OUTER JOIN ProductDept pd ON p.ProductDeptID = pd.ProductDeptID" & _
                " Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND od.ProductSetType NOT IN (" & strProductSetType & ") "
      Else
        ' Final-table variant. OrderDiscountDetail already holds TotalRetailPrice, TotalPrice and
        ' SalePrice under the expected names, and OrderSpaProductSetLinkDetail supplies
        ' OrderLinkID.
        strSql = "Select od.TransactionID, od.ComputerID, od.OrderDetailID, od.ProductID, " & _
                "IF (od.ProductID=0, '', p.ProductCode) as ProductCode, " & _
                "IF (od.ProductID=0, od.OtherFoodName, p.ProductName) as ProductName, " & _
                " od.ProductSetType, od.SaleMode, od.OrderStatusID, od.Amount, od.VATType, od.HasServiceCharge, od.RetailPrice, od.Price, " & _
                " odd.TotalRetailPrice, odd.TotalPrice, odd.SalePrice, " & _
                " pd.ProductDeptID, pd.ProductDeptCode, pd.ProductDeptName, pd.ProductGroupID, '' as ProductGroupCode, '' as ProductGroupName, " & _
                " osl.OrderLinkID" & _
                " From OrderDetail od" & _
                " INNER JOIN OrderDiscountDetail odd ON " & _
                " od.OrderDetailID = odd.OrderDetailID AND od.ComputerID = odd.ComputerID AND od.TransactionID = odd.TransactionID " & _
                " LEFT OUTER JOIN OrderSpaProductSetLinkDetail osl ON od.TransactionID = osl.TransactionID AND od.ComputerID = osl.ComputerID AND " & _
                " od.OrderDetailID = osl.OrderDetailID " & _
                " LEFT OUTER JOIN Products p ON od.ProductID = p.ProductID AND od.ProductID <> 0 " & _
                " LEFT OUTER JOIN ProductDept pd ON p.ProductDeptID = pd.ProductDeptID" & _
                " Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND od.ProductSetType NOT IN (" & strProductSetType & ") "
      End If
    Else
      ' Center variants join ProductGroup through the department's group for catalog products, and
      ' through od.OtherProductGroupID when ProductID is 0, so free-text lines still get a group.
      ' ProductGroupID here comes from pg instead of pd, so it is null whenever no group row
      ' matches.
      If isFrontTable Then
        strSql = "Select od.TransactionID, od.ComputerID, od.OrderDetailID, od.ProductID, " & _
                "IF (od.ProductID=0, '', p.ProductCode) as ProductCode, " & _
                "IF (od.ProductID=0, od.OtherFoodName, p.ProductName) as ProductName, " & _
                " od.ProductSetType, od.SaleMode, od.OrderStatusID, od.Amount, od.VATType, od.HasServiceCharge, od.RetailPrice, od.Price, " & _
                " odd.FoodRetailPrice as TotalRetailPrice, odd.FoodTotalPrice as TotalPrice, odd.CalculatePrice as SalePrice, " & _
                " pd.ProductDeptID, pd.ProductDeptCode, pd.ProductDeptName, pg.ProductGroupID, pg.ProductGroupCode, pg.ProductGroupName, " & _
                " osl.OrderLinkID" & _
                " From OrderDetailFront od" & _
                " INNER JOIN OrderDetailPriceCalculateTemp odd ON " & _
                " od.OrderDetailID = odd.OrderID AND od.ComputerID = odd.ComputerID AND od.TransactionID = odd.TransactionID " & _
                " LEFT OUTER JOIN OrderProductSetLinkDetailFront osl ON od.TransactionID = osl.TransactionID AND od.ComputerID = osl.ComputerID AND " & _
                " od.OrderDetailID = osl.OrderDetailID " & _
                " LEFT OUTER JOIN Products p ON od.ProductID = p.ProductID AND od.ProductID <> 0 " & _
                " LEFT OUTER JOIN ProductDept pd ON p.ProductDeptID = pd.ProductDeptID " & _
                " LEFT OUTER JOIN ProductGroup pg ON (pd.ProductGroupID = pg.ProductGroupID AND od.ProductID <> 0) OR " & _
                "  (od.OtherProductGroupID = pg.ProductGroupID AND od.ProductID = 0)" & _
                " Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND od.ProductSetType NOT IN (" & strProductSetType & ") "
      Else
        ' Same center query over the final tables, with OrderDiscountDetail prices and the spa
        ' product set link table.
        strSql = "Select od.TransactionID, od.ComputerID, od.OrderDetailID, od.ProductID, " & _
                "IF (od.ProductID=0, '', p.ProductCode) as ProductCode, " & _
                "IF (od.ProductID=0, od.OtherFoodName, p.ProductName) as ProductName, " & _
                " od.ProductSetType, od.SaleMode, od.OrderStatusID, od.Amount, od.VATType, od.HasServiceCharge, od.RetailPrice, od.Price, " & _
                " odd.TotalRetailPrice, odd.TotalPrice, odd.SalePrice, " & _
                " pd.ProductDeptID, pd.ProductDeptCode, pd.ProductDeptName, pg.ProductGroupID, pg.ProductGroupCode, pg.ProductGroupName, " & _
                " osl.OrderLinkID" & _
                " From OrderDetail od" & _
                " INNER JOIN OrderDiscountDetail odd ON " & _
                " od.OrderDetailID = odd.OrderDetailID AND od.ComputerID = odd.ComputerID AND od.TransactionID = odd.TransactionID " & _
                " LEFT OUTER JOIN OrderSpaProductSetLinkDetail osl ON od.TransactionID = osl.TransactionID AND od.ComputerID = osl.ComputerID AND " & _
                " od.OrderDetailID = osl.OrderDetailID " & _
                " LEFT OUTER JOIN Products p ON od.ProductID = p.ProductID AND od.ProductID <> 0 " & _
                " LEFT OUTER JOIN ProductDept pd ON p.ProductDeptID = pd.ProductDeptID " & _
                " LEFT OUTER JOIN ProductGroup pg ON (pd.ProductGroupID = pg.ProductGroupID AND od.ProductID <> 0) OR " & _
                "  (od.OtherProductGroupID = pg.ProductGroupID AND od.ProductID = 0)" & _
                " Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & " AND od.ProductSetType NOT IN (" & strProductSetType & ") "
      End If
    End If
    ' The SQL is built by concatenation. transID and transComID are Integers, so only digits reach
    ' the WHERE clause.
    Return dbUtil.List(strSql, objCnn)
  End Function
  ''' <summary>
  ''' Returns every SCDDiscount_OrderDetail column for the transaction, keyed by TransactionID and
  ''' ComputerID, from the same table whatever isFrontTable holds.
  ''' </summary>
  Public Shared Function GetSCDOrderDeteailForCalculateData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isFrontTable As Boolean) As DataTable
    Dim strSql As String = "Select * From SCDDiscount_OrderDetail Where TransactionID = " & transID & " AND ComputerID = " & transComID
    Return dbUtil.List(strSql, objCnn)
  End Function
  Public Shared Function GetOrderPromotionDetailForCalculateData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal transID As Integer, ByVal transComID As Integer, ByVal isFrontTable As Boolean, ByVal forCenterDB As Boolean) As DataTable
    Dim strTable, strSql As String
    ' strTable holds both table names and the JOIN keyword, and the ON clause is appended later,
    ' so the op and od aliases must stay as written.
    If isFrontTable Then
      strTable = "OrderPromotionDiscountDetailFront op INNER JOIN OrderDetailFront od "
    Else
      strTable = "OrderPromotionDiscountDetail op INNER JOIN OrderDetail od "
    End If
    ' Local reads return an empty PromotionName. The center read takes it from PromotionPriceGroup
    ' through a left join, giving null when the group is missing, and adds it to GROUP BY so the
    ' grouping stays valid.
    If Not forCenterDB Then
      strSql = "Select op.TransactionID, op.ComputerID, op.OrderDetailID, op.TypeID, op.PriceGroupID, od.VATType, " & _
                " '' as PromotionName, Sum(op.DiscountPrice) as DiscountPrice " & _
                "From " & strTable & " ON od.OrderDetailID = op.OrderDetailID AND od.ComputerID = op.ComputerID AND od.TransactionID = op.TransactionID" & _
                " Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & _
                " Group By op.TransactionID, op.ComputerID, op.OrderDetailID, op.TypeID, op.PriceGroupID, od.VATType "
    Else
      strSql = "Select op.TransactionID, op.ComputerID, op.OrderDetailID, op.TypeID, op.PriceGroupID, od.VATType, " & _
                " pg.PromotionPriceName as PromotionName, Sum(op.DiscountPrice) as DiscountPrice " & _
                "From " & strTable & " ON od.OrderDetailID = op.OrderDetailID AND od.ComputerID = op.ComputerID AND od.TransactionID = op.TransactionID " & _
                " LEFT OUTER JOIN PromotionPriceGroup pg ON op.PriceGroupID = pg.PriceGroupID" & _
                " Where od.TransactionID = " & transID & " AND od.ComputerID = " & transComID & _
                " Group By op.TransactionID, op.ComputerID, op.OrderDetailID, op.TypeID, op.PriceGroupID, od.VATType," & _
                " pg.PromotionPriceName "
    End If
    Return dbUtil.List(strSql, objCnn)
  End Function

  ''' <summary>
  ''' Removes all rows for the transaction from the table the caller names, inside objTrans. Calling
  ''' it before the Add function in the same transaction makes a re-export replace the rows instead
  ''' of adding to them. The table name is spliced in bare, so it must be a plain identifier.
  ''' </summary>
  Public Shared Function DeleteExportSale_OrderDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal transID As Integer, ByVal transComID As Integer, ByVal saleOrderDetailTableName As String) As Integer
    Dim strSQL As String
    strSQL = "Delete From " & saleOrderDetailTableName & " Where TransactionID = " & transID & " AND ComputerID = " & transComID
    Return dbUtil.sqlExecute(strSQL, objCnn, objTrans)
  End Function
  ''' <summary>
  ''' Inserts many order lines with one statement. groupOfAddOrder must hold parenthesized tuples
  ''' separated by commas, each from StringForExportSale_OrderDetail built with this same
  ''' dtOrderDetailField. The base list has 28 columns, or 31 with the exempt VAT columns, matching
  ''' the builder's value count.
  ''' </summary>
  Public Shared Function AddDataForExportSale_OrderDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal dtOrderDetailField As DataTable, ByVal groupOfAddOrder As String, ByVal saleOrderDetailTableName As String) As Integer
    Dim strField As String = ""
    ' dtOrderDetailField describes the target table's columns. The three SCD exempt VAT columns
    ' are listed only when it has them, in the retail, discount, sale order that the builder uses
    ' for their values.
    If HasFieldInDataTable(dtOrderDetailField, "TotalRetailPriceSCDExemptVAT") Then
      strField = strField & ", TotalRetailPriceSCDExemptVAT, DiscountPriceSCDExemptVAT, SalePriceSCDExemptVAT "
    End If
    Dim strSql As String = "INSERT INTO " & saleOrderDetailTableName & "(TransactionID, ComputerID, OrderDetailID, ProductID, ProductCode, " & _
               "ProductName, ProductSetType, SaleMode, OrderStatusID, Amount, PricePerUnit, VATType, " & _
                "HasServiceCharge, TotalRetailPrice, TotalRetailPriceBeforeVAT, TotalRetailPriceVAT, " & _
                "DiscountPrice, DiscountPriceBeforeVAT, DiscountPriceVAT, ServiceCharge, ServiceChargeBeforeVAT, " & _
                "ServiceChargeVAT, SalePrice, SalePriceBeforeVAT, SalePriceVAT, " & _
                "ParentOrderDetailID, SaleDate, ShopID" & strField & ") VALUES " & groupOfAddOrder
    Return dbUtil.sqlExecute(strSql, objCnn, objTrans)
  End Function
  ''' <summary>
  ''' Returns the body of one VALUES tuple without its parentheses. Text goes inside single quotes
  ''' after ReplaceSuitableStringForSQL. Decimals go through Str, which always uses a period as the
  ''' decimal separator and puts a leading space on non-negative values, so Str(12.5D) gives "
  ''' 12.5". saleDate is inserted raw, with no quotes, so the caller must pass a quoted literal or
  ''' an SQL expression.
  ''' </summary>
  Public Shared Function StringForExportSale_OrderDetail(ByVal dtOrderDetailField As DataTable, ByVal transID As Integer, ByVal transComID As Integer, _
                              ByVal orderID As Integer, ByVal productID As Integer, ByVal productCode As String, _
                              ByVal productName As String, ByVal productSetType As Integer, _
                              ByVal saleMode As Integer, ByVal orderStatus As Integer, _
                              ByVal amount As Decimal, ByVal pricePerUnit As Decimal, ByVal vatType As Integer, ByVal hasServiceCharge As Integer, ByVal totalRetailPrice As Decimal, _
                              ByVal totalRetailPriceBeforeVAT As Decimal, ByVal totalRetailPriceVAT As Decimal, ByVal totalRetailPriceExemptVAT As Decimal, _
                              ByVal discountPrice As Decimal, ByVal discountPriceBeforeVAT As Decimal, _
                              ByVal discountPriceVAT As Decimal, ByVal discountPriceExemptVAT As Decimal, ByVal serviceCharge As Decimal, _
                              ByVal serviceChargeBeforeVAT As Decimal, ByVal serviceChargeVAT As Decimal, _
                              ByVal salePrice As Decimal, ByVal salePriceBeforeVAT As Decimal, _
                              ByVal salePriceVAT As Decimal, ByVal salePriceExemptVAT As Decimal, ByVal parentOrderID As Integer, ByVal saleDate As String, ByVal shopID As Integer) As String
    Dim strAdd As String = ""
    ' The exempt values are appended after ShopID in the same order as the optional columns in the
    ' Add function's list.
    If HasFieldInDataTable(dtOrderDetailField, "TotalRetailPriceSCDExemptVAT") Then
      strAdd = strAdd & ", " & Str(totalRetailPriceExemptVAT) & ", " & Str(discountPriceExemptVAT) & ", " & Str(salePriceExemptVAT) & " "
    End If
    ' The value order must follow the column list of AddDataForExportSale_OrderDetail exactly.
    ' Moving one item shifts every later value into the wrong column without an SQL error when the
    ' types happen to fit.
    Dim strValue As String = transID & ", " & transComID & ", " & orderID & ", " & productID & ", '" & ReplaceSuitableStringForSQL(productCode) & "', '" & _
                ReplaceSuitableStringForSQL(productName) & "', " & productSetType & ", " & _
                saleMode & ", " & orderStatus & ", " & Str(amount) & ", " & Str(pricePerUnit) & ", " & vatType & ", " & hasServiceCharge & ", " & _
                 Str(totalRetailPrice) & ", " & Str(totalRetailPriceBeforeVAT) & ", " & _
                 Str(totalRetailPriceVAT) & ", " & Str(discountPrice) & ", " & _
                 Str(discountPriceBeforeVAT) & ", " & _
                 Str(discountPriceVAT) & ", " & Str(serviceCharge) & ", " & _
                 Str(serviceChargeBeforeVAT) & ", " & Str(serviceChargeVAT) & ", " & Str(salePrice) & ", " & Str(salePriceBeforeVAT) & ", " & _
                 Str(salePriceVAT) & ", " & parentOrderID & ", " & saleDate & ", " & shopID & strAdd & " "
    Return strValue
  End Function
  ''' <summary>
  ''' Center version of the bulk insert. It adds product group and department columns,
  ''' OrderStatusNote and TransactionStatusID, for 36 base columns. UpdateDate and the SCD exempt
  ''' columns are optional and follow in that order.
  ''' </summary>
  Public Shared Function AddDataForExportSale_OrderDetail_CenterDB(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal dtOrderDetailField As DataTable, ByVal groupOfAddOrder As String, ByVal saleOrderDetailTableName As String) As Integer
    Dim strField As String = ""
    ' UpdateDate is checked before the SCD columns so that it sits ahead of them, the same order
    ' the center builder appends its values.
    If HasFieldInDataTable(dtOrderDetailField, "UpdateDate") Then
      strField = strField & ", UpdateDate "
    End If
    If HasFieldInDataTable(dtOrderDetailField, "TotalRetailPriceSCDExemptVAT") Then
      strField = strField & ", TotalRetailPriceSCDExemptVAT, DiscountPriceSCDExemptVAT, SalePriceSCDExemptVAT "
    End If
    Dim strSql As String = "INSERT INTO " & saleOrderDetailTableName & "(TransactionID, ComputerID, OrderDetailID, " & _
                  "ProductGroupID, ProductGroupCode, ProductGroupName, ProductDeptID, ProductDeptCode, ProductDeptName, ProductID, " & _
                  "ProductCode, ProductName, ProductSetType, SaleMode, " & _
                   "OrderStatusID, OrderStatusNote, TransactionStatusID, " & _
                   "Amount, PricePerUnit, VATType, HasServiceCharge, " & _
                   "TotalRetailPrice, TotalRetailPriceBeforeVAT, " & _
                   "TotalRetailPriceVAT, DiscountPrice, " & _
                    "DiscountPriceBeforeVAT, DiscountPriceVAT, ServiceCharge, ServiceChargeBeforeVAT, ServiceChargeVAT, " & _
                      "SalePrice, SalePriceBeforeVAT, SalePriceVAT, " & _
                      "ParentOrderDetailID, SaleDate, ShopID" & strField & ") VALUES " & groupOfAddOrder
    Return dbUtil.sqlExecute(strSql, objCnn, objTrans)
  End Function
  ''' <summary>
  ''' Mirrors the local builder and adds group, department, status note, transaction status and
  ''' update date values. In this signature discountPriceExemptVAT comes before discountPriceVAT,
  ''' the reverse of StringForExportSale_OrderDetail, so a caller passing arguments by position must
  ''' follow each signature separately. Like saleDate, updateDate is inserted raw, with no quotes.
  ''' </summary>
  Public Shared Function StringForExportSale_OrderDetail_CenterDB(ByVal dtOrderDetailField As DataTable, ByVal transID As Integer, ByVal transComID As Integer, _
                              ByVal orderID As Integer, ByVal productGroupID As Integer, ByVal productGroupCode As String, ByVal productGroupName As String, _
                              ByVal productDeptID As Integer, ByVal productDeptCode As String, ByVal productDeptName As String, _
                              ByVal productID As Integer, ByVal productCode As String, ByVal productName As String, ByVal productSetType As Integer, _
                              ByVal saleMode As Integer, ByVal orderStatus As Integer, ByVal orderStatusNote As String, ByVal transStatus As Integer, _
                              ByVal amount As Decimal, ByVal pricePerUnit As Decimal, ByVal vatType As Integer, ByVal hasServiceCharge As Integer, ByVal totalRetailPrice As Decimal, _
                              ByVal totalRetailPriceBeforeVAT As Decimal, ByVal totalRetailPriceVAT As Decimal, ByVal totalRetailPriceExemptVAT As Decimal, _
                              ByVal discountPrice As Decimal, ByVal discountPriceBeforeVAT As Decimal, ByVal discountPriceExemptVAT As Decimal, _
                              ByVal discountPriceVAT As Decimal, ByVal serviceCharge As Decimal, _
                              ByVal serviceChargeBeforeVAT As Decimal, ByVal serviceChargeVAT As Decimal, _
                              ByVal salePrice As Decimal, ByVal salePriceBeforeVAT As Decimal, _
                              ByVal salePriceVAT As Decimal, ByVal salePriceExemptVAT As Decimal, ByVal parentOrderID As Integer, ByVal saleDate As String, ByVal shopID As Integer, ByVal updateDate As String) As String
    Dim strAdd As String = ""
    ' Each optional value is added only when the field table has its column, which keeps this
    ' tuple the same width as the column list that AddDataForExportSale_OrderDetail_CenterDB
    ' builds from the same field table.
    If HasFieldInDataTable(dtOrderDetailField, "UpdateDate") Then
      strAdd = strAdd & ", " & updateDate & " "
    End If
    If HasFieldInDataTable(dtOrderDetailField, "TotalRetailPriceSCDExemptVAT") Then
      strAdd = strAdd & ", " & Str(totalRetailPriceExemptVAT) & ", " & Str(discountPriceExemptVAT) & ", " & Str(salePriceExemptVAT) & " "
    End If
    ' Group, department and product codes and names, and the status note, are quoted and passed
    ' through ReplaceSuitableStringForSQL. The IDs and status numbers are concatenated as plain
    ' integers.
    Dim strValue As String = transID & ", " & transComID & ", " & orderID & ", " & _
                productGroupID & ", '" & ReplaceSuitableStringForSQL(productGroupCode) & "', '" & ReplaceSuitableStringForSQL(productGroupName) & "', " & _
                productDeptID & ", '" & ReplaceSuitableStringForSQL(productDeptCode) & "', '" & ReplaceSuitableStringForSQL(productDeptName) & "', " & _
                productID & ", '" & ReplaceSuitableStringForSQL(productCode) & "', '" & ReplaceSuitableStringForSQL(productName) & "', " & productSetType & ", " & _
                saleMode & ", " & orderStatus & ", '" & ReplaceSuitableStringForSQL(orderStatusNote) & "', " & transStatus & ", " & Str(amount) & ", " & Str(pricePerUnit) & ", " & vatType & ", " & hasServiceCharge & ", " & _
                 Str(totalRetailPrice) & ", " & Str(totalRetailPriceBeforeVAT) & ", " & _
                 Str(totalRetailPriceVAT) & ", " & Str(discountPrice) & ", " & _
                 Str(discountPriceBeforeVAT) & ", " & _
                 Str(discountPriceVAT) & ", " & Str(serviceCharge) & ", " & _
                 Str(serviceChargeBeforeVAT) & ", " & Str(serviceChargeVAT) & ", " & Str(salePrice) & ", " & Str(salePriceBeforeVAT) & ", " & _
                 Str(salePriceVAT) & ", " & parentOrderID & ", " & saleDate & ", " & shopID & strAdd & " "
    Return strValue
  End Function

  ''' <summary>
  ''' Clears a transaction's promotion discount rows inside objTrans, in the same way as the order
  ''' detail delete, before new rows are inserted.
  ''' </summary>
  Public Shared Function DeleteExportSale_PromotionDiscountDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal transID As Integer, ByVal transComID As Integer, ByVal salePromotionDetailTableName As String) As Integer
    Dim strSQL As String
    strSQL = "Delete From " & salePromotionDetailTableName & " Where TransactionID = " & transID & " AND ComputerID = " & transComID
    Return dbUtil.sqlExecute(strSQL, objCnn, objTrans)
  End Function
  ''' <summary>
  ''' Inserts promotion discount rows with 10 base columns, plus DiscountPriceSCDExemptVAT when the
  ''' field table has it. No builder exists here, so the caller must write each tuple in this column
  ''' order. TypeID and PriceGroupID match the keys that GetOrderPromotionDetailForCalculateData
  ''' groups by.
  ''' </summary>
  Public Shared Function AddDataForExportSale_PromotionDiscountDetail(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal dtPromoDetailField As DataTable, ByVal groupOfAddOrder As String, ByVal salePromotionDetailTableName As String) As Integer
    Dim strField As String = ""
    If HasFieldInDataTable(dtPromoDetailField, "DiscountPriceSCDExemptVAT") Then
      strField = strField & ", DiscountPriceSCDExemptVAT "
    End If
    Dim strSql As String = "INSERT INTO " & salePromotionDetailTableName & "(TransactionID, ComputerID, OrderDetailID, TypeID, PriceGroupID, " & _
                " DiscountPrice, DiscountPriceBeforeVAT, DiscountPriceVAT, SaleDate, ShopID" & strField & ") VALUES " & groupOfAddOrder
    Return dbUtil.sqlExecute(strSql, objCnn, objTrans)
  End Function
End Class
