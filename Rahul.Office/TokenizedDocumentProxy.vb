Public Class TokenizedDocumentProxy
    ''' <summary>Opens the file at path, editable or read-only, for tokens between the two delimiters.</summary>
    Public Shared Function getDocumentProcessor(Of T)(extension As SupportedExtensions, path As String, startDelimiter As String, endDelimiter As String, isEditable As Boolean) As T
        Return CType(CObj(New WordProcessingTokenizedDocument(WordprocessingDocument.Open(path, isEditable), startDelimiter, endDelimiter)), T)
    End Function
End Class
