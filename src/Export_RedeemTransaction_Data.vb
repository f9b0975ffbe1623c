''' <summary>
''' Plain data record for one redeem transaction, holding its identifiers, status, point totals and
''' receipt numbers, with shop and member details, redeem and void times, and the redeemed order
''' lines.
''' </summary>
Class Export_RedeemTransaction_Data
    Public TransactionID As Integer
    Public ComputerID As Integer
    Public RedeemReceiptNo As String
    Public TransactionStatusID As Integer
    Public SessionID As Integer
    Public CloseComputerID As Integer
    Public ComputerRegisterNumber As String
    Public TotalRedeemPoint As Decimal
    Public AfterRedeemPoint As Decimal
    Public isForPayment As Integer
    Public paymentAmount As Decimal
    Public payForTransactionID As Integer
    Public payForComputerID As Integer
    Public ForPaymentReceiptNo As String
    Public RedeemNote As String
    Public RedeemDate As Date

    Public ShopID As Integer
    Public ShopCode As String
    Public ShopName As String

    Public MemberID As Integer
    Public MemberCode As String
    Public MemberGroupCode As String
    Public MemberGroupName As String
    Public MemberFirstName As String
    Public MemberLastName As String

    Public RedeemTime As Date
    Public VoidTime As Date
    Public VoidReason As String

    ''' <summary>
    ''' The list is created with each instance, so callers can add order lines without first
    ''' creating it; it starts out empty.
    ''' </summary>
    Public RedeemOrderList As New List(Of Export_RedeemOrderDetail_Data)
End Class
