''' <summary>
''' One stock document with before-tax and tax totals. DocDetailList starts empty and is never
''' Nothing.
''' </summary>
Friend Class Export_CalDocument_Data
    Public DocumentID As Integer
    Public ShopID As Integer
    Public DocumentTypeID As Integer
    Public DocumentTypeName As String
    Public DocumentNo As String
    Public DocumentStatusID As Integer
    ''' <summary>
    ''' Held as an Integer, not a Boolean, so it can take any whole value the caller sets.
    ''' </summary>
    Public AlreadyReferFromOtherDocument As Integer
    Public DocumentDate As Date
    Public InventoryID As Integer
    Public InventoryCode As String
    Public InventoryName As String
    ''' <summary>
    ''' From and To inventory triples sit beside the plain Inventory triple, and all three are
    ''' filled independently.
    ''' </summary>
    Public FromInventoryID As Integer
    Public FromInventoryCode As String
    Public FromInventoryName As String
    Public ToInventoryID As Integer
    Public ToInventoryCode As String
    Public ToInventoryName As String
    Public InvoiceRef As String
    Public DocumentNote As String
    Public TermOfPaymentID As Integer
    Public TermOfPayment As String
    Public DueDate As Date
    Public RefFromDocumentNo As String
    Public RefFromDocumentID As Integer
    Public RefFromDocumentShopID As Integer
    Public VendorID As Integer
    Public VendorCode As String
    Public VendorName As String
    Public TaxPercent As Decimal
    ''' <summary>
    ''' Document totals keep only before-tax and tax parts, with no whole amount as detail lines
    ''' have. They are not summed from DocDetailList here, so the caller must keep them in step with
    ''' the lines.
    ''' </summary>
    Public TotalRetailPriceBeforeVAT As Decimal
    Public TotalRetailPriceVAT As Decimal
    Public DiscountPriceBeforeVAT As Decimal
    Public DiscountPriceVAT As Decimal
    Public DocumentNetPriceBeforeVAT As Decimal
    Public DocumentNetPriceVAT As Decimal
    ''' <summary>
    ''' Unset dates here hold the default Date value rather than Nothing, so code reading them
    ''' cannot tell an unset date from that value by the field alone.
    ''' </summary>
    Public InputDate As Date
    Public ApproveDate As Date
    Public CancelDate As Date
    Public MovementInStock As Integer

    Public DocDetailList As List(Of Export_CalDocDetail_Data)

    Public Sub New()
        Me.DocDetailList = New List(Of Export_CalDocDetail_Data)
    End Sub
End Class
