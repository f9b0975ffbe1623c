' Carries one transaction's header data, its totals with each split into full, before-VAT, VAT and
' in places SCDExemptVAT amounts, and the row lists attached to it.
' Export_CalServiceCharge_Data.CalculateTotalServiceChargeBeforeVATANDVATInList reads
' ServiceChargeVAT and ServiceChargeBeforeVAT from this object as the totals it spreads over the
' VAT types.
Imports System.Collections.Generic

Friend Class Export_CalOrderTransaction_Data
    Public TransactionID As Integer
    Public ComputerID As Integer
    Public ReceiptNo As String
    Public TransactionName As String
    Public QueueName As String
    Public TransactionStatusID As Integer
    Public SaleMode As Integer
    Public NoCustomer As Integer
    Public TableID As Integer
    Public TableName As String
    Public ReferenceNo As String
    Public SessionID As Integer
    Public CloseComputerID As Integer
    Public ComputerRegisterNumber As String
    Public TotalRetailPrice As Decimal
    Public TotalRetailPriceBeforeVAT As Decimal
    Public TotalRetailPriceVAT As Decimal
    Public TotalRetailPriceSCDExemptVAT As Decimal
    Public DiscountPrice As Decimal
    Public DiscountPriceBeforeVAT As Decimal
    Public DiscountPriceVAT As Decimal 'Store from Detail Level
    Public DiscountPriceSCDExemptVAT As Decimal
    Public OtherIncome As Decimal
    Public OtherIncomeBeforeVAT As Decimal
    Public OtherIncomeVAT As Decimal
    Public ServiceCharge As Decimal
    Public ServiceChargeBeforeVAT As Decimal
    Public ServiceChargeVAT As Decimal
    Public ReceiptSalePrice As Decimal
    Public ReceiptSalePriceBeforeVAT As Decimal
    Public ReceiptSalePriceVAT As Decimal
    Public TransactionExemptVAT As Decimal
    Public TransactionExcludeVAT As Decimal
    Public TransactionVATAble As Decimal 'Not used value
    Public TransactionVAT As Decimal
    Public TotalAmount As Decimal
    Public SaleDate As Date
    Public ShopID As Integer
    Public ShopCode As String
    Public ShopName As String
    Public IsCalculateServiceCharge As Integer
    Public MemberID As Integer
    Public MemberCode As String
    Public MemberGroupCode As String
    Public MemberGroupName As String
    Public MemberFirstName As String
    Public MemberLastName As String
    Public VATPercent As Decimal
    Public ServiceChargePercent As Decimal
    Public OpenTime As Date
    Public PaidTime As Date
    Public VoidTime As Date
    Public VoidReason As String
    '-----------------------------------------------
    Public OrderDetailList As List(Of Export_CalOrderDetail_Data)
    Public OrderPromotionDetailList As List(Of Export_CalOrderPromotionDetail_Data)
    Public PaymentDetailList As List(Of Export_CalPaymentDetail_Data)
    '----------------------------------------------
    ' for Cal Child Order of LinkProduct use
    '----------------------------------------------
    Public OrderLinkDetailList As List(Of Export_CalOrderDetail_Data) 'Use for Calculate
    Public OrderPromotionLinkDetailList As List(Of Export_CalOrderPromotionDetail_Data)

    ''' <summary>
    ''' Entries are Export_ParentLinkPriceDetail_Data objects; there is one per ParentOrderID when
    ''' they are added through NewOrUpdateParentLinkDetail.
    ''' </summary>
    Public ParentLinkForCalculateList As List(Of Export_ParentLinkPriceDetail_Data) 'Store Balance Price for calcuate


    ''' <summary>
    ''' Every list starts empty rather than Nothing, so code can Add to or loop over any of them on
    ''' a new instance without a null check; the scalar fields keep their defaults of zero, Nothing
    ''' or the zero date.
    ''' </summary>
    Public Sub New()
        Me.OrderDetailList = New List(Of Export_CalOrderDetail_Data)
        Me.OrderPromotionDetailList = New List(Of Export_CalOrderPromotionDetail_Data)
        Me.PaymentDetailList = New List(Of Export_CalPaymentDetail_Data)
        Me.OrderLinkDetailList = New List(Of Export_CalOrderDetail_Data)
        Me.OrderPromotionLinkDetailList = New List(Of Export_CalOrderPromotionDetail_Data)
        Me.ParentLinkForCalculateList = New List(Of Export_ParentLinkPriceDetail_Data)
    End Sub

End Class
