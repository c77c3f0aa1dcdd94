''' <summary>A .docx file opened with the Open XML SDK.</summary>
Friend Class WordProcessingTokenizedDocument
    Implements IWordProcessingTokenizedDocument

    Private ReadOnly document As WordprocessingDocument

    Public Sub New(document As WordprocessingDocument, startDelimiter As String, endDelimiter As String)
        Me.document = document
        Dim main = document.MainDocumentPart
        body = New WordProcessingTokenizedPart({main.Document.Body}, startDelimiter, endDelimiter)
        header = New WordProcessingTokenizedPart(main.HeaderParts.Select(Function(part) part.Header), startDelimiter, endDelimiter)
        footer = New WordProcessingTokenizedPart(main.FooterParts.Select(Function(part) part.Footer), startDelimiter, endDelimiter)
    End Sub

    Public ReadOnly Property body As WordProcessingTokenizedPart Implements IWordProcessingTokenizedDocument.body
    Public ReadOnly Property header As WordProcessingTokenizedPart Implements IWordProcessingTokenizedDocument.header
    Public ReadOnly Property footer As WordProcessingTokenizedPart Implements IWordProcessingTokenizedDocument.footer

    Public Sub save() Implements IWordProcessingTokenizedDocument.save
        document.Save()
        document.Dispose()
    End Sub
End Class
