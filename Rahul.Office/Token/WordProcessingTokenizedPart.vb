Namespace Token
    ''' <summary>The body, the headers or the footers of a word-processing document.</summary>
    Public Class WordProcessingTokenizedPart
        Private ReadOnly roots As List(Of OpenXmlElement)
        Private ReadOnly startDelimiter As String
        Private ReadOnly endDelimiter As String

        Friend Sub New(roots As IEnumerable(Of OpenXmlElement), startDelimiter As String, endDelimiter As String)
            Me.roots = roots.ToList()
            Me.startDelimiter = startDelimiter
            Me.endDelimiter = endDelimiter
        End Sub

        ''' <summary>Applies the entries in list order.</summary>
        Public Sub replaceTokens(tokens As IEnumerable(Of TokenReplacementInfo))
            For Each info In tokens
                replace(info.token, info.value, info.occurrence)
            Next
        End Sub

        Public Sub replaceToken(token As String, value As String)
            replace(token, value, Nothing)
        End Sub

        ''' <summary>The table row that holds the marker appears count times, the copies right after it.</summary>
        Public Sub replicateRow(marker As String, removeMarker As Boolean, count As Integer)
            Dim row = replace(marker, If(removeMarker, "", marker), 0)?.Ancestors(Of TableRow)().FirstOrDefault()
            If row Is Nothing Then Return
            For copy = 2 To count
                row.InsertAfterSelf(row.CloneNode(True))
            Next
        End Sub

        ''' <summary>
        ''' Replaces the occurrence-th (from 0) of the token's occurrences, or every one where occurrence is Nothing,
        ''' and gives the Text element where that one value now starts.
        ''' </summary>
        Friend Function replace(token As String, value As String, occurrence As Integer?) As Text
            Dim seen = 0
            For Each paragraph In roots.SelectMany(Function(root) root.Descendants(Of Paragraph)())
                Dim from = 0
                Do
                    Dim texts = paragraph.Descendants(Of Text)().ToList()
                    Dim start = findToken(String.Concat(texts.Select(Function(text) text.Text)), token, from)
                    If start < 0 Then Exit Do
                    from = start + token.Length
                    If occurrence Is Nothing OrElse seen = occurrence Then
                        Dim first = put(texts, start, token.Length, value)
                        If occurrence IsNot Nothing Then Return first
                        from = start + value.Length
                    End If
                    seen += 1
                Loop
            Next
            Return Nothing
        End Function

        ''' <summary>Finds the token, from the start delimiter to the next end delimiter, at or after from.</summary>
        Private Function findToken(text As String, token As String, from As Integer) As Integer
            Do
                Dim start = text.IndexOf(startDelimiter, from, StringComparison.Ordinal)
                If start < 0 Then Return -1
                Dim [end] = text.IndexOf(endDelimiter, start + startDelimiter.Length, StringComparison.Ordinal)
                If [end] < 0 Then Return -1
                from = [end] + endDelimiter.Length
                If text.Substring(start, from - start) = token Then Return start
            Loop
        End Function

        ''' <summary>Puts value in place of the characters from start, in the Text element that holds the first of them.</summary>
        Private Shared Function put(texts As List(Of Text), start As Integer, length As Integer, value As String) As Text
            Dim result As Text = Nothing
            Dim offset = 0
            For Each element In texts
                Dim size = element.Text.Length
                Dim first = Math.Max(start - offset, 0), last = Math.Min(start + length - offset, size)
                If first < last Then
                    If result Is Nothing Then result = element
                    element.Text = element.Text.Substring(0, first) & If(result Is element, value, "") & element.Text.Substring(last)
                    element.Space = SpaceProcessingModeValues.Preserve
                End If
                offset += size
            Next
            Return result
        End Function
    End Class
End Namespace
