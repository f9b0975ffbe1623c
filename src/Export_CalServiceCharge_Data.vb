' Splits a transaction's service charge across VAT type codes. NewOrUpdateCalServiceCharge sums
' retail and sale prices into one entry per VAT type.
' CalculateTotalServiceChargeBeforeVATANDVATInList then takes a base from those sums, computes and
' rounds each entry's charge, and splits it into before-VAT and VAT parts. Every entry before the
' last subtracts its parts from the transaction's ServiceChargeVAT and ServiceChargeBeforeVAT, and
' the last entry takes what remains, so the parts add up to those totals.
Imports POSTypeClass
Imports System.Collections.Generic

Friend Class Export_CalServiceCharge_Data
    Public ShopServiceChargePercent As Decimal
    Public ServicechargeType As ServiceChargeType
    Public IsServiceChargeIncludeVAT As Integer
    Public VATType As Integer
    Public TotalRetailPrice As Decimal
    Public SalePrice As Decimal
    Public ServiceCharge As Decimal
    Public ServiceChargeBeforeVAT As Decimal
    Public ServiceChargeVAT As Decimal
    Public TotalRecord As Integer
    Public CalculateRecord As Integer

    ''' <summary>
    ''' TotalRecord starts at 1 whatever the amounts are; NewOrUpdateCalServiceCharge calls this
    ''' only when at least one amount is nonzero.
    ''' </summary>
    Public Shared Function NewCalByServiceCharge(ByVal shopServiceChargePercent As Decimal, _
                                                 ByVal serviceChargeType As ServiceChargeType, _
                                                 ByVal isServiceChargeIncludeVAT As Integer, _
                                                 ByVal VATType As Integer, ByVal totalRetailPrice As Decimal, _
                                                 ByVal salePrice As Decimal) As Export_CalServiceCharge_Data
        Dim newCalByPdtG As New Export_CalServiceCharge_Data
        newCalByPdtG.ShopServiceChargePercent = shopServiceChargePercent
        newCalByPdtG.IsServiceChargeIncludeVAT = isServiceChargeIncludeVAT
        newCalByPdtG.ServicechargeType = serviceChargeType
        newCalByPdtG.VATType = VATType
        newCalByPdtG.TotalRetailPrice = totalRetailPrice
        newCalByPdtG.SalePrice = salePrice
        newCalByPdtG.ServiceCharge = 0
        newCalByPdtG.ServiceChargeBeforeVAT = 0
        newCalByPdtG.ServiceChargeVAT = 0
        newCalByPdtG.TotalRecord = 1
        newCalByPdtG.CalculateRecord = 0
        Return newCalByPdtG
    End Function

    ''' <summary>
    ''' Entries are matched on VATType alone. For an existing entry, only the two amounts and
    ''' TotalRecord change, so the percent, charge type and include-VAT flag from the first call for
    ''' that type are kept.
    ''' </summary>
    Public Shared Sub NewOrUpdateCalServiceCharge(ByRef calByProductGroupList As List(Of Export_CalServiceCharge_Data), _
                                           ByVal shopServiceChargePercent As Decimal, _
                                           ByVal servicechargeType As ServiceChargeType, _
                                           ByVal isServiceChargeIncludeVAT As Integer, _
                                           ByVal VATType As Integer, _
                                           ByVal totalRetailPrice As Decimal, _
                                           ByVal salePrice As Decimal)
        ' A row with both amounts zero is skipped entirely, so it neither creates an entry nor
        ' raises TotalRecord.
        If totalRetailPrice = 0 And salePrice = 0 Then
            Exit Sub
        End If
        Dim found As Boolean = False
        For Each c As Export_CalServiceCharge_Data In calByProductGroupList
            If c.VATType = VATType Then
                c.TotalRetailPrice += totalRetailPrice
                c.SalePrice += salePrice
                c.TotalRecord += 1
                found = True
                Exit For
            End If
        Next
        If found = False Then
            calByProductGroupList.Add(NewCalByServiceCharge(shopServiceChargePercent, servicechargeType, _
                                                            isServiceChargeIncludeVAT, VATType, _
                                                            totalRetailPrice, salePrice))
        End If
    End Sub

    Public Shared Sub CalculateTotalServiceChargeBeforeVATANDVATInList(ByRef calByProductGroupList As List(Of Export_CalServiceCharge_Data), _
                                                                       ByVal VATPercent As Decimal, _
                                                                       ByVal noDecimalDigit As Integer, _
                                                                       ByVal priceIncludeServiceChargeType As Integer, _
                                                                       ByRef transDetail As Export_CalOrderTransaction_Data)
        ' calPriceForSC is declared outside the loop, so an entry whose VATType or
        ' ServicechargeType matches no case below reuses the previous entry's base, or 0 for the
        ' first entry. totalSCVAT and totalSCBeforeVAT are running remainders of the transaction
        ' totals.
        Dim calPriceForSC As Decimal
        Dim totalSCVAT As Decimal = transDetail.ServiceChargeVAT
        Dim totalSCBeforeVAT As Decimal = transDetail.ServiceChargeBeforeVAT
        For i As Integer = 0 To calByProductGroupList.Count - 1
            Dim cal As Export_CalServiceCharge_Data = calByProductGroupList(i)
            cal.CalculateRecord = 0
            ' Types 0 and 2 use the stored amount directly as the base, while type 1 passes it
            ' through CalculateProductPriceExcludeVATWithDecimalPosition first. From_NetPrice
            ' selects SalePrice and From_RetailPrice selects TotalRetailPrice.
            Select Case cal.VATType
                Case 2
                    Select Case cal.ServicechargeType
                        Case ServiceChargeType.From_NetPrice
                            calPriceForSC = cal.SalePrice
                        Case ServiceChargeType.From_RetailPrice
                            calPriceForSC = cal.TotalRetailPrice
                    End Select
                Case 1
                    Select Case cal.ServicechargeType
                        Case ServiceChargeType.From_NetPrice
                            calPriceForSC = pRoMiSeUtil.pRoMiSeUtil.CalculateProductPriceExcludeVATWithDecimalPosition(cal.SalePrice, VATPercent, noDecimalDigit)
                        Case ServiceChargeType.From_RetailPrice
                            calPriceForSC = pRoMiSeUtil.pRoMiSeUtil.CalculateProductPriceExcludeVATWithDecimalPosition(cal.TotalRetailPrice, VATPercent, noDecimalDigit)
                    End Select
                Case 0
                    Select Case cal.ServicechargeType
                        Case ServiceChargeType.From_NetPrice
                            calPriceForSC = cal.SalePrice
                        Case ServiceChargeType.From_RetailPrice
                            calPriceForSC = cal.TotalRetailPrice
                    End Select
            End Select

            ' When prices already include service charge, the charge is extracted as base × pct /
            ' (100 + pct); otherwise it is added as base × pct / 100. With 10 percent, a base of
            ' 110 gives 10 under the first formula and a base of 100 gives 10 under the second.
            ' The result is formatted with GetDecimalPositionString(noDecimalDigit) and parsed
            ' back with CDec.
            If priceIncludeServiceChargeType <> PRICEINCLUDESERVICECHARGE_NONE Then
                cal.ServiceChargeBeforeVAT = CDec(Format((calPriceForSC * cal.ShopServiceChargePercent) / (100 + cal.ShopServiceChargePercent), _
                                                           pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit)))
            Else
                cal.ServiceChargeBeforeVAT = CDec(Format((calPriceForSC * cal.ShopServiceChargePercent) / 100, _
                                                           pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit)))
            End If
            ' The last entry discards the value just computed and takes what the earlier entries
            ' left of the transaction totals. For example, totals of 7.00 VAT and 100.00 before
            ' VAT, with a first entry taking 3.50 and 50.00, leave 3.50 and 50.00 for the last.
            ' With IsServiceChargeIncludeVAT = 1, its VAT is 0 and the VAT remainder goes unused.
            If i = calByProductGroupList.Count - 1 Then
                If cal.IsServiceChargeIncludeVAT <> 1 Then
                    cal.ServiceChargeVAT = totalSCVAT
                Else
                    cal.ServiceChargeVAT = 0
                End If
                cal.ServiceChargeBeforeVAT = totalSCBeforeVAT
                cal.ServiceCharge = cal.ServiceChargeVAT + cal.ServiceChargeBeforeVAT
            Else
                ' VAT is first computed on the before-VAT charge to get a rounded total. It is
                ' then recomputed from that total with CalculateVATFor4Digit, and the before-VAT
                ' part is re-derived by subtraction, so ServiceChargeBeforeVAT plus
                ' ServiceChargeVAT equals ServiceCharge exactly.
                If cal.IsServiceChargeIncludeVAT <> 1 Then
                    cal.ServiceChargeVAT = pRoMiSeUtil.pRoMiSeUtil.CalculateProductVATWithDecimalPosition(cal.ServiceChargeBeforeVAT, _
                                                                                              VATPercent, _
                                                                                              noDecimalDigit)
                Else
                    cal.ServiceChargeVAT = 0
                End If
                cal.ServiceCharge = CDec(Format(cal.ServiceChargeBeforeVAT + cal.ServiceChargeVAT, _
                                                           pRoMiSeUtil.pRoMiSeUtil.GetDecimalPositionString(noDecimalDigit)))
                If cal.IsServiceChargeIncludeVAT <> 1 Then
                    cal.ServiceChargeVAT = pRoMiSeUtil.pRoMiSeUtil.CalculateVATFor4Digit(cal.ServiceCharge, VATPercent, noDecimalDigit)
                Else
                    cal.ServiceChargeVAT = 0
                End If
                cal.ServiceChargeBeforeVAT = cal.ServiceCharge - cal.ServiceChargeVAT
                ' Reducing the remainders here lets the last entry absorb any rounding difference.
                totalSCVAT -= cal.ServiceChargeVAT
                totalSCBeforeVAT -= cal.ServiceChargeBeforeVAT
            End If
        Next
    End Sub

    ''' <summary>
    ''' When no entry matches, a new blank entry with zero amounts is returned and not added to the
    ''' list, so callers never get Nothing.
    ''' </summary>
    Public Shared Function GetCalByServiceChargeDataFromList(ByVal calByProductGroupList As List(Of Export_CalServiceCharge_Data), _
                                                             ByVal VATType As Integer) As Export_CalServiceCharge_Data
        For i As Integer = 0 To calByProductGroupList.Count - 1
            If calByProductGroupList(i).VATType = VATType Then
                Return calByProductGroupList(i)
            End If
        Next
        Return New Export_CalServiceCharge_Data()
    End Function

End Class
