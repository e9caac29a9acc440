' Replacement for the DocuPro.LegalUtil library, which no registry serves: turns quarter text such as
' "SW4NE4,NW4NE4" into the cells of a section grid that it covers, as the bigint that the
' conversions store in LegalCompare.
Imports System.Text.RegularExpressions

Namespace Global.DocuPro.LegalUtil

    Public Class PatternProvider
        Private ReadOnly mWidth As Integer

        Public Sub New(ByVal mode As ResolutionModes)
            mWidth = If(mode = ResolutionModes.Intellegent, 8, 4)
        End Sub

        ''' <summary>
        ''' Parts are separated by commas; each part is a chain of halves (N2, S2, E2, W2) and
        ''' quarters (NE4, NW4, SE4, SW4) written smallest first. Bit (row * width + column) is set
        ''' for every grid cell that a part covers, counted from the north-west corner; a part finer
        ''' than a cell marks the cell that holds it. A part that holds anything else adds no cells.
        ''' </summary>
        Public Function GetPattern(ByVal text As String) As Pattern
            Dim bits As Long = 0
            For Each part As String In (text & String.Empty).Split(","c)
                If Not Regex.IsMatch(part.Trim(), "^(NE4|NW4|SE4|SW4|N2|S2|E2|W2)+$") Then Continue For
                Dim top As Double = 0, left As Double = 0, height As Double = 1, width As Double = 1
                Dim divisions As MatchCollection = Regex.Matches(part, "[NSEW]+")
                For i As Integer = divisions.Count - 1 To 0 Step -1
                    For Each direction As Char In divisions(i).Value
                        Select Case direction
                            Case "N"c
                                height /= 2
                            Case "S"c
                                height /= 2
                                top += height
                            Case "W"c
                                width /= 2
                            Case "E"c
                                width /= 2
                                left += width
                        End Select
                    Next
                Next
                For row As Integer = CInt(Math.Floor(top * mWidth)) To CInt(Math.Ceiling((top + height) * mWidth)) - 1
                    For column As Integer = CInt(Math.Floor(left * mWidth)) To CInt(Math.Ceiling((left + width) * mWidth)) - 1
                        bits = bits Or (1L << (row * mWidth + column))
                    Next
                Next
            Next
            Return New Pattern(bits)
        End Function
    End Class

    Public Class Pattern
        Private ReadOnly mBits As Long

        Friend Sub New(ByVal bits As Long)
            mBits = bits
        End Sub

        Public Function ToInt64() As Long
            Return mBits
        End Function
    End Class
End Namespace
