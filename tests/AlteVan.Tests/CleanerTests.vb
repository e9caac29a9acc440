''' <summary>
''' The rules of the text cleaners and FormatQuarters that the conversions rest on.
''' </summary>
Public Class CleanerTests

    ''' <summary>
    ''' Pairs the arguments as name, value, name, value into DirtyFieldData rows in that order; an
    ''' odd count makes nameValues(i + 1) run past the end and throw IndexOutOfRangeException.
    ''' </summary>
    Private Shared Function Fields(ParamArray nameValues() As Object) As List(Of DirtyFieldData)
        Dim result As New List(Of DirtyFieldData)
        For i As Integer = 0 To nameValues.Length - 1 Step 2
            result.Add(New DirtyFieldData With {.FieldName = nameValues(i), .SingleValue = nameValues(i + 1)})
        Next
        Return result
    End Function

    ''' <summary>
    ''' 1756-01-01 is the earliest date accepted. Every rejected value is expected back as 1 January
    ''' 1900, never as an empty Date?: the date one day earlier at 1755-12-31, text that is no date,
    ''' or Nothing.
    ''' </summary>
    <Fact>
    Public Sub DocumentDatesMustBeAfter1755()
        Dim accepted As CleanedUpDocument = DocumentTextCleaner.Clean(Fields("DocumentDate", "1756-01-01", "RecordDate", "1999-03-04 10:15", "ReturnDate", "1800-02-03"))
        Assert.Equal(#1/1/1756#, accepted.DocDate.Value)
        ' The record date keeps its time of day, 10:15, while the other two are dates only.
        Assert.Equal(#3/4/1999 10:15:00 AM#, accepted.RecordDateTime.Value)
        Assert.Equal(#2/3/1800#, accepted.ReturnDate.Value)

        Dim rejected As CleanedUpDocument = DocumentTextCleaner.Clean(Fields("DocumentDate", "1755-12-31", "RecordDate", "not a date", "ReturnDate", "1700-01-01"))
        Assert.Equal(#1/1/1900#, rejected.DocDate.Value)
        Assert.Equal(#1/1/1900#, rejected.RecordDateTime.Value)
        Assert.Equal(#1/1/1900#, rejected.ReturnDate.Value)
        Assert.Equal(#1/1/1900#, DocumentTextCleaner.Clean(Fields("RecordDate", Nothing)).RecordDateTime.Value)
    End Sub

    <Fact>
    Public Sub DocumentFieldsAreCutToTheirWidthsAndABadStateOrZipCleared()
        ' Widths traced: 60 and 51 characters both cut to 50, and 25 to 20. A state spelled out in
        ' nine letters and an eleven-character ZIP with a five-digit suffix both come back empty,
        ' while MN and 12345-6789 are kept.
        Dim doc As CleanedUpDocument = DocumentTextCleaner.Clean(Fields(
            "ReturnTo", New String("R"c, 60), "ReturnCity", New String("C"c, 51), "FileNumber", New String("F"c, 25),
            "ReturnState", "Minnesota", "ReturnZip", "12345-67890"))
        Assert.Equal(New String("R"c, 50), doc.ReturnTo)
        Assert.Equal(New String("C"c, 50), doc.ReturnCity)
        Assert.Equal(New String("F"c, 20), doc.FileNumber)
        Assert.Equal("", doc.ReturnState)
        Assert.Equal("", doc.ReturnZip)

        Dim kept As CleanedUpDocument = DocumentTextCleaner.Clean(Fields("ReturnState", "MN", "ReturnZip", "12345-6789", "FileNumber", Nothing))
        Assert.Equal("MN", kept.ReturnState)
        Assert.Equal("12345-6789", kept.ReturnZip)
        ' A Nothing field comes back as an empty string, not Nothing.
        Assert.Equal("", kept.FileNumber)
    End Sub

    <Fact>
    Public Sub LegalTownshipRangeAndSectionAreNormalised()
        Dim trs As Func(Of String, String, String, String) =
            Function(twp, rge, sec)
                Dim legal As CleanedUpLegal = LegalTextCleaner.Clean(Fields("Twp", twp, "Rge", rge, "Sec", sec))
                Return legal.Twp & "|" & legal.Rge & "|" & legal.Sec
            End Function
        ' Township and range lose leading zeros (007 to 7, 012 to 12) while the section is padded
        ' to two digits (5 to 05); an all-zero value of any length turns empty.
        Assert.Equal("7|12|05", trs("007", "012", "5"))
        Assert.Equal("||", trs("000", "0", "00"))
        ' A three-digit section is cut to its first two characters, 123 to 12, and township and
        ' range text is cut to seven, 12345ABC to 12345AB; letters such as N and W survive.
        Assert.Equal("12N|5W|12", trs("12N", "5W", "123"))
        Assert.Equal("12345AB|12345AB|", trs("12345ABC", "12345ABC", ""))
    End Sub

    <Fact>
    Public Sub LegalQuartersJoinSmallestFirstAndBlocksLoseSpaces()
        Dim legal As CleanedUpLegal = LegalTextCleaner.Clean(Fields(
            "QtrQtrQtr", "N", "QtrQtr", "NE", "Qtr", "SW", "Legal", "PART", "Block", "A 12B", "Lot", "12345678901"))
        ' The QtrQtrQtr, QtrQtr and Qtr parts join smallest first with their division digits, and
        ' Legal text that is not quarters, PART here, moves to Notes.
        Assert.Equal("N2NE4SW4", legal.Legal)
        Assert.Equal("PART", legal.Notes)
        Assert.Equal("NE4SW4", LegalTextCleaner.Clean(Fields("Legal", "NE SW")).Legal)
        ' A 12B loses its space and is cut to three characters, A12; the eleven-digit lot is cut
        ' to ten.
        Assert.Equal("A12", legal.Block)
        Assert.Equal("1234567890", legal.Lot)
    End Sub

    <Fact>
    Public Sub PartyNamesAreCutTo70()
        ' An 80-character name is cut to 70; the type and sort order arrive as text and come back
        ' as integers.
        Dim party As CleanedUpParty = PartyTextCleaner.Clean(Fields("DocNumber", "D1", "PartyName", New String("P"c, 80), "PartyType", "2", "SortOrder", "3"))
        Assert.Equal(New String("P"c, 70), party.PartyName)
        Assert.Equal(2, party.PartyType)
        Assert.Equal(3, party.SortOrder)
        Assert.Equal("D1", party.DocNumber)
    End Sub

    <Fact>
    Public Sub FormatQuartersAddsTheDivisionDigits()
        ' A single letter is a half and gains 2, and a pair is a quarter and gains 4. Unspaced
        ' NESW is read as NE4SW4, while a leftover letter, as in NES, empties the whole result.
        Assert.Equal("NE4SW4", FormatQuarters("NE SW"))
        Assert.Equal("N2SW4", FormatQuarters("N SW"))
        Assert.Equal("N2", FormatQuarters("N"))
        Assert.Equal("NE4", FormatQuarters("NE"))
        Assert.Equal("NE4SW4", FormatQuarters("NESW"))
        Assert.Equal("", FormatQuarters("NES"))
    End Sub
End Class
