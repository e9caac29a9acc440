''' <summary>
''' One raw source value, under the destination field name that a text cleaner matches on.
''' </summary>
Public Class DirtyFieldData
    Public DataType As ConvertedDataType
    Public FieldName As String = String.Empty
    Public SingleValue As Object
End Class
