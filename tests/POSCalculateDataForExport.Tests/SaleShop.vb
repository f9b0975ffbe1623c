''' <summary>
''' A shop filled by hand for the sale tests: shop 1 with 10% service charge from the sale price and
''' VAT 7%, two sales (1 on 2026-12-01 with a discounted line, service charge and a card payment; 2
''' on 2026-12-02 with a VAT-exempt line) and the masters they name.
''' </summary>
Public MustInherit Class SaleShop
    Inherits TestDatabase

    Protected Sub AddShop()
        Exec(shop, "INSERT INTO ProductLevel(ProductLevelID, ProductLevelCode, ProductLevelName, ServiceChargeType, ServiceCharge) VALUES (1, 'S01', 'Shop one', 2, 10)")
        Exec(shop, "INSERT INTO ComputerName VALUES (1, 'REG-001')")
        Exec(shop, "INSERT INTO DocumentType(DocumentTypeID, ShopID, ComputerID, LangID, DocumentTypeHeader) VALUES (8, 0, 1, 1, 'RC')")
        Exec(shop, "INSERT INTO TableNo VALUES (5, 'T5')")
        Exec(shop, "INSERT INTO ProductGroup(ProductGroupID, ProductLevelID, ProductGroupCode, ProductGroupName) VALUES (1, 1, 'G1', 'Food')")
        Exec(shop, "INSERT INTO ProductDept(ProductDeptID, ProductGroupID, ProductDeptCode, ProductDeptName) VALUES (1, 1, 'D1', 'Main')")
        Exec(shop, "INSERT INTO Products(ProductID, ProductCode, ProductName, ProductDeptID, VATType) VALUES (1, 'P1', 'Rice', 1, 1), (2, 'P2', 'Soup', 1, 1), (3, 'P3', 'Water', 1, 0)")
        Exec(shop, "INSERT INTO PayType(TypeID, DisplayName) VALUES (1, 'Cash'), (2, 'Credit card')")
        Exec(shop, "INSERT INTO Export_Sale_Setting VALUES (2, 0)")
    End Sub

    ''' <summary>
    ''' Adds a paid transaction on computer 1 with its stored totals and its lines, given as
    ''' (OrderDetailID, ProductID, Amount, VATType, TotalRetailPrice, SalePrice), and one cash payment
    ''' of the receipt total.
    ''' </summary>
    Protected Sub AddSale(ByVal transID As Integer, ByVal saleDate As String, ByVal receiptSalePrice As Decimal, ByVal serviceCharge As Decimal, ByVal serviceChargeVAT As Decimal, ByVal transactionVAT As Decimal, ParamArray lines As Decimal()())
        Dim discount As Decimal = lines.Sum(Function(l) l(4) - l(5))
        Exec(shop, "INSERT INTO OrderTransaction(TransactionID, ComputerID, ReceiptID, ReceiptYear, ReceiptMonth, DocType, TransactionStatusID, CloseComputerID, IsCalculateServiceCharge, ServiceChargePercent, " &
                   "ServiceCharge, ServiceChargeVAT, ReceiptSalePrice, ReceiptDiscount, ReceiptTotalAmount, TransactionVAT, PaidTime, SaleDate, ShopID) VALUES (@p0, 1, @p0, 2026, 12, 8, 2, 1, @p1, @p2, @p3, @p4, @p5, @p6, @p5, @p8, @p7, @p7, 1)",
             transID, If(serviceCharge = 0, 0, 1), If(serviceCharge = 0, 0, 10), serviceCharge, serviceChargeVAT, receiptSalePrice, discount, saleDate, transactionVAT)
        For Each l As Decimal() In lines
            Exec(shop, "INSERT INTO OrderDetail(TransactionID, ComputerID, OrderDetailID, ProductID, Amount, VATType, RetailPrice, Price) VALUES (@p0, 1, @p1, @p2, @p3, @p4, @p5, @p5)", transID, l(0), l(1), l(2), l(3), l(4) / l(2))
            Exec(shop, "INSERT INTO OrderDiscountDetail VALUES (@p0, 1, @p1, @p2, @p2, @p3)", transID, l(0), l(4), l(5))
            If l(4) <> l(5) Then Exec(shop, "INSERT INTO OrderPromotionDiscountDetail VALUES (@p0, 1, @p1, 1, 3, @p2)", transID, l(0), l(4) - l(5))
        Next
        Exec(shop, "INSERT INTO PayDetail(TransactionID, ComputerID, PayDetailID, PayTypeID, Amount) VALUES (@p0, 1, 1, 1, @p1)", transID, receiptSalePrice)
    End Sub

    ''' <summary>
    ''' Sale 1: Rice 107.00 and two Soup at 200.00 less 20.00, service charge 28.70, paid 100.00 in
    ''' cash and 215.70 by card. Sale 2: Rice 100.00 and exempt Water 50.00, paid in cash.
    ''' </summary>
    Protected Sub AddTwoSales()
        AddShop()
        AddSale(1, "2026-12-01", 315.7D, 26.82D, 1.88D, 20.65D, {1, 1, 1, 1, 107, 107}, {2, 2, 2, 1, 200, 180})
        Exec(shop, "UPDATE PayDetail SET Amount = 100 WHERE TransactionID = 1")
        Exec(shop, "INSERT INTO PayDetail(TransactionID, ComputerID, PayDetailID, PayTypeID, Amount, CreditCardType, CreditCardNo) VALUES (1, 1, 2, 2, 215.70, 1, '4111')")
        AddSale(2, "2026-12-02", 150, 0, 0, 6.54D, {1, 1, 1, 1, 100, 100}, {2, 3, 1, 0, 50, 50})
    End Sub
End Class
