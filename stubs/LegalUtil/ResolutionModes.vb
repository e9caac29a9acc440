' Replacement for the DocuPro.LegalUtil library, which no registry serves: the grid sizes of a
' section that PatternProvider can mark, Medium 4 by 4 and Intellegent 8 by 8.
Namespace Global.DocuPro.LegalUtil

    Public Enum ResolutionModes
        Medium
        Intellegent
    End Enum
End Namespace
