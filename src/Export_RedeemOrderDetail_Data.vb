''' <summary>
''' Holds one order line of a redeem transaction: the product redeemed, its amount, voucher details,
''' point figures and a payment amount. The shared factory NewRedeemOrderDetail builds an instance
''' in one call by copying each argument into the field of the same name. Nothing is computed or
''' checked, so TotalPoint is stored exactly as passed and is not derived from PointPerUnit or
''' Amount.
''' </summary>
Class Export_RedeemOrderDetail_Data
    Public OrderDetailID As Integer
    Public RedeemID As Integer
    Public RedeemName As String
    Public ProductID As Integer
    Public ProductCode As String
    Public ProductName As String
    Public Amount As Decimal
    Public RedeemType As Integer
    Public VoucherTypeID As Integer
    Public VoucherTypeName As String
    Public VoucherNumber As String

    Public PointPerUnit As Decimal
    Public PointPerPaymentAmount As Decimal
    Public TotalPoint As Decimal

    Public PaymentAmount As Decimal

    ''' <summary>
    ''' All arguments are positional and many share a type, so callers must keep the exact order;
    ''' swapping pointPerUnit and totalPoint, for example, still compiles.
    ''' </summary>
    Public Shared Function NewRedeemOrderDetail(ByVal orderID As Integer, _
                                                ByVal redeemID As Integer, ByVal redeemName As String, _
                                                ByVal productID As Integer, ByVal productCode As String, ByVal productName As String, ByVal amount As Decimal, ByVal redeemType As Integer, _
                                                ByVal voucherTypeID As Integer, ByVal voucherTypeName As String, ByVal voucherNumber As String, _
                                                ByVal pointPerUnit As Decimal, ByVal pointPerPaymentAmount As Decimal, ByVal totalPoint As Decimal, _
                                                ByVal paymentAmount As Decimal) _
                                                As Export_RedeemOrderDetail_Data
        Dim orderDetail As New Export_RedeemOrderDetail_Data()
        ' The orderID argument fills OrderDetailID, even though its name differs from the field.
        orderDetail.OrderDetailID = orderID
        orderDetail.RedeemID = redeemID
        orderDetail.RedeemName = redeemName

        orderDetail.ProductID = productID
        orderDetail.ProductCode = productCode
        orderDetail.ProductName = productName
        orderDetail.Amount = amount

        orderDetail.RedeemType = redeemType
        orderDetail.VoucherTypeID = voucherTypeID
        orderDetail.VoucherTypeName = voucherTypeName
        orderDetail.VoucherNumber = voucherNumber

        orderDetail.PointPerUnit = pointPerUnit
        orderDetail.PointPerPaymentAmount = pointPerPaymentAmount
        orderDetail.TotalPoint = totalPoint

        orderDetail.PaymentAmount = paymentAmount

        ' Each call returns a new instance, and string fields keep whatever was passed, including
        ' Nothing.
        Return orderDetail
    End Function
End Class
