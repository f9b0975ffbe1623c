Imports System.Collections.Generic

''' <summary>
''' One order line. The caller supplies the whole amounts. The before-tax, tax and SCDExemptVAT
''' parts start at zero and are filled in later.
''' </summary>
Friend Class Export_CalOrderDetail_Data
    Public OrderDetailID As Integer
    Public ProductGroupID As Integer
    Public ProductGroupCode As String
    Public ProductGroupName As String
    Public ProductDeptID As Integer
    Public ProductDeptCode As String
    Public ProductDeptName As String
    Public ProductID As Integer
    Public ProductCode As String
    Public ProductName As String
    Public ProductSetType As Integer
    Public SaleMode As Integer
    Public OrderStatusID As Integer
    Public Amount As Decimal
    Public PricePerUnit As Decimal
    ''' <summary>
    ''' NewCalOrderDetail never assigns these two, so on a line built by the factory they stay zero
    ''' until something else sets them.
    ''' </summary>
    Public PricePerUnitBeforeVAT As Decimal
    Public PricePerUnitVAT As Decimal
    Public VATType As Integer
    Public HasServiceCharge As Integer
    ''' <summary>
    ''' ParentOrderID ties a child line to its parent line. ChildPriceForCalculate is only stored
    ''' here and is not used by any code in this class.
    ''' </summary>
    Public ParentOrderID As Integer
    Public ChildPriceForCalculate As Decimal
    Public TotalRetailPrice As Decimal
    Public TotalRetailPriceBeforeVAT As Decimal
    Public TotalRetailPriceVAT As Decimal
    ''' <summary>
    ''' Retail, discount and sale prices each carry a third, SCDExemptVAT part besides before-tax
    ''' and tax. ServiceCharge has only the two usual parts.
    ''' </summary>
    Public TotalRetailPriceSCDExemptVAT As Decimal
    Public DiscountPrice As Decimal
    Public DiscountPriceBeforeVAT As Decimal
    Public DiscountPriceVAT As Decimal
    Public DiscountPriceSCDExemptVAT As Decimal
    Public ServiceCharge As Decimal
    Public ServiceChargeBeforeVAT As Decimal
    Public ServiceChargeVAT As Decimal
    Public SalePrice As Decimal
    Public SalePriceBeforeVAT As Decimal
    Public SalePriceVAT As Decimal
    Public SalePriceSCDExemptVAT As Decimal
    ''' <summary>
    ''' Holds an empty list when built by NewCalOrderDetail. Holds Nothing when built with plain
    ''' New.
    ''' </summary>
    Public PaymentByOrderDetailList As List(Of Export_CalPaymentDetail_Data)

    ''' <summary>
    ''' Argument order differs from field order: parentOrderID comes before amount, and
    ''' childPriceForCalculate is last. Positional calls must follow this signature, not the field
    ''' list.
    ''' </summary>
    Public Shared Function NewCalOrderDetail(ByVal orderID As Integer, _
                                             ByVal productGroupID As Integer, _
                                             ByVal productGroupCode As String, _
                                             ByVal productGroupName As String, _
                                             ByVal productDeptID As Integer, _
                                             ByVal productDeptCode As String, _
                                             ByVal productDeptName As String, _
                                             ByVal productID As Integer, _
                                             ByVal productCode As String, _
                                             ByVal productName As String, _
                                             ByVal productSetType As Integer, _
                                             ByVal saleMode As Integer, _
                                             ByVal orderStatusID As Integer, _
                                             ByVal parentOrderID As Integer, _
                                             ByVal amount As Decimal, _
                                             ByVal pricePerUnit As Decimal, _
                                             ByVal VATType As Integer, _
                                             ByVal hasServiceCharge As Integer, _
                                             ByVal totalRetailPrice As Decimal, _
                                             ByVal discountPrice As Decimal, _
                                             ByVal serviceCharge As Decimal, _
                                             ByVal salePrice As Decimal, _
                                             ByVal childPriceForCalculate As Decimal) As Export_CalOrderDetail_Data
        ' Plain New leaves every field at its default. Each value below overwrites that default,
        ' and the payment list is created at the end.
        Dim newOrder As New Export_CalOrderDetail_Data
        ' The orderID argument fills OrderDetailID, so callers pass the line's own ID here, not a
        ' transaction ID.
        newOrder.OrderDetailID = orderID
        newOrder.ProductGroupID = productGroupID
        newOrder.ProductGroupCode = productGroupCode
        newOrder.ProductGroupName = productGroupName
        newOrder.ProductDeptID = productDeptID
        newOrder.ProductDeptCode = productDeptCode
        newOrder.ProductDeptName = productDeptName
        newOrder.ProductID = productID
        newOrder.ProductCode = productCode
        newOrder.ProductName = productName
        newOrder.ProductSetType = productSetType
        newOrder.SaleMode = saleMode
        newOrder.OrderStatusID = orderStatusID
        newOrder.Amount = amount
        ' Only the whole unit price is copied. Its before-tax and tax parts are left at zero.
        newOrder.PricePerUnit = pricePerUnit
        newOrder.VATType = VATType
        newOrder.HasServiceCharge = hasServiceCharge
        ' Set here, after the service-charge flag, even though parentOrderID sits before amount in
        ' the signature and childPriceForCalculate comes last.
        newOrder.ParentOrderID = parentOrderID
        newOrder.ChildPriceForCalculate = childPriceForCalculate
        newOrder.TotalRetailPrice = totalRetailPrice
        ' The split parts stay zero until the tax split runs. Until then they do not add up to the
        ' whole amounts.
        newOrder.TotalRetailPriceBeforeVAT = 0
        newOrder.TotalRetailPriceVAT = 0
        newOrder.TotalRetailPriceSCDExemptVAT = 0
        ' Discount follows the same pattern as retail price: the whole amount from the caller,
        ' with three split parts reset to zero.
        newOrder.DiscountPrice = discountPrice
        newOrder.DiscountPriceBeforeVAT = 0
        newOrder.DiscountPriceVAT = 0
        newOrder.DiscountPriceSCDExemptVAT = 0
        ' Service charge has no SCDExemptVAT part, so only two split fields are reset.
        newOrder.ServiceCharge = serviceCharge
        newOrder.ServiceChargeBeforeVAT = 0
        newOrder.ServiceChargeVAT = 0
        ' With salePrice 90 passed in, SalePrice reads 90 while SalePriceBeforeVAT, SalePriceVAT
        ' and SalePriceSCDExemptVAT all read 0 until the split runs.
        newOrder.SalePrice = salePrice
        newOrder.SalePriceBeforeVAT = 0
        newOrder.SalePriceVAT = 0
        newOrder.SalePriceSCDExemptVAT = 0
        ' Each line gets its own empty payment list, never shared with another line.
        newOrder.PaymentByOrderDetailList = New List(Of Export_CalPaymentDetail_Data)
        ' Each call returns a fresh instance, so changing one line's fields never touches another
        ' line.
        Return newOrder
    End Function
End Class
