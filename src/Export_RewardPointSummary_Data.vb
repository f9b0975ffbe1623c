''' <summary>
''' Holds a member's code, names, total reward points and update date.
''' </summary>
Friend Class Export_RewardPointSummary_Data
    Public MemberID As Integer
    Public MemberCode As String
    Public FirstName As String
    Public LastName As String
    Public TotalPoint As Decimal
    Public UpdateDate As Date
End Class
