''' <summary>
''' Plain data record of one product price, its sale mode and its date range.
''' </summary>
Class Export_ProductPrice_Data
    Public ProductPriceID As Integer
    Public ProductID As Integer
    Public SaleMode As Integer
    Public ProductPrice As Decimal
    Public FromDate As Date
    Public ToDate As Date
End Class
