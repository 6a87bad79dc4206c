' Supported source document formats, with Unknown as the zero default.
Namespace Models
    Public Enum DocumentSourceType
        Unknown = 0
        Pdf = 1
        Docx = 2
        Pptx = 3
    End Enum
End Namespace
