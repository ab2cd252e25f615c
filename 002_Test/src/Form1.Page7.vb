' Overlays values from a loaded XML return onto page 7 of an existing PDF, producing a separate
' one-page PDF whose name ends in "7.pdf". LoadPage7 reads each profit-and-loss debit field with
' an XPath query against the form-level xmlDoc, prefixing every element name with strITRForm and
' resolving it through nsmgr, then draws the text at fixed page coordinates. All text is written
' inside one BeginText/EndText block. Afterwards, page 7 of oldFile is imported and painted
' underneath, so the values appear on top of the original form. The method needs xmlDoc, nsmgr,
' strITRForm, bf, oldFile and fileStr to be set before it runs.
Imports System
Imports System.Xml
Imports System.Xml.Schema
Imports System.Data.OleDb
Imports System.Convert
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Drawing.Color
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Right-aligned amounts use two columns: x = 550 for line totals and x = 440 for the sub-items
    ''' that feed them. Rows step down the page 15 points at a time, with a 30-point jump before a
    ''' group of sub-items (770 to 740, 705 to 675). Any element missing from the XML leaves its
    ''' slot blank instead of stopping the page.
    ''' </summary>
    Public Sub LoadPage7()


        ' The output path is fileStr with "7.pdf" appended; FileMode.Create below overwrites an
        ' existing file of that name.
        newFile = fileStr + "7.pdf"
        ' fontSize is form-level, so this value stays set for any code that reads it after this
        ' method.
        fontSize = 10

        Dim cb As PdfContentByte

        Dim doc As Document

        Dim fs As FileStream

        Dim node As XmlNode
        Dim i As Integer


        Dim strElementText As String

        ' The source form is opened once and used twice: its first page fixes the output page
        ' size, and its seventh page becomes the background further down.
        Dim reader As PdfReader = New PdfReader(oldFile)
        ' GetPageSizeWithRotation swaps width and height for a rotated page, so the new page
        ' matches the orientation in which the first page is displayed.
        Dim size As Rectangle = reader.GetPageSizeWithRotation(1)


        doc = New Document(size)
        fs = New System.IO.FileStream(newFile, FileMode.Create, FileAccess.Write)

        ' GetInstance ties the writer to doc and the stream; nothing reaches the file until doc is
        ' opened and its page is completed.
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, fs)


        doc.Open()
        ' DirectContent is the layer drawn above page content, which lets the imported page added
        ' to DirectContentUnder later sit beneath these values.
        cb = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        ' bf is the form-level base font and must already be created, since every ShowTextAligned
        ' call below uses it at the 10-point size.
        cb.SetFontAndSize(bf, fontSize)
        cb.BeginText()
        ' From here on, each failing statement is skipped. When an element is absent,
        ' SelectSingleNode returns Nothing and reading InnerText throws, so the assignment never
        ' happens. strElementText then keeps the empty string set just before it, and
        ' ShowTextAligned draws nothing.
        On Error Resume Next


        ' The leading "//" finds PARTA_PL anywhere in the document, and SelectSingleNode takes the
        ' first match if there are several.
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "Conference", nsmgr).InnerText

        ' With ALIGN_RIGHT the point (550, 800) is where the text ends, so amounts of different
        ' lengths line up on their right edges; the last argument is a rotation of zero degrees.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 800, 0)

        ' Clearing the variable before every lookup keeps a missing element from reprinting the
        ' previous field's value at the next position.
        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "SalePromoExp", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 785, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "Advertisement", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 770, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "CommissionExpdrDtls/" & strITRForm & "NonResOtherCompany", nsmgr).InnerText

        ' Commission sub-amounts go in the inner column at x = 440, and their Total goes in the
        ' outer column at 550, one row below the last sub-amount.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 740, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "CommissionExpdrDtls/" & strITRForm & "Others", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 720, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "CommissionExpdrDtls/" & strITRForm & "Total", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 705, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "RoyalityDtls/" & strITRForm & "NonResOtherCompany", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 675, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "RoyalityDtls/" & strITRForm & "Others", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 655, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "RoyalityDtls/" & strITRForm & "Total", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 640, 0)


        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "ProfessionalConstDtls/" & strITRForm & "NonResOtherCompany", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 610, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "ProfessionalConstDtls/" & strITRForm & "Others", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 590, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "ProfessionalConstDtls/" & strITRForm & "Total", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 575, 0)


        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "HotelBoardLodge", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 560, 0)


        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "TravelExp", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 545, 0)


        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "ForeignTravelExp", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 530, 0)


        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "ConveyanceExp", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 515, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "TelephoneExp", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 500, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "GuestHouseExp", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 485, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "ClubExp", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 470, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "FestivalCelebExp", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 455, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "Scholarship", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 440, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "Gift", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 425, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "Donation", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 410, 0)


        strElementText = ""
        ' Excise duty, service tax, VAT, cess and other duties sit one level deeper, under
        ' ExciseCustomsVAT, and each is printed in the inner column; their total follows at 550,
        ' 305.
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "RatesTaxesPays/" & strITRForm & "ExciseCustomsVAT/" & _
                  strITRForm & "UnionExciseDuty", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 380, 0)


        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "RatesTaxesPays/" & strITRForm & "ExciseCustomsVAT/" & _
                  strITRForm & "ServiceTax", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 365, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "RatesTaxesPays/" & strITRForm & "ExciseCustomsVAT/" & _
                  strITRForm & "VATorSaleTax", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 350, 0)


        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "RatesTaxesPays/" & strITRForm & "ExciseCustomsVAT/" & _
                  strITRForm & "Cess", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 335, 0)


        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "RatesTaxesPays/" & strITRForm & "ExciseCustomsVAT/" & _
                  strITRForm & "OthDutyTaxCess", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 320, 0)


        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "RatesTaxesPays/" & strITRForm & "ExciseCustomsVAT/" & _
                  strITRForm & "TotExciseCustomsVAT", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 305, 0)


        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "AuditFee", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 290, 0)

        ' OtherExpensesDtls can repeat, so its entries are numbered from 1 in document order. Only
        ' the first two have rows on the page; any later entries are counted but not drawn.
        i = 0
        For Each node In xmlDoc.SelectNodes("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "OtherExpensesDtls", nsmgr)


            i = i + 1

            If i = 1 Then

                strElementText = ""
                ' The lookup has no leading "//", so it is relative to the current entry and finds
                ' only this entry's ExpenseNature child.
                strElementText = node.SelectSingleNode(strITRForm & "ExpenseNature", nsmgr).InnerText

                ' The description is left-aligned starting at x = 120, while its amount is
                ' right-aligned at 440 on the same row.
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strElementText, 120, 260, 0)

                strElementText = ""
                strElementText = node.SelectSingleNode(strITRForm & "Amount", nsmgr).InnerText

                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 260, 0)
            End If

            ' The second entry goes 15 points lower, at y = 245. For example, an XML with three
            ' entries prints entries 1 and 2 at 260 and 245 and ignores entry 3.
            If i = 2 Then

                strElementText = ""
                strElementText = node.SelectSingleNode(strITRForm & "ExpenseNature", nsmgr).InnerText

                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strElementText, 120, 245, 0)

                strElementText = ""
                strElementText = node.SelectSingleNode(strITRForm & "Amount", nsmgr).InnerText

                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 245, 0)
            End If


        Next
        strElementText = ""
        strElementText = ""

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 260, 0)

        strElementText = ""
        strElementText = ""

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 245, 0)

        strElementText = ""
        ' OtherExpenses is a single value read from DebitPlAcnt itself, not a sum of the entries
        ' drawn above.
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "OtherExpenses", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 230, 0)


        strElementText = ""
        strElementText = ""

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 195, 0)

        strElementText = ""
        strElementText = ""

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 180, 0)

        strElementText = ""
        strElementText = ""

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 165, 0)


        strElementText = ""
        ' Bad-debt detail amounts fill the inner column at 150 and 130, and the BadDebt total is
        ' placed at 550, 115.
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "BadDebtDtls/" & strITRForm & "OthersWherePANNotAvlble", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 150, 0)


        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "BadDebtDtls/" & strITRForm & "OthersAmtLt1Lakh", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 440, 130, 0)


        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "BadDebtDtls/" & strITRForm & "BadDebt", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 115, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "ProvForBadDoubtDebt", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 100, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "OthProvisionsExpdr", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 85, 0)

        strElementText = ""
        strElementText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & _
                  strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & _
                  strITRForm & "PBIDTA", nsmgr).InnerText

        ' PBIDTA is the last row of the page, at y = 70.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strElementText, 550, 70, 0)

        ' Error suppression ends before the text block is closed, so a failure in EndText, in
        ' importing the page or in closing the files is raised to the caller instead of skipped.
        On Error GoTo 0
        cb.EndText()

        ' PdfReader numbers pages from 1, so 7 is the seventh page of oldFile.
        Dim page7 As PdfImportedPage = writer.GetImportedPage(reader, 7)
        ' Adding the imported page to DirectContentUnder at offset (0, 0) draws it unscaled
        ' beneath the text, so the original form appears with the values printed over it.
        writer.DirectContentUnder.AddTemplate(page7, 0, 0)


        ' Closing doc completes the only page and writes the PDF out through the writer; the
        ' reader is released last, after the output is finished.
        doc.Close()
        fs.Close()
        reader.Close()

    End Sub

End Class
