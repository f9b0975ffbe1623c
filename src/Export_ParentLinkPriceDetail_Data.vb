''' <summary>
''' Totals child link-row prices per parent order. NewOrUpdateParentLinkDetail finds the entry with
''' the matching ParentOrderID, adds the price to TotalPrice and raises TotalChildRecord only for a
''' nonzero price; with no match, it appends a new entry from NewParentLinkDetail, which counts one
''' record only when the price is nonzero. For example, prices 30, 0 and 20 for parent 5 give one
''' entry with TotalPrice 50 and TotalChildRecord 2. These methods never touch CalculateChildRecord
''' beyond zeroing it, and they leave every Left field at zero.
''' </summary>
Friend Class Export_ParentLinkPriceDetail_Data
    Public ParentOrderID As Integer
    Public TotalPrice As Decimal
    Public TotalChildRecord As Integer
    Public CalculateChildRecord As Integer
    Public TotalRetailPriceLeft As Decimal
    Public TotalRetailPriceBeforeVATLeft As Decimal
    Public TotalRetailPriceVATLeft As Decimal
    Public TotalRetailPriceSCDExemptVATLeft As Decimal
    Public DiscountPriceLeft As Decimal
    Public DiscountPriceBeforeVATLeft As Decimal
    Public DiscountPriceVATLeft As Decimal
    Public DiscountPriceSCDExemptVATLeft As Decimal
    Public ServiceChargeLeft As Decimal
    Public ServiceChargeBeforeVATLeft As Decimal
    Public ServiceChargeVATLeft As Decimal
    Public SalePriceLeft As Decimal
    Public SalePriceBeforeVATLeft As Decimal
    Public SalePriceVATLeft As Decimal
    Public SalePriceSCDExemptVATLeft As Decimal

    Public Shared Function NewParentLinkDetail(ByVal parentOrderID As Integer, _
                                               ByVal Price As Decimal) As Export_ParentLinkPriceDetail_Data
        Dim newCalices As New Export_ParentLinkPriceDetail_Data
        newCalices.ParentOrderID = parentOrderID
        newCalices.TotalPrice = Price
        If Price <> 0 Then newCalices.TotalChildRecord = 1
        newCalices.CalculateChildRecord = 0
        Return newCalices
    End Function

    Public Shared Sub NewOrUpdateParentLinkDetail(ByRef calLinkDetailList As List(Of Export_ParentLinkPriceDetail_Data), _
                                              ByVal parentOrderID As Integer, _
                                              ByVal price As Decimal)
        Dim found As Boolean = False
        For Each c As Export_ParentLinkPriceDetail_Data In calLinkDetailList
            If c.ParentOrderID = parentOrderID Then
                c.TotalPrice += price
                If price <> 0 Then c.TotalChildRecord += 1
                found = True
                Exit For
            End If
        Next
        If found = False Then
            calLinkDetailList.Add(NewParentLinkDetail(parentOrderID, price))
        End If
    End Sub

End Class
