' Produces one output PDF page by copying page 3 of the source PDF in oldFile and printing values
' from the loaded XML over it, saving the result as fileStr followed by "3.pdf". LoadPage3 reads
' each value from a fixed element path under PARTA_BS in xmlDoc and draws it right-aligned at a
' fixed point on the page. It relies on the form-level values xmlDoc, nsmgr, strITRForm, bf,
' oldFile and fileStr already holding usable values. It also overwrites the form-level fields
' newFile, fontSize and text. The calls must run in a set order: open the document, draw the text,
' import page 3 beneath it, then close the document before the reader.
Imports System.Data.OleDb
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.Net.Mime.MediaTypeNames
Partial Public Class Form1
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Runs as a single pass with no loop: each field is a reset, lookup and draw in turn, so
    ''' adding a field means adding one such block with its own coordinates.
    ''' </summary>
    Sub LoadPage3()


        ' The output name is built by appending "3.pdf" to fileStr, so calling this twice writes
        ' to the same path.
        newFile = fileStr + "3.pdf"


        Dim reader As New PdfReader(oldFile)
        ' The new document takes its size and rotation from page 1 of the source, while the page
        ' placed under the text is page 3, drawn at the origin.
        Dim pageSize As Rectangle = reader.GetPageSizeWithRotation(1)
        Dim doc1 As New Document(pageSize)
        ' FileMode.Create replaces any existing file at newFile rather than failing.
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer1 As PdfWriter = PdfWriter.GetInstance(doc1, fs)
        ' The document has to be opened before DirectContent is written to, otherwise iTextSharp
        ' rejects the drawing calls.
        doc1.Open()
        Dim cb As PdfContentByte = writer1.DirectContent
        ' Black fill sets the colour of all the text drawn below, since no other colour is set
        ' before EndText.
        cb.SetColorFill(BaseColor.BLACK)


        fontSize = 10
        ' bf must already hold a loaded base font; every value on this page uses this one font at
        ' 10 points.
        cb.SetFontAndSize(bf, fontSize)
        ' Opens a single text block that stays open for every field and is closed only by EndText
        ' further down.
        cb.BeginText()
        ' Any failing statement is skipped and the next one runs. A missing XML element makes
        ' SelectSingleNode return Nothing, so reading InnerText throws, the assignment is skipped,
        ' and text keeps whatever it held before. Errors opening or writing the files reach the
        ' caller.
        On Error Resume Next

        ' Each lookup is preceded by clearing text, so when a lookup fails the draw call prints an
        ' empty string instead of repeating the previous field's value.
        text = ""

        ' The path starts with "//", so the first PARTA_BS element anywhere in the document is
        ' used. Every step is prefixed with strITRForm and resolved through nsmgr. Coordinates are
        ' PDF points from the bottom-left corner, and ALIGN_RIGHT makes the text end at x=440.
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "LoanFunds/" & strITRForm & "SecrLoan/" & strITRForm & "RupeeLoan/" & strITRForm & "FrmBank", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 785, 0)

        text = ""


        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "LoanFunds/" & strITRForm & "SecrLoan/" & strITRForm & "RupeeLoan/" & strITRForm & "FrmOthrs", nsmgr).InnerText
        ' Rows in a column step down 15 points: 785, 770, 755. Any value that fits is drawn with
        ' no wrapping or clipping.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 770, 0)

        text = ""
        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "LoanFunds/" & strITRForm & "SecrLoan/" & strITRForm & "RupeeLoan/" & strITRForm & "TotRupeeLoan", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 755, 0)


        text = ""
        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "LoanFunds/" & strITRForm & "SecrLoan/" & strITRForm & "TotSecrLoan", nsmgr).InnerText
        ' x=560 is the second, right-hand column used for totals; item values end at x=440.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 560, 740, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "LoanFunds/" & strITRForm & "UnsecrLoan/" & strITRForm & "ForeignCurrencyLoans", nsmgr).InnerText
        ' The drop from 740 to 710 leaves one 15-point row empty before the next group.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 710, 0)

        text = ""
        ' The same RupeeLoan element names are read again here, but under UnsecrLoan, so these
        ' values come from a different branch than the ones at y=785 to 755.
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "LoanFunds/" & strITRForm & "UnsecrLoan/" & strITRForm & "RupeeLoan/" & strITRForm & "FrmBank", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 680, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "LoanFunds/" & strITRForm & "UnsecrLoan/" & strITRForm & "RupeeLoan/" & strITRForm & "FrmPersonSpcfdUs40A2b", nsmgr).InnerText
        ' The spacing is not always 15: this row is at 665 and the next at 645, a 20-point step.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 665, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "LoanFunds/" & strITRForm & "UnsecrLoan/" & strITRForm & "RupeeLoan/" & strITRForm & "FrmOthrs", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 645, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "LoanFunds/" & strITRForm & "UnsecrLoan/" & strITRForm & "RupeeLoan/" & strITRForm & "TotRupeeLoan", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 630, 0)

        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "LoanFunds/" & strITRForm & "UnsecrLoan/" & strITRForm & "TotUnSecrLoan", nsmgr).InnerText
        ' The UnsecrLoan total goes in the right column, one row below the last RupeeLoan item at
        ' 630.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 560, 615, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "LoanFunds/" & strITRForm & "TotLoanFund", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 560, 600, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "DeferredTax", nsmgr).InnerText
        ' DeferredTax sits directly under FundSrc, one level above the LoanFunds branch, and is
        ' printed in the totals column.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 560, 585, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "Advances/" & strITRForm & "FrmPersonSpcfdUs40A2b", nsmgr).InnerText
        ' The element here is FrmOthers, while the LoanFunds branch used FrmOthrs; each path must
        ' match the XML spelling exactly.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 555, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "Advances/" & strITRForm & "FrmOthers", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 535, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "Advances/" & strITRForm & "TotalAdvances", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 560, 520, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "TotFundSrc", nsmgr).InnerText
        ' TotFundSrc at y=505 is the last value read from FundSrc; the next block reads from
        ' FundApply.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 560, 505, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "FixedAsset/" & strITRForm & "GrossBlock", nsmgr).InnerText
        ' The FundApply fields begin at y=460, 45 points below the previous row.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 460, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "FixedAsset/" & strITRForm & "Depreciation", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 445, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "FixedAsset/" & strITRForm & "NetBlock", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 430, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "FixedAsset/" & strITRForm & "CapWrkProg", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 415, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "FixedAsset/" & strITRForm & "TotFixedAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 560, 400, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "LongTermInv/" & strITRForm & "InvInProperty", nsmgr).InnerText
        ' The Investments block starts at y=355, 45 points below the fixed-asset total at 400.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 355, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "LongTermInv/" & strITRForm & "EquityInstruments/" & strITRForm & "ListedEquities", nsmgr).InnerText
        ' The drop from 355 to 325 skips one row between InvInProperty and the EquityInstruments
        ' values.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 325, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "LongTermInv/" & strITRForm & "EquityInstruments/" & strITRForm & "UnListedEquities", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 310, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "LongTermInv/" & strITRForm & "EquityInstruments/" & strITRForm & "Total", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 295, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "LongTermInv/" & strITRForm & "PreferenceShares", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 280, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "LongTermInv/" & strITRForm & "GovtOrTrustSecurities", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 265, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "LongTermInv/" & strITRForm & "DebenturesOrBonds", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 250, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "LongTermInv/" & strITRForm & "MutualFunds", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 235, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "LongTermInv/" & strITRForm & "Others", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 220, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "LongTermInv/" & strITRForm & "TotLongTermInv", nsmgr).InnerText
        ' TotLongTermInv is the only LongTermInv value placed in the totals column at x=560.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 560, 205, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "ShortTermInv/" & strITRForm & "EquityInstruments/" & strITRForm & "ListedEquities", nsmgr).InnerText
        ' ShortTermInv reads the same child names as LongTermInv, 45 points lower, starting at
        ' y=160.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 160, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "ShortTermInv/" & strITRForm & "EquityInstruments/" & strITRForm & "UnListedEquities", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 145, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "ShortTermInv/" & strITRForm & "EquityInstruments/" & strITRForm & "Total", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 130, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "ShortTermInv/" & strITRForm & "PreferenceShares", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 115, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "ShortTermInv/" & strITRForm & "GovtOrTrustSecurities", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 100, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "ShortTermInv/" & strITRForm & "DebenturesOrBonds", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 85, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "ShortTermInv/" & strITRForm & "MutualFunds", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 70, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundApply/" & strITRForm & "Investments/" & strITRForm & "ShortTermInv/" & strITRForm & "Others", nsmgr).InnerText
        ' y=55 is the lowest row drawn, 15 points below 70.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 55, 0)

        ' This reset leaves text empty after the method returns.
        text = ""


        ' Error trapping is turned back on here, so failures in EndText, the page import or the
        ' closing calls reach the caller.
        On Error GoTo 0
        cb.EndText()
        ' Page numbers in PdfReader start at 1, so this imports the third page of oldFile as a
        ' reusable template.
        Dim page As PdfImportedPage = writer1.GetImportedPage(reader, 3)
        ' The form page is drawn after the text but under it, so the numbers lie on top of it.
        writer1.DirectContentUnder.AddTemplate(page, 0, 0)

        ' Closing the document writes out the page, including the imported template. The reader is
        ' closed last because the imported page takes its content from it.
        doc1.Close()
        fs.Close()
        reader.Close()

    End Sub

End Class
