''' <summary>
''' Holds one module-wide constant, a default decimal-digit count of 2.
''' </summary>
Module GlobalVariable
    Friend Const EXPORTVAT_DEFAULT_DECIMALDIGIT As Integer = 2
End Module
