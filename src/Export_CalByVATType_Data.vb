' Sums prices per VAT type code and splits each sum into before-VAT and VAT parts.
' NewOrUpdateCalByVATType adds a price into the entry for its type, creating it through
' NewCalByVATType on first use. CalculateBeforeVATANDVATInList then works from each entry's
' accumulated OriginalPrice and the transaction totals to set PriceBeforeVAT, PriceVAT and Price.
' GetCalByVATData reads an entry back by type.
Imports System.Collections.Generic
Friend Class Export_CalByVATType_Data
    Public VATType As Integer
    Public OriginalPrice As Decimal
    Public Price As Decimal
    Public PriceBeforeVAT As Decimal
    Public PriceVAT As Decimal
    Public TotalRecord As Integer
    Public CalculateRecord As Integer

    ''' <summary>
    ''' TotalRecord counts contributing prices, so a zero price creates an entry with no record
    ''' counted; the before-VAT and VAT parts start at zero until CalculateBeforeVATANDVATInList
    ''' sets them.
    ''' </summary>
    Public Shared Function NewCalByVATType(ByVal VATType As Integer, _
                                           ByVal Price As Decimal) As Export_CalByVATType_Data
        Dim newCalByVAT As New Export_CalByVATType_Data
        newCalByVAT.VATType = VATType
        newCalByVAT.OriginalPrice = Price
        newCalByVAT.PriceBeforeVAT = 0
        newCalByVAT.PriceVAT = 0
        If Price = 0 Then
            newCalByVAT.TotalRecord = 0
        Else
            newCalByVAT.TotalRecord = 1
        End If
        newCalByVAT.CalculateRecord = 0
        Return newCalByVAT
    End Function

    ''' <summary>
    ''' Example: on an empty list, calls with (1, 100), (1, 0) and (1, 50) leave one entry with
    ''' OriginalPrice 150 and TotalRecord 2.
    ''' </summary>
    Public Shared Sub NewOrUpdateCalByVATType(ByRef calByVATList As List(Of Export_CalByVATType_Data), _
                                              ByVal VATType As Integer, _
                                              ByVal price As Decimal)
        Dim found As Boolean = False
        For Each c As Export_CalByVATType_Data In calByVATList
            If c.VATType = VATType Then
                c.OriginalPrice += price
                If price <> 0 Then c.TotalRecord += 1
                found = True
                Exit For
            End If
        Next
        If found = False Then
            calByVATList.Add(NewCalByVATType(VATType, price))
        End If
    End Sub

    Public Shared Sub CalculateBeforeVATANDVATInList(ByRef calByVATList As List(Of Export_CalByVATType_Data), ByVal VATPercent As Decimal, _
                                                     ByVal noDecimalDigit As Integer, _
                                                     ByVal totalVAT As Decimal, _
                                                     ByVal totalExcludeVAT As Decimal)
        ' Type 2 entries take VAT from totalExcludeVAT, and type 1 entries from totalVAT minus
        ' totalExcludeVAT; when the relevant total is negative, the helper computes VAT from the
        ' entry's own OriginalPrice instead.
        Dim totalBilledVATAbleAmount As Decimal = totalExcludeVAT
        Dim totalBilledVAT As Decimal = totalVAT - totalExcludeVAT

        For i As Integer = 0 To calByVATList.Count - 1
            Dim cal As Export_CalByVATType_Data = calByVATList(i)

            cal.CalculateRecord = 0
            Select Case cal.VATType
                Case 2
                    If totalExcludeVAT >= 0 Then
                        ' The remainder is reduced just below, so with totalExcludeVAT 7 a first
                        ' type 2 entry takes 7 and a second takes 0; OriginalPrice is then
                        ' replaced by the price plus that VAT.
                        cal.PriceVAT = totalBilledVATAbleAmount
                    Else
                        cal.PriceVAT = pRoMiSeUtil.pRoMiSeUtil.CalculateProductVATWithDecimalPosition(cal.OriginalPrice, VATPercent, noDecimalDigit)
                    End If
                    totalBilledVATAbleAmount -= cal.PriceVAT
                    cal.PriceBeforeVAT = cal.OriginalPrice
                    cal.OriginalPrice = cal.PriceBeforeVAT + cal.PriceVAT
                Case 1
                    If totalVAT >= 0 Then
                        ' Example: totalVAT 107 and totalExcludeVAT 100 give 7, so an entry with
                        ' OriginalPrice 107 ends with PriceVAT 7 and PriceBeforeVAT 100;
                        ' totalBilledVAT is reduced only in the Else branch.
                        cal.PriceVAT = totalBilledVAT
                        cal.PriceBeforeVAT = cal.OriginalPrice - cal.PriceVAT
                    Else
                        cal.PriceVAT = pRoMiSeUtil.pRoMiSeUtil.CalculateVATFor4Digit(cal.OriginalPrice, VATPercent, noDecimalDigit)
                        cal.PriceBeforeVAT = cal.OriginalPrice - cal.PriceVAT
                        totalBilledVAT -= cal.PriceVAT
                    End If
                Case 0
                    cal.PriceBeforeVAT = cal.OriginalPrice
                    cal.PriceVAT = 0
            End Select
            cal.Price = cal.PriceBeforeVAT + cal.PriceVAT
        Next
    End Sub

    Public Shared Function GetCalByVATData(ByVal calByVATList As List(Of Export_CalByVATType_Data), _
                                           ByVal VATType As Integer) As Export_CalByVATType_Data
        For i As Integer = 0 To calByVATList.Count - 1
            If calByVATList(i).VATType = VATType Then
                Return calByVATList(i)
            End If
        Next
        ' When no entry matches, a blank instance with zero amounts is returned and not added to
        ' the list, so callers never receive Nothing.
        Return New Export_CalByVATType_Data()
    End Function

End Class
