''' <summary>
''' Plain data record of a payment type's ID, name and four integer flags.
''' </summary>
Class Export_PaymentType_Data
    Public PayTypeID As Integer
    Public PayTypeName As String
    Public IsSale As Integer
    Public IsVAT As Integer
    Public IsStockOnly As Integer
    Public IsAvailable As Integer
End Class
