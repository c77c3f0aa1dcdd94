''' <summary>A word-processing document whose body, headers and footers hold tokens.</summary>
Public Interface IWordProcessingTokenizedDocument
    ReadOnly Property body As WordProcessingTokenizedPart
    ReadOnly Property header As WordProcessingTokenizedPart
    ReadOnly Property footer As WordProcessingTokenizedPart
    ''' <summary>Writes the changes to the file and releases it.</summary>
    Sub save()
End Interface

Public Interface IWordProcessingTokenizedDocumentExtension
    ''' <summary>Replaces the token in the body with the formatted text of the HTML.</summary>
    Sub replaceTokenWithHtml(token As String, html As String)
End Interface
