''' <summary>
''' Converts named raw fields into a CleanedUpLegal, the description of one property: lot, block,
''' Twp, Rge, Sec, custom lot descriptions, notes and legal text. Fields are handled in list order,
''' and the document number and notes captured from earlier fields are used by later ones, for log
''' prefixes and for the "PART" note. Each quarter field is padded and then concatenated, in arrival
''' order, into qtrs. After the loop, qtrs replaces whatever the Legal field produced. Values beyond
''' fixed length limits are logged and truncated.
''' </summary>
Public Class LegalTextCleaner
    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpLegal
        Dim cleaned As New CleanedUpLegal
        Dim notes As String = String.Empty
        Dim docnumber As String = String.Empty
        ' Gathers the codes from the QtrQtrQtr, QtrQtr and Qtr fields in the order they arrive.
        Dim qtrs As String = String.Empty
        For Each dfd In dirtyFields
            Select Case dfd.FieldName
                Case "DocNumber"
                    docnumber = dfd.SingleValue
                    cleaned.DocNumber = docnumber

                Case "City"
                    Dim newCityname As String = dfd.SingleValue
                    cleaned.CityName = newCityname

                Case "Subdivision"
                    Dim newSubdivisionName As String = dfd.SingleValue
                    cleaned.SubdivisionName = newSubdivisionName

                Case "Block"
                    Dim newBlock As String = dfd.SingleValue
                    ' Spaces are removed before the length check, so "1 2 3" becomes "123" and
                    ' fits the 3-character limit untouched.
                    If newBlock.Contains(" ") Then
                        frmMain.WriteLogEntry(docnumber + "> removing space from block " + newBlock)
                        newBlock = newBlock.Replace(" ", "")
                    End If

                    If newBlock.Length > 3 Then
                        frmMain.WriteLogEntry(docnumber + "> truncating Block " + newBlock)
                        newBlock = newBlock.Substring(0, 3)
                    End If
                    cleaned.Block = newBlock

                Case "Lot"
                    Dim newLot As String = dfd.SingleValue
                    If newLot.Length > 10 Then
                        frmMain.WriteLogEntry(docnumber + "> truncating Lot " + newLot)
                        newLot = newLot.Substring(0, 10)
                    End If
                    cleaned.Lot = newLot

                Case "Twp"
                    Dim newTwp As String = dfd.SingleValue

                    ' Val normalizes numeric text, so "007" becomes "7", while "0" or "000"
                    ' becomes "0" and is then cleared by the next line.
                    If IsNumeric(newTwp) Then newTwp = Val(newTwp).ToString

                    If newTwp = "0" Then newTwp = String.Empty
                    If newTwp.Length > 7 Then
                        frmMain.WriteLogEntry(docnumber + "> truncating Twp " + newTwp)
                        newTwp = newTwp.Substring(0, 7)
                    End If
                    cleaned.Twp = newTwp

                Case "Rge"
                    Dim newRge As String = dfd.SingleValue
                    ' Same normalizing, clearing and 7-character limit as Twp.
                    If IsNumeric(newRge) Then newRge = Val(newRge).ToString
                    If newRge = "0" Then newRge = String.Empty
                    If newRge.Length > 7 Then
                        frmMain.WriteLogEntry(docnumber + "> truncating Rge " + newRge)
                        newRge = newRge.Substring(0, 7)
                    End If
                    cleaned.Rge = newRge

                Case "Sec"
                    Dim newSec As String = dfd.SingleValue

                    ' An empty value and the exact text "00" are cleared. Other values are
                    ' left-padded to two digits ("5" becomes "05"), and longer ones are cut to two
                    ' ("123" becomes "12").
                    If newSec <> "00" AndAlso newSec <> String.Empty Then
                        ' A lone "0" is padded to "00" and kept, because the "00" test runs before
                        ' padding.
                        newSec = newSec.PadLeft(2, "0"c)
                    Else
                        newSec = String.Empty
                    End If

                    If newSec.Length > 2 Then
                        frmMain.WriteLogEntry(docnumber + "> truncating Sec " + newSec)
                        newSec = newSec.Substring(0, 2)
                    End If
                    cleaned.Sec = newSec

                Case "Notes"
                    ' Notes is kept in a local so that a later "PART" Legal can append to it; a
                    ' Notes field arriving after Legal overwrites that combined value.
                    notes = dfd.SingleValue
                    cleaned.Notes = notes

                Case "QtrQtrQtr"
                    Dim newQtrQtrQtr As String = dfd.SingleValue

                    If Not String.IsNullOrEmpty(newQtrQtrQtr) Then
                        ' A one-character code gets "2" appended and a two-character code gets
                        ' "4", so "N" becomes "N2" and "NE" becomes "NE4"; longer codes pass
                        ' unchanged and empty ones add nothing.
                        If newQtrQtrQtr.Length = 1 Then
                            newQtrQtrQtr = newQtrQtrQtr + "2"
                        ElseIf newQtrQtrQtr.Length = 2 Then
                            newQtrQtrQtr = newQtrQtrQtr + "4"
                        End If
                    End If
                    qtrs += newQtrQtrQtr

                Case "QtrQtr"
                    Dim newQtrQtr As String = dfd.SingleValue

                    If Not String.IsNullOrEmpty(newQtrQtr) Then
                        ' Same padding rule as QtrQtrQtr.
                        If newQtrQtr.Length = 1 Then
                            newQtrQtr = newQtrQtr + "2"
                        ElseIf newQtrQtr.Length = 2 Then
                            newQtrQtr = newQtrQtr + "4"
                        End If
                    End If
                    qtrs += newQtrQtr

                Case "Qtr"
                    Dim newQtr = dfd.SingleValue

                    If Not String.IsNullOrEmpty(newQtr) Then
                        If newQtr.Length = 1 Then
                            newQtr = newQtr + "2"
                        ElseIf newQtr.Length = 2 Then
                            newQtr = newQtr + "4"
                        End If
                    End If

                    ' Concatenation follows field order, so QtrQtr "NE" followed by Qtr "SW" gives
                    ' "NE4SW4".
                    qtrs += newQtr

                Case "Legal"
                    Dim newLegalDesc As String = dfd.SingleValue
                    ' "PART" goes into the notes, after any existing notes on a new line, and the
                    ' Legal text is cleared.
                    If newLegalDesc = "PART" Then
                        If Not String.IsNullOrEmpty(notes) Then
                            notes = notes + Environment.NewLine + newLegalDesc
                        Else
                            notes += newLegalDesc
                        End If
                        cleaned.Notes = notes
                        cleaned.Legal = String.Empty

                    ElseIf newLegalDesc <> "ALL" Then
                        ' Any text other than "PART" or "ALL" passes through FormatQuarters; "ALL"
                        ' is stored as is.
                        newLegalDesc = FormatQuarters(newLegalDesc)

                        cleaned.Legal = newLegalDesc
                    Else
                        cleaned.Legal = newLegalDesc
                    End If

                    ' The 80-character limit applies to the result of every branch above, and the
                    ' log prefix comes from cleaned.DocNumber.
                    If cleaned.Legal.Length > 80 Then
                        frmMain.WriteLogEntry(cleaned.DocNumber + "> truncating Legal Desc " + cleaned.Legal)
                        cleaned.Legal = cleaned.Legal.Substring(0, 80)
                    End If

                Case "Custom1"
                    Dim newLotDescCustom1 As String = dfd.SingleValue

                    ' Each of the three custom fields is limited to 20 characters.
                    If newLotDescCustom1.Length > 20 Then
                        frmMain.WriteLogEntry(cleaned.DocNumber + "> truncating Custom 1 " + newLotDescCustom1)
                        newLotDescCustom1 = newLotDescCustom1.Substring(0, 20)
                    End If
                    cleaned.Custom1 = newLotDescCustom1

                Case "Custom2"
                    Dim newLotDescCustom2 As String = dfd.SingleValue

                    If newLotDescCustom2.Length > 20 Then
                        frmMain.WriteLogEntry(cleaned.DocNumber + "> truncating Custom 2 " + newLotDescCustom2)
                        newLotDescCustom2 = newLotDescCustom2.Substring(0, 20)
                    End If
                    cleaned.Custom2 = newLotDescCustom2

                Case "Custom3"
                    Dim newLotDescCustom3 As String = dfd.SingleValue

                    If newLotDescCustom3.Length > 20 Then
                        frmMain.WriteLogEntry(cleaned.DocNumber + "> truncating Custom 3 " + newLotDescCustom3)
                        newLotDescCustom3 = newLotDescCustom3.Substring(0, 20)
                    End If
                    cleaned.Custom3 = newLotDescCustom3

                Case "Sort"
                    ' Implicit conversion to Integer throws on non-numeric text, which ends the
                    ' whole Clean call.
                    Dim newSort As Integer = dfd.SingleValue
                    cleaned.Sort = newSort

                Case "SurveyName"
                    ' A Nothing value leaves any earlier SurveyName in place, and the
                    ' 256-character limit is then checked on the stored value.
                    If dfd.SingleValue IsNot Nothing Then cleaned.SurveyName = dfd.SingleValue
                    If cleaned.SurveyName.Length > 256 Then
                        frmMain.WriteLogEntry(cleaned.DocNumber + "> truncating Survey Name " + cleaned.SurveyName)
                        cleaned.SurveyName = cleaned.SurveyName.Substring(0, 256)
                    End If

            End Select
        Next

        ' Quarter fields, when any came, give the legal description in place of the Legal field.
        If Not String.IsNullOrEmpty(qtrs) Then cleaned.Legal = qtrs
        Return cleaned
    End Function
End Class
