''' <summary>
''' Plain data record for one material, holding its own ID, code and name with copies of its
''' department's and group's ID, code and name, plus integer flags and an update date.
''' </summary>
Class Export_Material_Data
    Public MaterialID As Integer
    Public MaterialCode As String
    Public MaterialName As String
    Public MaterialDeptID As Integer
    Public MaterialDeptCode As String
    Public MaterialDeptName As String
    Public MaterialGroupID As Integer
    Public MaterialGroupCode As String
    Public MaterialGroupName As String
    Public TaxType As Integer
    Public UnitSmallID As Integer
    Public Deleted As Integer
    Public UpdateDate As Date
End Class
