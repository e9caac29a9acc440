' Replacement for the DocuPro.LegalUtil library, which no registry serves: checks and expands the lot
' ranges of subdivision blocks.
Imports System.Globalization

Namespace Global.DocuPro.LegalUtil

    Public Class Util

        ''' <summary>
        ''' Valid when both ends are whole numbers, or both single letters, with min not above max.
        ''' </summary>
        Public Function RangeIsValid(ByVal min As String, ByVal max As String) As Boolean
            Dim first, last As Long
            If Long.TryParse(min, NumberStyles.None, CultureInfo.InvariantCulture, first) AndAlso
               Long.TryParse(max, NumberStyles.None, CultureInfo.InvariantCulture, last) Then Return first <= last
            Return min.Length = 1 AndAlso max.Length = 1 AndAlso Char.IsLetter(min(0)) AndAlso Char.IsLetter(max(0)) AndAlso min(0) <= max(0)
        End Function

        ''' <summary>
        ''' Every lot from min to max inclusive, as text: "1" to "3" gives 1, 2, 3 and "A" to "C"
        ''' gives A, B, C.
        ''' </summary>
        Public Function GetLotRange(ByVal min As String, ByVal max As String) As List(Of String)
            Dim lots As New List(Of String)
            Dim first, last As Long
            If Long.TryParse(min, NumberStyles.None, CultureInfo.InvariantCulture, first) AndAlso
               Long.TryParse(max, NumberStyles.None, CultureInfo.InvariantCulture, last) Then
                For lot As Long = first To last
                    lots.Add(lot.ToString(CultureInfo.InvariantCulture))
                Next
            Else
                For lot As Integer = AscW(min(0)) To AscW(max(0))
                    lots.Add(ChrW(lot))
                Next
            End If
            Return lots
        End Function
    End Class
End Namespace
