''' <summary>
''' Declares no members here, unlike the text cleaners that expose a shared Clean.
''' </summary>
Public Class XmlDocumentCleaner
End Class
