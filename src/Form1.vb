''' <summary>
''' Declares an empty class with no members, state or logic.
''' </summary>
Public Class Form1

End Class
