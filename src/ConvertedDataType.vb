''' <summary>
''' Tags each DirtyFieldData value as text, a date or a number.
''' </summary>
Public Enum ConvertedDataType
    [String]
    [Date]
    Numeric
End Enum
