' Stand-in for pRoMiSeUtil.pRoMiSeUtil, part of an outside assembly that can't be had here.
' Called members only: SQL literals, text escaping, VAT and rounding worked out from their
' arguments. Amounts are rounded half away from zero to the given number of digits.
Imports System.Globalization

Namespace pRoMiSeUtil
    Public Class pRoMiSeUtil
        ''' <summary>
        ''' A quoted MySQL date literal, such as '2026-12-31'.
        ''' </summary>
        Public Shared Function FormatDateForMySQL(ByVal dateValue As Date) As String
            Return "'" & dateValue.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>
        ''' A quoted MySQL date and time literal, such as '2026-12-31 23:59:59'.
        ''' </summary>
        Public Shared Function FormatDateTimeForMySQL(ByVal dateValue As Date) As String
            Return "'" & dateValue.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>
        ''' Escapes text that the caller puts between single quotes.
        ''' </summary>
        Public Shared Function ReplaceSuitableStringForSQL(ByVal text As String) As String
            If text Is Nothing Then Return ""
            Return text.Replace("\", "\\").Replace("'", "''")
        End Function

        ''' <summary>
        ''' A Format pattern with the given number of decimals, such as "0.00" for 2.
        ''' </summary>
        Public Shared Function GetDecimalPositionString(ByVal decimalDigit As Integer) As String
            If decimalDigit <= 0 Then Return "0"
            Return "0." & New String("0"c, decimalDigit)
        End Function

        Public Shared Function HasFieldInDataTable(ByVal dt As DataTable, ByVal fieldName As String) As Boolean
            Return dt IsNot Nothing AndAlso dt.Columns.Contains(fieldName)
        End Function

        ''' <summary>
        ''' The VAT inside a VAT-inclusive amount: 107 at 7% gives 7.
        ''' </summary>
        Public Shared Function CalculateVATFor4Digit(ByVal price As Decimal, ByVal vatPercent As Decimal, ByVal decimalDigit As Integer) As Decimal
            Return RoundTo(price * vatPercent / (100 + vatPercent), decimalDigit)
        End Function

        ''' <summary>
        ''' The VAT on top of a net amount: 100 at 7% gives 7.
        ''' </summary>
        Public Shared Function CalculateProductVATWithDecimalPosition(ByVal price As Decimal, ByVal vatPercent As Decimal, ByVal decimalDigit As Integer) As Decimal
            Return RoundTo(price * vatPercent / 100, decimalDigit)
        End Function

        ''' <summary>
        ''' The net part of a VAT-inclusive amount: 107 at 7% gives 100.
        ''' </summary>
        Public Shared Function CalculateProductPriceExcludeVATWithDecimalPosition(ByVal price As Decimal, ByVal vatPercent As Decimal, ByVal decimalDigit As Integer) As Decimal
            Return RoundTo(price * 100 / (100 + vatPercent), decimalDigit)
        End Function

        ''' <summary>
        ''' A receipt number: header, two-digit year and month, then the id padded to six digits.
        ''' </summary>
        Public Shared Function GetReceiptHeader(ByVal header As String, ByVal year As Integer, ByVal month As Integer, ByVal id As String) As String
            Return header & (year Mod 100).ToString("00") & month.ToString("00") & "/" & id.PadLeft(6, "0"c)
        End Function

        ''' <summary>
        ''' A document number like GetReceiptHeader's. Year type 1 keeps the stored year; any other
        ''' type counts it in the Buddhist era (year + 543).
        ''' </summary>
        Public Shared Function GetDocumentHeader(ByVal header As String, ByVal year As Integer, ByVal month As Integer, ByVal number As String, ByVal yearType As Integer) As String
            If yearType <> 1 Then year += 543
            Return GetReceiptHeader(header, year, month, number)
        End Function

        Private Shared Function RoundTo(ByVal value As Decimal, ByVal decimalDigit As Integer) As Decimal
            Return Math.Round(value, decimalDigit, MidpointRounding.AwayFromZero)
        End Function
    End Class
End Namespace
