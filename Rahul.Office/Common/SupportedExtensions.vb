Namespace Common
    ''' <summary>The kinds of file that TokenizedDocumentProxy opens.</summary>
    Public Enum SupportedExtensions
        docx
    End Enum
End Namespace
