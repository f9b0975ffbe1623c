''' <summary>
''' One material line of a stock document. It has no factory, so every field starts at its type
''' default: zero, Nothing or the default Date.
''' </summary>
Friend Class Export_CalDocDetail_Data
    Public DetailID As Integer
    Public MaterialGroupID As Integer
    Public MaterialGroupCode As String
    Public MaterialGroupName As String
    Public MaterialDeptID As Integer
    Public MaterialDeptCode As String
    Public MaterialDeptName As String
    Public MaterialID As Integer
    Public MaterialCode As String
    Public MaterialName As String
    ''' <summary>
    ''' Amount and UnitSmallAmount are separate fields, and UnitRatio is not applied between them
    ''' here, so the caller must set both.
    ''' </summary>
    Public Amount As Decimal
    Public PricePerUnit As Decimal
    Public TaxType As Integer
    ''' <summary>
    ''' Retail, discount and net price each keep a whole amount plus before-tax and tax parts.
    ''' Nothing here keeps the three parts consistent, so whoever fills one group must fill all
    ''' three.
    ''' </summary>
    Public TotalRetailPrice As Decimal
    Public TotalRetailPriceBeforeVAT As Decimal
    Public TotalRetailPriceVAT As Decimal
    Public DiscountPrice As Decimal
    Public DiscountPriceBeforeVAT As Decimal
    Public DiscountPriceVAT As Decimal
    Public NetPrice As Decimal
    Public NetPriceBeforeVAT As Decimal
    Public NetPriceVAT As Decimal
    Public UnitSmallAmount As Decimal
    ''' <summary>
    ''' Two units sit side by side, each as an ID and name pair.
    ''' </summary>
    Public UnitID As Integer
    Public UnitName As String
    Public UnitSmallID As Integer
    Public UnitSmallName As String
    Public UnitRatio As Decimal
    ''' <summary>
    ''' ExtraValue and ExtraText slots stay zero or Nothing unless a caller sets them.
    ''' </summary>
    Public ExtraValue1 As Decimal
    Public ExtraValue2 As Decimal
    Public ExtraValue3 As Decimal
    Public ExtraValue4 As Decimal
    Public ExtraValue5 As Decimal
    Public ExtraText1 As String
    Public ExtraText2 As String
    Public ExtraText3 As String
    Public ExtraText4 As String
    Public ExtraText5 As String
    Public MovementInStock As Integer
End Class
