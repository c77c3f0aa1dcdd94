''' <summary>A .docx file opened with the Open XML SDK.</summary>
Friend Class WordProcessingTokenizedDocument
    Implements IWordProcessingTokenizedDocument, IWordProcessingTokenizedDocumentExtension

    ''' <summary>
    ''' Kept only so that save can write and close the package; the three parts below edit its
    ''' elements in memory until then.
    ''' </summary>
    Private ReadOnly document As WordprocessingDocument

    Public Sub New(document As WordprocessingDocument, startDelimiter As String, endDelimiter As String)
        Me.document = document
        Dim main = document.MainDocumentPart
        ' The body part searches one root, while header and footer each search the roots of every
        ' header or footer part together, so one call replaces a header token in all headers.
        body = New WordProcessingTokenizedPart({main.Document.Body}, startDelimiter, endDelimiter)
        header = New WordProcessingTokenizedPart(main.HeaderParts.Select(Function(part) part.Header), startDelimiter, endDelimiter)
        footer = New WordProcessingTokenizedPart(main.FooterParts.Select(Function(part) part.Footer), startDelimiter, endDelimiter)
    End Sub

    Public ReadOnly Property body As WordProcessingTokenizedPart Implements IWordProcessingTokenizedDocument.body
    Public ReadOnly Property header As WordProcessingTokenizedPart Implements IWordProcessingTokenizedDocument.header
    Public ReadOnly Property footer As WordProcessingTokenizedPart Implements IWordProcessingTokenizedDocument.footer

    Public Sub save() Implements IWordProcessingTokenizedDocument.save
        ' Save has to come before Dispose; once disposed, no later edit through the parts reaches
        ' the file.
        document.Save()
        document.Dispose()
    End Sub

    ''' <summary>
    ''' Puts runs for the HTML's text in each place of the token in the body: b and strong make bold, i and em italic,
    ''' u underline, br a line break; other tags keep just their text. The token run's own formatting stays.
    ''' </summary>
    Public Sub replaceTokenWithHtml(token As String, html As String) Implements IWordProcessingTokenizedDocumentExtension.replaceTokenWithHtml
        Do
            ' Replacing the first remaining occurrence with itself merges a token split across
            ' runs into one Text element and returns that element; each pass handles one
            ' occurrence, and the loop ends when replace finds none.
            Dim text = body.replace(token, token, 0)
            If text Is Nothing Then Return
            ' DirectCast throws if the merged Text does not sit directly in a Run, and at is the
            ' token's position inside that element.
            Dim run = DirectCast(text.Parent, Run), at = text.Text.IndexOf(token, StringComparison.Ordinal)
            Dim bold = 0, italic = 0, underline = 0
            ' Reads the counters when called, not when built, so each run gets the formatting open
            ' at that point; a count of zero or below adds nothing, and formatting already in the
            ' cloned properties is never removed.
            Dim formatted = Function(content As OpenXmlElement)
                                Dim properties = If(CType(run.RunProperties?.CloneNode(True), RunProperties), New RunProperties())
                                If bold > 0 Then properties.Bold = New Bold()
                                If italic > 0 Then properties.Italic = New Italic()
                                If underline > 0 Then properties.Underline = New Underline() With {.Val = UnderlineValues.Single}
                                Return New Run(properties, content)
                            End Function
            ' Built while every counter is zero, so the tail keeps only the original run's
            ' formatting; the elements after the Text move into it so that they stay after the
            ' inserted HTML.
            Dim tail = formatted(New Text(text.Text.Substring(at + token.Length)) With {.Space = SpaceProcessingModeValues.Preserve})
            For Each sibling In text.ElementsAfter().ToList()
                sibling.Remove()
                tail.AppendChild(sibling)
            Next
            text.Text = text.Text.Substring(0, at)
            run.InsertAfterSelf(tail)
            ' Each match is a tag, a stretch of text or a lone "<" that starts no tag: "a < b"
            ' gives "a ", "<" and " b", all three text pieces, each inserted before the tail in
            ' order.
            For Each piece As Match In Regex.Matches(html, "<(/?)(\w+)[^>]*>|[^<]+|<")
                Dim change = If(piece.Groups(1).Value = "/", -1, 1)
                ' Text pieces have no tag name and fall to the empty case; unlisted tags such as p
                ' match no case and vanish, keeping only the text around them.
                Select Case piece.Groups(2).Value.ToLowerInvariant()
                    Case ""
                        tail.InsertBeforeSelf(formatted(New Text(WebUtility.HtmlDecode(piece.Value)) With {.Space = SpaceProcessingModeValues.Preserve}))
                    Case "br"
                        tail.InsertBeforeSelf(formatted(New Break()))
                    Case "b", "strong"
                        bold += change
                    Case "i", "em"
                        italic += change
                    Case "u"
                        underline += change
                End Select
            Next
        Loop
    End Sub
End Class
