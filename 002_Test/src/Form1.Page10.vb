' Builds a one-page PDF that overlays values from the loaded return XML onto page 10 of the source
' form. LoadPage10 copies page 10 of oldFile as a background template into a new file named
' fileStr + "10.pdf". It then reads amounts from the PARTA_OI section and draws them right-aligned
' at fixed coordinates. Finally it totals quantity fields from the PARTA_QD section and draws
' those totals. It relies on form-level state (xmlDoc, nsmgr, strITRForm, bf, oldFile, fileStr),
' which must be loaded before the call.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Xml
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens the PDF, writes all page 10 text in a single BeginText/EndText block, then closes
    ''' everything in order. The source PDF must have at least 10 pages, because GetImportedPage is
    ''' asked for page 10.
    ''' </summary>
    Public Sub LoadPage10()
        ' The output path is the shared fileStr prefix with "10.pdf" appended, so each call
        ' overwrites the previous page 10 output.
        newFile = fileStr + "10.pdf"
        fontSize = 10
        Dim closingSum As Double
        Dim purchaseQtySum As Double
        Dim saleQtySum As Double
        Dim closingsumCommon As Double
        Dim anyShortExceSum As Double
        Dim lroweach As XmlNode
        Dim lcolEach As XmlNode
        Dim lroweach1 As XmlNode
        Dim lcolEach1 As XmlNode

        Dim reader As New PdfReader(oldFile)
        Dim data As String
        ' The new page takes its size and rotation from page 1 of the source, while the template
        ' drawn on it is page 10, placed at the origin with no scaling.
        Dim document As New Document(reader.GetPageSizeWithRotation(1))
        ' FileMode.Create truncates any existing file at newFile.
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As PdfWriter = PdfWriter.GetInstance(document, fs)
        document.Open()
        ' Text is drawn straight onto the page through the direct content layer, on top of the
        ' imported template.
        Dim cb As PdfContentByte = writer.DirectContent

        cb.SetColorFill(BaseColor.BLACK)
        cb.SetFontAndSize(bf, fontSize)

        ' Page numbers in PdfReader start at 1, so this imports the tenth page of oldFile.
        Dim page10 As PdfImportedPage = writer.GetImportedPage(reader, 10)
        cb.AddTemplate(page10, 0, 0)

        cb.BeginText()
        ' From here, any failing statement is skipped and execution continues with the next one.
        ' When a node is missing, SelectSingleNode returns Nothing and reading InnerText fails, so
        ' that assignment is skipped.
        On Error Resume Next

        'PAGE 10 WRITING

        'PART A
        'Rule 15 In case of
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisallUs40A/" + strITRForm + "AmtGT20kCash", nsmgr).InnerText
        ' Every value is right-aligned, so the x coordinate marks the right edge of the text.
        ' Itemised amounts use x = 435, totals use x = 550, and y steps down the page from 790.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 790, 0)
        ' Resetting data after each draw matters when a lookup fails. Without it, a failed lookup
        ' would redraw the previous field's value at the next position.
        data = ""
        ' Each XPath element name carries the strITRForm prefix, which nsmgr resolves when the
        ' query runs.
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisallUs40A/" + strITRForm + "ProvPmtGrat", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 770, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisallUs40A/" + strITRForm + "ContToSetupTrust", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 745, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisallUs40A/" + strITRForm + "AnyOthDisallowance", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 720, 0)
        data = ""
        'Total
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisallUs40A/" + strITRForm + "TotAmtDisallUs40A", nsmgr).InnerText
        ' The total is read from its own XML element rather than computed from the four lines
        ' above it.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 705, 0)
        data = ""
        'Part II
        'A-Sum payable on or before due date
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisallUs43BPyNowAll/" + strITRForm + "AmtUs43B/" + strITRForm + "TaxDutyCesAmt", nsmgr).InnerText
        ' The same six 43B fields appear twice: here under AmtDisallUs43BPyNowAll, and below under
        ' AmtDisall43B. Only the parent element and the y positions differ.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 670, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisallUs43BPyNowAll/" + strITRForm + "AmtUs43B/" + strITRForm + "ContToEmpPFSFGF", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 645, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisallUs43BPyNowAll/" + strITRForm + "AmtUs43B/" + strITRForm + "EmpBonusComm", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 615, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisallUs43BPyNowAll/" + strITRForm + "AmtUs43B/" + strITRForm + "IntPayaleToFI", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 590, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisallUs43BPyNowAll/" + strITRForm + "AmtUs43B/" + strITRForm + "IntPayaleToFISchBank", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 565, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisallUs43BPyNowAll/" + strITRForm + "AmtUs43B/" + strITRForm + "LeaveEncashPayable", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 545, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisallUs43BPyNowAll/" + strITRForm + "AmtUs43B/" + strITRForm + "TotAmtUs43b", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 530, 0)
        data = ""
        'B-Sum paid within due date
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisall43B/" + strITRForm + "AmtUs43B/" + strITRForm + "TaxDutyCesAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 490, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisall43B/" + strITRForm + "AmtUs43B/" + strITRForm + "ContToEmpPFSFGF", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 465, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisall43B/" + strITRForm + "AmtUs43B/" + strITRForm + "EmpBonusComm", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 440, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisall43B/" + strITRForm + "AmtUs43B/" + strITRForm + "IntPayaleToFI", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 415, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisall43B/" + strITRForm + "AmtUs43B/" + strITRForm + "IntPayaleToFISchBank", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 385, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisall43B/" + strITRForm + "AmtUs43B/" + strITRForm + "LeaveEncashPayable", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 365, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtDisall43B/" + strITRForm + "AmtUs43B/" + strITRForm + "TotAmtUs43b", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 350, 0)
        data = ""
        'Union,etc
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtExciseCustomsVATOutstanding/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "UnionExciseDuty", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 320, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtExciseCustomsVATOutstanding/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "ServiceTax", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 305, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtExciseCustomsVATOutstanding/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "VATorSaleTax", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 290, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtExciseCustomsVATOutstanding/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "OthDutyTaxCess", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 435, 275, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "AmtExciseCustomsVATOutstanding/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "TotExciseCustomsVAT", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 260, 0)
        data = ""
        ' The next three values have no itemised parent group, so they go straight into the totals
        ' column at x = 550.
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "DeemedProfUs33ABs", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 245, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "ProfTaxAmtUs41", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 230, 0)
        data = ""
        data = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_OI/" + strITRForm + "PriorAmtIncCrDrPL", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 215, 0)
        data = ""
        'PART B

        closingSum = purchaseQtySum = saleQtySum = closingsumCommon = anyShortExceSum = 0
        ' SelectSingleNode returns only the first TradingConcern node. Iterating an XmlNode walks
        ' its child nodes, so the outer loop visits each child and the inner loop visits that
        ' child's own children.
        For Each lroweach In xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_QD/" + strITRForm + "TradingConcern", nsmgr)
            ' Each column node is matched by its prefixed element name and added to one running
            ' sum. Nodes with other names are ignored.
            For Each lcolEach In lroweach
                If lcolEach.Name = strITRForm + "OpeningStock" Then
                    ' Val reads the leading numeric part of the text and gives 0 for text that
                    ' does not start with a number. For example, two rows with OpeningStock 100
                    ' and 250 leave closingSum at 350.
                    closingSum = closingSum + Val(lcolEach.InnerText)
                End If
                If lcolEach.Name = strITRForm + "PurchaseQty" Then
                    purchaseQtySum = purchaseQtySum + Val(lcolEach.InnerText)
                End If
                If lcolEach.Name = strITRForm + "SaleQty" Then
                    saleQtySum = saleQtySum + Val(lcolEach.InnerText)
                End If
                ' ClgStock values accumulate into closingsumCommon, while OpeningStock values go
                ' into closingSum.
                If lcolEach.Name = strITRForm + "ClgStock" Then
                    closingsumCommon = closingsumCommon + Val(lcolEach.InnerText)
                End If
                If lcolEach.Name = strITRForm + "AnyShortExces" Then
                    anyShortExceSum = anyShortExceSum + Val(lcolEach.InnerText)
                End If
            Next

        Next
        ' The Double is converted implicitly to its string form for drawing, so 350 is drawn as
        ' "350" at (550, 155).
        data = closingSum
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 155, 0)
        data = ""
        data = purchaseQtySum
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 140, 0)
        data = ""
        data = saleQtySum
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 125, 0)
        data = ""
        data = closingsumCommon
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 110, 0)
        data = ""
        data = anyShortExceSum
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 95, 0)
        data = ""
        'MCFG
        'Quantitative
        closingSum = 0
        purchaseQtySum = 0
        saleQtySum = 0
        closingsumCommon = 0
        anyShortExceSum = 0
        ' Walks the children of the first RawMaterial node under ManfactrConcern, using the same
        ' two-level pattern as the trading loop.
        For Each lroweach1 In xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_QD/" + strITRForm + "ManfactrConcern/" + strITRForm + "RawMaterial", nsmgr)

            ' Only OpeningStock is accumulated here. The other four sums stay at zero and are not
            ' drawn for this section.
            For Each lcolEach1 In lroweach1
                If lcolEach1.Name = strITRForm + "OpeningStock" Then
                    closingSum = closingSum + Val(lcolEach1.InnerText)
                End If

            Next


        Next
        ' The raw material opening stock total goes in the totals column at y = 55, the lowest
        ' position written on the page.
        data = closingSum
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, data, 550, 55, 0)


        ' Restores normal error handling, so a failure while ending the text block or closing the
        ' files is raised to the caller instead of being skipped.
        On Error GoTo 0
        ' EndText closes the text block opened by BeginText before any values were drawn.
        cb.EndText()
        ' Closing the document writes out the finished PDF before the underlying stream is closed.
        ' The source reader is released last.
        document.Close()
        fs.Close()
        reader.Close()


    End Sub
End Class
