''' <summary>
''' Plain data record holding a small unit, a large unit and their integer ratios.
''' </summary>
Class Export_MaterialUnit_Data
    Public UnitSmallID As Integer
    Public UnitID As Integer

    Public UnitSmallName As String
    Public UnitLargeName As String

    Public UnitSmallRatio As Integer
    Public UnitLargeRatio As Integer
End Class
