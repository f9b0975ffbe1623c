''' <summary>
''' One payment on a transaction. Unlike order lines, the before-tax and tax parts are passed in
''' ready-made, not worked out afterwards.
''' </summary>
Friend Class Export_CalPaymentDetail_Data
    Public PayDetailID As Integer
    Public PayTypeID As Integer
    Public PayTypeName As String
    ''' <summary>
    ''' Nothing checks that PayPriceBeforeVAT plus PayPriceVAT equals PayPrice. A caller passing
    ''' 100, 90 and 5 gets those three numbers stored unchanged.
    ''' </summary>
    Public PayPrice As Decimal
    Public PayPriceBeforeVAT As Decimal
    Public PayPriceVAT As Decimal
    ''' <summary>
    ''' CreditCardType and CreditCardTypeName are filled independently, so they can disagree if the
    ''' caller passes a mismatched pair.
    ''' </summary>
    Public CreditCardType As Integer
    Public CreditCardTypeName As String
    Public CreditCardNo As String
    Public BankName As String
    Public PaymentNote As String
    ''' <summary>
    ''' Set only by the factory's last two arguments. With plain New they stay zero and Nothing,
    ''' even though the current pay type is filled.
    ''' </summary>
    Public OriginalPayTypeID As Integer
    Public OriginalPayTypeName As String

    ''' <summary>
    ''' Sets every field. The original pay type ID and name are kept beside the current pair.
    ''' </summary>
    Public Shared Function NewCalPaymentDetail(ByVal payDetailID As Integer, _
                                          ByVal payTypeID As Integer, _
                                          ByVal payTypeName As String, _
                                          ByVal payPrice As Decimal, _
                                          ByVal payPriceBeforeVAT As Decimal, _
                                          ByVal payPriceVAT As Decimal, _
                                          ByVal creditCardType As Integer, _
                                          ByVal ccTypeName As String, _
                                          ByVal creditCardNo As String, _
                                          ByVal bankName As String, _
                                          ByVal paymentNote As String, _
                                          ByVal originalPayTypeID As Integer, _
                                          ByVal originalPayTypeName As String) As Export_CalPaymentDetail_Data
        ' Plain New leaves every field at zero or Nothing. The assignments below overwrite all
        ' thirteen fields from the arguments.
        Dim newPay As New Export_CalPaymentDetail_Data
        newPay.PayDetailID = payDetailID
        newPay.PayTypeID = payTypeID
        newPay.PayTypeName = payTypeName
        newPay.PayPrice = payPrice
        newPay.PayPriceBeforeVAT = payPriceBeforeVAT
        newPay.PayPriceVAT = payPriceVAT
        newPay.CreditCardType = creditCardType
        ' The ccTypeName argument fills CreditCardTypeName. Positional callers must pass the type
        ' name right after the card type number.
        newPay.CreditCardTypeName = ccTypeName
        newPay.CreditCardNo = creditCardNo
        newPay.BankName = bankName
        newPay.PaymentNote = paymentNote
        newPay.OriginalPayTypeID = originalPayTypeID
        newPay.OriginalPayTypeName = originalPayTypeName
        ' Each call returns a new instance, so two payments built from the same arguments are
        ' still separate objects.
        Return newPay
    End Function

End Class
