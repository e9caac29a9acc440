''' <summary>
''' Builds a CleanedUpInstrument from named raw fields, reading only InstrumentName and
''' InstrumentCode and ignoring the rest. Names over 50 characters and codes over 15 are logged and
''' then cut to that length, and a repeated field overwrites the earlier value.
''' </summary>
Public Class InstrumentTextCleaner
    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpInstrument
        Dim inst As New CleanedUpInstrument
        For Each dfd In dirtyFields
            Select Case dfd.FieldName
                Case "InstrumentName"
                    Dim newInstrument As String = dfd.SingleValue

                    If newInstrument.Length > 50 Then
                        frmMain.WriteLogEntry("Truncating Instrument name " + newInstrument)
                        newInstrument = newInstrument.Substring(0, 50)
                    End If

                    inst.InstName = newInstrument

                Case "InstrumentCode"
                    Dim newInstrumentCode As String = dfd.SingleValue
                    ' A 16-character code keeps its first 15 characters after being logged in
                    ' full.
                    If newInstrumentCode.Length > 15 Then
                        frmMain.WriteLogEntry("Truncating instrument code " + newInstrumentCode)
                        newInstrumentCode = newInstrumentCode.Substring(0, 15)
                    End If
                    inst.InstCode = newInstrumentCode
            End Select
        Next
        Return inst
    End Function

End Class
