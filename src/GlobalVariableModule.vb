''' <summary>
''' Shared integer codes. The PRICEINCLUDESERVICECHARGE values choose how service charge relates to
''' prices, and Export_CalServiceCharge_Data compares against NONE to pick its formula. The
''' DASHBOARD values select product, department or group breakdowns.
''' </summary>
Module GlobalVariableModule
#Region "Class Calculate Constant"
    Friend Const PRICEINCLUDESERVICECHARGE_NONE As Integer = 0
    Friend Const PRICEINCLUDESERVICECHARGE_ALLPRODUCT_SCPERCENTFROMTRANSACTION As Integer = 1
    Friend Const PRICEINCLUDESERVICECHARGE_ONLYHASSERVICECHARGE As Integer = 2
    Friend Const PRICEINCLUDESERVICECHARGE_ALLPRODUCT_SCPERCENTFROMCONFIG As Integer = 3
#End Region

#Region "Dashboard"
    Friend Const DASHBOARD_SALEBYPRODUCT_PRODUCT As Integer = 1
    Friend Const DASHBOARD_SALEBYPRODUCT_PRODUCTDEPT As Integer = 2
    Friend Const DASHBOARD_SALEBYPRODUCT_PRODUCTGROUP As Integer = 3
#End Region
End Module
