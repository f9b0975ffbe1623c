''' <summary>
''' Plain data record of one reward point entry, holding member, date, total points, shop, source
''' transaction and receipt, point type with description, reason and insertion time.
''' </summary>
Class Export_RewardPointHistory_Data
    ''' <summary>
    ''' HistoryID is a String, unlike the Integer IDs in the other fields.
    ''' </summary>
    Public HistoryID As String
    Public HistroyComputerID As Integer
    Public MemberID As Integer
    Public MemberCode As String
    Public FirstName As String
    Public LastName As String
    Public PointDate As Date
    Public TotalPoint As Decimal

    Public ShopID As Integer
    Public ShopCode As String
    Public ShopName As String

    Public TransactionID As Integer
    Public ComputerID As Integer
    Public ReceiptNumber As String
    Public PointType As Integer
    Public PointTypeDescription As String
    Public Reason As String

    Public InsertAtHQDateTime As DateTime
End Class
