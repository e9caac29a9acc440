''' <summary>
''' Holds an instrument's cleaned name and code, both starting as empty strings.
''' </summary>
Public Class CleanedUpInstrument
    Public InstName As String = String.Empty
    Public InstCode As String = String.Empty
End Class
