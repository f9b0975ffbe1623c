''' <summary>
''' Holds one promotion discount tied to an order detail row and its parent row, with the row's VAT
''' type and the discount split into full, before-VAT, VAT and SCDExemptVAT amounts.
''' NewCalPromoDetail copies its arguments into the matching fields and sets the before-VAT and VAT
''' parts to zero; DiscountPriceSCDExemptVAT keeps its default of zero.
''' Export_CalOrderTransaction_Data keeps these rows in OrderPromotionDetailList and
''' OrderPromotionLinkDetailList.
''' </summary>
Friend Class Export_CalOrderPromotionDetail_Data
    Public OrderDetailID As Integer
    Public ParentOrderDetailID As Integer
    Public TypeID As Integer
    Public PriceGroupID As Integer
    Public PromotionName As String
    Public VATType As Integer
    Public DiscountPrice As Decimal
    Public DiscountPriceBeforeVAT As Decimal
    Public DiscountPriceVAT As Decimal
    Public DiscountPriceSCDExemptVAT As Decimal

    Public Shared Function NewCalPromoDetail(ByVal orderID As Integer, _
                                              ByVal parentOrderID As Integer, _
                                              ByVal typeID As Integer, _
                                              ByVal priceGroupID As Integer, _
                                              ByVal promoName As String, _
                                              ByVal VATType As Integer, _
                                              ByVal discountPrice As Decimal) As Export_CalOrderPromotionDetail_Data
        Dim newCalPromo As New Export_CalOrderPromotionDetail_Data()
        newCalPromo.OrderDetailID = orderID
        newCalPromo.ParentOrderDetailID = parentOrderID
        newCalPromo.TypeID = typeID
        newCalPromo.PriceGroupID = priceGroupID
        newCalPromo.PromotionName = promoName
        newCalPromo.VATType = VATType
        newCalPromo.DiscountPrice = discountPrice
        newCalPromo.DiscountPriceBeforeVAT = 0
        newCalPromo.DiscountPriceVAT = 0
        Return newCalPromo
    End Function

End Class
