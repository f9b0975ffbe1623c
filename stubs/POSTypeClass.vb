' Stand-in for the enums of POSTypeClass and POSTypeClass.Sale, part of an outside assembly that
' can't be had here. Called members only; values from the literals and comments of their callers.
' Where no caller shows a value (Replace, the order line and product set values) one is chosen
' from the statuses and product set types the SQL already names.
Namespace POSTypeClass
    Public Enum RecTransStatus
        Save = 2
        Void = 5
        CloseCheckAndVoid = 8
        Other = 11
        VoidOther = 12
    End Enum

    Public Enum RetailVATType
        VATExempt = 0
        IncludeVAT = 1
        NotCalVAT = 2
    End Enum

    Public Enum ServiceChargeType
        PercentFromTotalRetailPrice = 1
        PercentFromSalePrice = 2
        From_RetailPrice = 1
        From_NetPrice = 2
    End Enum

    Public Enum PriceIncludeServiceChargeType
        NotCalculate = 0
    End Enum

    ''' <summary>
    ''' Order line statuses: 1, 2, 4 and 5 are the lines that are not void.
    ''' </summary>
    Public Enum OrderStatus
        Normal = 1
        NonActiveNormal = 2
        Void = 3
        Promotion = 4
        NonActivePromotion = 5
        NonActiveVoid = 6
    End Enum
End Namespace

Namespace POSTypeClass.Sale
    Public Class Sale_OrderTransaction_Info
        Public Enum enumStatus
            Sale = 2
            Void = 5
            Replace = 8
        End Enum
    End Class

    Public Class Sale_OrderDetail_Info
        Public Enum enumOrderDStatus
            Sale = 1
            Void = 3
        End Enum

        Public Enum enumSaleByProductType
            Product = 0
            ProductDept = 1
            ProductGroup = 2
        End Enum

        Public Enum enumProductSet
            DefaultProduct = 14
            CurrencyInput = 16
        End Enum
    End Class
End Namespace
