''' <summary>
''' Holds one cleaned legal description for the document named by DocNumber. It has location fields
''' from CityName through Sec, free-text Notes and Legal, and three custom fields. Text starts empty
''' and Sort starts at zero.
''' </summary>
Public Class CleanedUpLegal
    Public DocNumber As String = String.Empty
    Public CityName As String = String.Empty
    Public SubdivisionName As String = String.Empty
    Public Block As String = String.Empty
    Public Lot As String = String.Empty
    Public Twp As String = String.Empty
    Public Rge As String = String.Empty
    Public Sec As String = String.Empty
    Public Notes As String = String.Empty
    Public Legal As String = String.Empty
    Public Custom1 As String = String.Empty
    Public Custom2 As String = String.Empty
    Public Custom3 As String = String.Empty
    Public Sort As Integer
    Public SurveyName As String = String.Empty
End Class
