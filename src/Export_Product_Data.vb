''' <summary>
''' Plain data record for one product, holding its own ID, code and name with copies of its
''' department's and group's ID, code and name, plus integer flags and an update date.
''' </summary>
Class Export_Product_Data
    Public ProductID As Integer
    Public ProductCode As String
    Public ProductName As String
    Public ProductDeptID As Integer
    Public ProductDeptCode As String
    Public ProductDeptName As String
    Public ProductGroupID As Integer
    Public ProductGroupCode As String
    Public ProductGroupName As String
    Public ProductSetType As Integer
    Public VATType As Integer
    Public HasServiceCharge As Integer
    Public Activated As Integer
    Public Deleted As Integer
    Public UpdateDate As Date
End Class
