' One class, so that its tests run one after another: the job test changes the working folder.
Public Class InvoiceTests
    ''' <summary>
    ''' The template is read from the test output folder and never edited; each test works on its
    ''' own copy.
    ''' </summary>
    Private ReadOnly template As String = Path.Combine(AppContext.BaseDirectory, "TokenizedInvoice.docx")

    ''' <summary>
    ''' Returns a new temporary folder holding a copy of the template, so no two tests share or
    ''' overwrite a file.
    ''' </summary>
    Private Function CopyOfTemplate() As String
        Dim folder = Directory.CreateTempSubdirectory().FullName
        File.Copy(template, Path.Combine(folder, "TokenizedInvoice.docx"))
        Return folder
    End Function

    ''' <summary>
    ''' InnerText joins all runs, so a token split over several runs reads as one string per
    ''' paragraph.
    ''' </summary>
    Private Shared Function Texts(root As DocumentFormat.OpenXml.OpenXmlElement) As List(Of String)
        Return root.Descendants(Of Paragraph)().Select(Function(paragraph) paragraph.InnerText).ToList()
    End Function

    <Fact>
    Public Sub MainFillsTheInvoice()
        Dim folder = CopyOfTemplate(), before = Directory.GetCurrentDirectory()
        ' With empty console input, any line the program reads comes back as Nothing instead of
        ' waiting.
        Console.SetIn(New StringReader(""))
        ' The working folder is process-wide and the program finds its files through it; Finally
        ' restores it even if the program throws.
        Directory.SetCurrentDirectory(folder)
        Try
            Reflection.Assembly.Load("TestApp").EntryPoint.Invoke(Nothing, Nothing)
        Finally
            Directory.SetCurrentDirectory(before)
        End Try
        ' The program must leave its input file byte for byte unchanged and write
        ' ProcessedInvoice.docx beside it.
        Assert.Equal(File.ReadAllBytes(template), File.ReadAllBytes(Path.Combine(folder, "TokenizedInvoice.docx")))
        Using document = WordprocessingDocument.Open(Path.Combine(folder, "ProcessedInvoice.docx"), False)
            Dim main = document.MainDocumentPart, body = Texts(main.Document.Body)
            For Each line In {"LC No: 11111", "Invoice No: 22222", "Invoice Date: " & CStr(Date.Today), "Consignee: Consignee here",
                              "Applicant: Appliant name here", "Applicant Address: Mars, Jupiter, Out of this earth certainly",
                              "Quantity (Pieces)", "Unit Cost (USD)", "Amount (USD)", "Delivery Terms: CNF", "Remarks: 1 free with 1 item",
                              "FOB Value: 10010000", "Insurance Cost: 100", "Freight Cost: 100", "Total Value: 10010200", "Delivery Type: CNF"}
                Assert.Contains(line, body)
            Next
            ' Row 0 is the table heading and rows 1 and 2 hold the item row filled twice; a count
            ' of three shows no extra copy was made.
            Dim rows = main.Document.Body.Descendants(Of TableRow)().Select(Function(row) Texts(row)).ToList()
            Assert.Equal({"My neighbour's car", "Bentley", "Black, with leather upholstry", "1", "10000000", "10000000"}, rows(1))
            Assert.Equal({"My neighbour's Dog", "BullDog", "Black, would go well with the Bentley color", "1", "10000", "10000"}, rows(2))
            Assert.Equal(3, rows.Count)
            ' No paragraph may keep a start delimiter, so every token in the body was replaced.
            Assert.Empty(body.Where(Function(text) text.Contains("[$")))
            Dim note = main.Document.Body.Descendants(Of Paragraph)().Single(Function(paragraph) paragraph.InnerText = "Note: Html text that replaced a token")
            ' Runs with empty text are skipped because the truncated token run or the tail can be
            ' left empty; each entry pairs a run's text with its bold and italic marks.
            Assert.Equal({"Note: |", "Html |bold", "text|bold italic", " that replaced a token|bold"},
                         note.Elements(Of Run)().Where(Function(run) run.InnerText <> "").Select(Function(run) run.InnerText & "|" &
                             If(run.RunProperties?.Bold Is Nothing, "", "bold") & If(run.RunProperties?.Italic Is Nothing, "", " italic")))
            Assert.Equal({"Header Content"}, Texts(main.HeaderParts.Single().Header))
            Assert.Equal({"Footer Content"}, Texts(main.FooterParts.Single().Footer))
        End Using
    End Sub

    <Fact>
    Public Sub BodyEntriesReplaceOneOrEveryOccurrenceOfWholeTokensAndLeaveTheHeader()
        Dim copy = Path.Combine(CopyOfTemplate(), "TokenizedInvoice.docx")
        ' The proxy returns the concrete document cast to the interface asked for.
        Dim document = TokenizedDocumentProxy.getDocumentProcessor(Of IWordProcessingTokenizedDocument)(SupportedExtensions.docx, copy, "[$", "$]", True)
        ' The occurrence-1 entry runs first, while both currency tokens remain, so "second" lands
        ' in the later one and the occurrence-0 entry then takes the first. In the other order
        ' only one token would be left, occurrence 1 would no longer exist and that entry would
        ' change nothing.
        document.body.replaceTokens({New TokenReplacementInfo("[$LCCurrencyCode$]", "second", 1), New TokenReplacementInfo("[$LCCurrencyCode$]", "first", 0),
                                     New TokenReplacementInfo("[$LCConsigneeName$]", "split"), New TokenReplacementInfo("[$HeaderToken$]", "body")})
        document.save()
        Using result = WordprocessingDocument.Open(copy, False)
            Dim main = result.MainDocumentPart, body = Texts(main.Document.Body)
            Assert.Contains("Unit Cost (first)", body)
            Assert.Contains("Amount (second)", body)
            ' The consignee token spans several Text elements; put leaves the whole value in the
            ' first and empties the rest, so exactly one element holds it and its run keeps its
            ' bold.
            Dim value = main.Document.Body.Descendants(Of Text)().Single(Function(text) text.Text.Contains("split"))
            Assert.Equal("split", value.Text)
            Assert.NotNull(DirectCast(value.Parent, Run).RunProperties.Bold)
            ' Body entries never reach the header roots, so the header token stays as it was.
            Assert.Equal({"[$HeaderToken$]"}, Texts(main.HeaderParts.Single().Header))
        End Using
    End Sub
End Class
