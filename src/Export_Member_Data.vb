''' <summary>
''' Flat member record. Every field starts at its type default until the caller sets it.
''' </summary>
Friend Class Export_Member_Data
    ''' <summary>
    ''' Member group ID, code and name are stored side by side, and nothing here links them to a
    ''' group record.
    ''' </summary>
    Public MemberID As Integer
    Public MemberGroupID As Integer
    Public MemberGroupCode As String
    Public MemberGroupName As String
    Public MemberCode As String
    Public Gender As Integer
    Public FirstName As String
    Public LastName As String
    Public Address1 As String
    Public Address2 As String
    Public City As String
    Public ZipCode As String
    ''' <summary>
    ''' ProviceID and ProvinceName are set independently, so they can disagree.
    ''' </summary>
    Public ProviceID As Integer
    Public ProvinceName As String
    Public Telephone As String
    Public Mobile As String
    Public Fax As String
    Public EMail As String
    ''' <summary>
    ''' BirthDay, ExpireDate, InputDate and UpdateDate hold the default Date value, not Nothing,
    ''' until set.
    ''' </summary>
    Public BirthDay As Date
    Public ExpireDate As Date
    Public IDCardNumber As String
    Public InsertAtShopID As Integer
    Public InsertAtShopCode As String
    Public InsertAtShopName As String
    Public InputDate As Date
    Public UpdateDate As Date
End Class
