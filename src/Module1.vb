' Fills a Word invoice template by copying it to a working file, opening that copy through a token
' processor that recognises placeholders between "[$" and "$]", and replacing each placeholder
' with a value. Body tokens are collected into one list and replaced in a single call, while
' header, footer and HTML tokens are replaced one at a time. The row marked for replication is
' duplicated before the list is applied, so the repeated item tokens have rows to land in, and
' save comes after every replacement.
Imports Rahul.Office
Imports Rahul.Office.Common
Imports Rahul.Office.Token
Imports System.IO

Module Module1
    Sub Main()
        'Required files
        File.Copy("TokenizedInvoice.docx", "ProcessedInvoice.docx", True)
        'This is the token replacement info list which stores the information required to replace the tokens in a docx/xlsx.DOC is not supported as of writing this code.
        Dim docxTokenList As List(Of TokenReplacementInfo)
        'Get the document for processing tokens.This interface is similar for both word and excel.
        Dim document As IWordProcessingTokenizedDocument = TokenizedDocumentProxy.getDocumentProcessor(Of IWordProcessingTokenizedDocument)(SupportedExtensions.docx, "ProcessedInvoice.docx", "[$", "$]", True)
        'Token replacement info for the tokens will be available using these values.
        docxTokenList = New List(Of TokenReplacementInfo)
        ' Each entry pairs a full token, delimiters included, with its value; values may be
        ' strings, dates or numbers.
        docxTokenList.Add(New TokenReplacementInfo("[$LCNo$]", "11111"))
        docxTokenList.Add(New TokenReplacementInfo("[$LCInvoiceNo$]", "22222"))
        docxTokenList.Add(New TokenReplacementInfo("[$LCConsigneeName$]", "Consignee here"))
        docxTokenList.Add(New TokenReplacementInfo("[$LCApplicantName$]", "Appliant name here"))
        docxTokenList.Add(New TokenReplacementInfo("[$LCApplicantAddress$]", "Mars, Jupiter, Out of this earth certainly"))
        ' Date.Today passes a Date value rather than text, so the invoice date is the day the
        ' program runs.
        docxTokenList.Add(New TokenReplacementInfo("[$LCInvoiceDate$]", Date.Today))
        docxTokenList.Add(New TokenReplacementInfo("[$LCGoodOrderQuantityUnit$]", "Pieces"))
        docxTokenList.Add(New TokenReplacementInfo("[$LCCurrencyCode$]", "USD"))
        '            ^
        '          This replica row contains all of the 6 tokens below.The content will be replicated based on the number of values provided.
        '            v
        document.body.replicateRow("[$ReplicateRow$]", True, 2)

        ' The row tokens carry a trailing 0 that the plain tokens lack, and each row token name
        ' appears once per group of six; the two groups match the count 2 given to replicateRow.
        docxTokenList.Add(New TokenReplacementInfo("[$LCGoodOrderName$]", "My neighbour's car", 0))
        docxTokenList.Add(New TokenReplacementInfo("[$LCGoodOrderBrand$]", "Bentley", 0))
        docxTokenList.Add(New TokenReplacementInfo("[$LCGoodOrderSpecification$]", "Black, with leather upholstry", 0))
        docxTokenList.Add(New TokenReplacementInfo("[$LCInvoiceConsignmentQuantity$]", 1, 0))
        docxTokenList.Add(New TokenReplacementInfo("[$LCGoodOrderUnitCost$]", 10000000, 0))
        docxTokenList.Add(New TokenReplacementInfo("[$LCInvoiceConsignmentAmount$]", 10000000, 0))

        docxTokenList.Add(New TokenReplacementInfo("[$LCGoodOrderName$]", "My neighbour's Dog", 0))
        docxTokenList.Add(New TokenReplacementInfo("[$LCGoodOrderBrand$]", "BullDog", 0))
        docxTokenList.Add(New TokenReplacementInfo("[$LCGoodOrderSpecification$]", "Black, would go well with the Bentley color", 0))
        docxTokenList.Add(New TokenReplacementInfo("[$LCInvoiceConsignmentQuantity$]", 1, 0))
        docxTokenList.Add(New TokenReplacementInfo("[$LCGoodOrderUnitCost$]", 10000, 0))
        docxTokenList.Add(New TokenReplacementInfo("[$LCInvoiceConsignmentAmount$]", 10000, 0))


        docxTokenList.Add(New TokenReplacementInfo("[$LCDeliveryTerms$]", "CNF"))
        docxTokenList.Add(New TokenReplacementInfo("[$LCPrintRemarks$]", "1 free with 1 item"))
        ' The FOB value is the sum of the two consignment amounts: 10000000 + 10000 = 10010000.
        docxTokenList.Add(New TokenReplacementInfo("[$LCInvoiceFOBValue$]", 10010000))
        docxTokenList.Add(New TokenReplacementInfo("[$LCInvoiceInsuranceCost$]", 100))
        docxTokenList.Add(New TokenReplacementInfo("[$LCInvoiceFrightCost$]", 100))
        ' The total adds insurance and freight to the FOB value: 10010000 + 100 + 100 = 10010200.
        docxTokenList.Add(New TokenReplacementInfo("[$LCInvoiceTotalValue$]", 10010200))
        docxTokenList.Add(New TokenReplacementInfo("[$LCDeliveryType$]", "CNF"))


        ''Replace tokens with given collection
        document.body.replaceTokens(docxTokenList)
        document.header.replaceToken("[$HeaderToken$]", "Header Content")
        document.footer.replaceToken("[$FooterToken$]", "Footer Content")
        ' The HTML replacement is attempted only when the processor also implements the extension
        ' interface, so the DirectCast below does not fail; otherwise the HTML token is left as it
        ' is.
        If TypeOf document Is IWordProcessingTokenizedDocumentExtension Then
            With DirectCast(document, IWordProcessingTokenizedDocumentExtension)
                .replaceTokenWithHtml("[$HtmlToken$]", "<b>Html <i>text</i> that replaced a token</b>")
            End With
        End If
        ' Saving follows every body, header, footer and HTML replacement.
        document.save()
        Console.WriteLine("Done.")
        Console.WriteLine("Check ProcessedInvoice.docx for results.")
        Console.WriteLine("Remember to compare it with TokenizedInvoice.docx")
        Console.WriteLine("Second Version:- Header & Footer replacements are also supported now in Word documents.")
        Console.WriteLine("Third Version:- Html replacement is also supported now in MS Word documents.")
        Console.WriteLine("Press Enter to exit.")
        ' Waits for Enter so the console window stays open to show the messages.
        Console.ReadLine()


    End Sub

End Module
