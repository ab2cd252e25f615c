' Produces a filled-in copy of page 5 of a PDF form. It imports that page from the source PDF as a
' background and writes values from the shared XmlDocument on top of it at fixed coordinates. The
' code reads Form1 fields fileStr, oldFile, bf, xmlDoc, nsmgr and strITRForm, and writes text and
' fontSize, so the fields it reads must be set before LoadPage5 runs. The order of calls matters:
' Open the document before drawing, BeginText before any ShowTextAligned, and EndText before
' Close. Missing XML values become blank spots rather than errors.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.XPath

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one output page to fileStr followed by "5.pdf"; for example, fileStr "Report" gives
    ''' "Report5.pdf". Every value is placed by absolute PDF coordinates in points from the
    ''' bottom-left corner, so moving a field means editing its x and y here.
    ''' </summary>
    Sub LoadPage5()
        newFile = fileStr + "5.pdf"
        fontSize = 10
        ' The output page size comes from page 1 of the source, with its rotation applied, even
        ' though page 5 is the page imported below.
        Dim reader As PdfReader = New PdfReader(oldFile)
        Dim psize As iTextSharp.text.Rectangle = reader.GetPageSizeWithRotation(1)
        Dim document As Document = New Document(psize)
        ' FileMode.Create replaces any existing file with the same name.
        Dim fs As FileStream = New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As PdfWriter = PdfWriter.GetInstance(document, fs)
        ' The document must be open before DirectContent is drawn on, or the writer has no page to
        ' draw onto.
        document.Open()
        Dim cb As PdfContentByte = writer.DirectContent
        ' Black fill and the shared font bf at size 10 apply to all text drawn between BeginText
        ' and EndText.
        cb.SetColorFill(BaseColor.BLACK)
        ' Set font
        cb.SetFontAndSize(bf, fontSize)
        ' Page 5 of the source is drawn first at the origin, so the text added afterwards lies on
        ' top of it. This happens before the error handler is switched on, so a source with fewer
        ' than five pages raises an error here and nothing is written.
        Dim page As PdfImportedPage = writer.GetImportedPage(reader, 5)
        cb.AddTemplate(page, 0, 0)
        cb.BeginText()
        ' Until EndText any failed lookup is skipped and the next line runs, so one missing XML
        ' element leaves its spot blank without stopping the page.
        On Error Resume Next
        ' Both variables are XmlNode, and each serves as the loop element in one of the two detail
        ' loops.
        Dim xn1, xn2 As XmlNode
        Dim count As Integer
        '///////////////////////////////Part A-BS //////////////////////////////////
        text = ""
        ' Each field follows the same pattern: clear text, then look up the node. When the path
        ' matches nothing, SelectSingleNode returns Nothing, and reading InnerText fails. Resume
        ' Next then skips the assignment, so text stays "" and the next ShowTextAligned draws
        ' nothing. Without the reset, the previous field's value would be drawn again. The XPath
        ' adds the strITRForm prefix to every step; with prefix "p:", this one starts
        ' "//p:PARTA_BS/p:FundApply/...".
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "Provisions/" + strITRForm + "OthProvision", nsmgr).InnerText
        ' ALIGN_RIGHT makes x the right edge of the text, so numbers line up. Item amounts end at
        ' x 440, and section totals end at x 550. Rows step down by 15 points, from y 800 to 785
        ' to 770.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 800, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "Provisions/" + strITRForm + "TotProvisions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 785, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "TotCurrLiabilitiesProvision", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 770, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "NetCurrAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 755, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "MiscAdjust/" + strITRForm + "MiscExpndr", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 740, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "MiscAdjust/" + strITRForm + "DefTaxAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 725, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "MiscAdjust/" + strITRForm + "AccumultedLosses", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 710, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "MiscAdjust/" + strITRForm + "TotMiscAdjust", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 690, 0)
        text = ""
        ' The grand total of the application-of-funds block, at the last row of that block (y
        ' 675).
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "TotFundApply", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 675, 0)


        text = ""
        ' The no-books-of-account figures are all totals, right-aligned at x 550 on rows 635, 620,
        ' 605 and 590.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "NoBooksOfAccBS/" + strITRForm + "TotSundryDbtAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 635, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "NoBooksOfAccBS/" + strITRForm + "TotSundryCrdAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 620, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "NoBooksOfAccBS/" + strITRForm + "TotStkInTradAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 605, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "NoBooksOfAccBS/" + strITRForm + "CashBalAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 590, 0)
        text = ""

        '///////////////////////////////Part A-P&L//////////////////////////////////
        '''///////////////////////////////////I.Revenue frm operations////////////////////////////
        text = ""
        ' The profit-and-loss section starts lower on the page, at y 510, with sale of goods and
        ' sale of services as item amounts.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "SaleOfGoods", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 510, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "SaleOfServices", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 495, 0)
        ' The counter restarts at 0 so that the first matching detail element gets row 1.
        count = 0

        ' Every OtherOperatingRevenueDtls element is counted, but only the first two are drawn.
        ' The first goes at y 460 and the second at y 445, and any third or later element is
        ' ignored. With no such elements, the loop body never runs and both rows stay blank.
        For Each xn2 In xmlDoc.SelectNodes("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OtherOperatingRevenueDtls", nsmgr)
            count = count + 1
            If (count = 1) Then

                text = ""
                ' The lookup is relative to the current detail element, with no leading "//", so
                ' it reads that element's own child. The name is left-aligned from x 140, and the
                ' amount is right-aligned at x 440 on the same row.
                text = xn2.SelectSingleNode(strITRForm + "OperatingRevenueName", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, 140, 460, 0)
                text = ""
                text = xn2.SelectSingleNode(strITRForm + "OperatingRevenueAmt", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 460, 0)
            End If
            If (count = 2) Then
                text = ""
                text = xn2.SelectSingleNode(strITRForm + "OperatingRevenueName", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, 140, 445, 0)
                text = ""
                text = xn2.SelectSingleNode(strITRForm + "OperatingRevenueAmt", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 445, 0)
            End If
        Next
        text = ""
        ' The operating revenue total sits in the item column at y 430. Business receipts at x 550
        ' on the next row is the section total.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OperatingRevenueTotAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 430, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "BusinessReceipts", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 415, 0)
        'E(Ii)(a)
        text = ""
        ' The four duty and tax items are drawn at y 380, 365, 350 and 335. Their total,
        ' TotExciseCustomsVAT, follows in the x 550 column at y 320.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "UnionExciseDuty", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 380, 0)
        'E(Ii)(b)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "ServiceTax", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 365, 0)
        'E(Ii)(c)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "VATorSaleTax", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 350, 0)
        'E(Ii)(d)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "OthDutyTaxCess", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 335, 0)
        'E(Ii)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "TotExciseCustomsVAT", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 320, 0)
        text = ""
        ' The total revenue from operations closes part I, right below the tax total.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "TotRevenueFrmOperations", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 305, 0)
        'B-Other Income
        text = ""
        ' Other-income items step down 15 points from y 275. The one exception is a 20-point gap
        ' between y 200 and 180 before ProfitOnOthInv.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OthIncome/" + strITRForm + "RentInc", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 275, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OthIncome/" + strITRForm + "Comissions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 260, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OthIncome/" + strITRForm + "Dividends", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 245, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OthIncome/" + strITRForm + "InterestInc", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 230, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OthIncome/" + strITRForm + "ProfitOnSaleFixedAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 215, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OthIncome/" + strITRForm + "ProfitOnInvChrSTT", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 200, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OthIncome/" + strITRForm + "ProfitOnOthInv", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 180, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OthIncome/" + strITRForm + "ProfitOnCurrFluct", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 165, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OthIncome/" + strITRForm + "ProfitOnAgriIncome", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 150, 0)
        ' This loop uses the same two-row cap as the operating revenue loop. The first
        ' OtherIncDtls goes at y 120 and the second at y 105, with the nature of income
        ' left-aligned from x 120.
        count = 0
        For Each xn1 In xmlDoc.SelectNodes("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OthIncome/" + strITRForm + "OtherIncDtls", nsmgr)
            count = count + 1
            If (count = 1) Then

                text = ""
                text = xn1.SelectSingleNode(strITRForm + "NatureOfIncome", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, 120, 120, 0)
                text = ""
                text = xn1.SelectSingleNode(strITRForm + "Amount", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 120, 0)
            End If
            If (count = 2) Then
                text = ""
                text = xn1.SelectSingleNode(strITRForm + "NatureOfIncome", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, 120, 105, 0)
                text = ""
                text = xn1.SelectSingleNode(strITRForm + "Amount", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 105, 0)
            End If
        Next
        text = ""
        ' Miscellaneous other income takes the row under the detail rows, at y 90. The
        ' TotOthIncome total below it, at x 550 and y 75, is the lowest value on the page.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OthIncome/" + strITRForm + "MiscOthIncome", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 90, 0)
        text = ""
        ' Putting in total OTHER INCOME
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "OthIncome/" + strITRForm + "TotOthIncome", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 75, 0)
        ' Turning the handler off makes errors raised during EndText or closing reach the caller
        ' instead of being skipped silently.
        On Error GoTo 0
        ' EndText must come before the document closes. Closing the document finishes the page and
        ' writes it out through the writer, after which the file stream and the source reader are
        ' released.
        cb.EndText()
        document.Close()
        fs.Close()
        reader.Close()
    End Sub
End Class
