' Fills one page of a PDF form. Figures are read from the XML document with namespace-aware XPath
' queries and drawn as right-aligned text on a new one-page PDF, and the matching page of the
' template PDF is then laid underneath. Data flows from the CreditsToPL and DebitsToPL branches
' under PARTA_PL, through the local nodeText, to fixed positions on the page. The method reads
' form-level state and leaves newFile and fontSize set to this page's values after it returns.
' Nothing is returned; the result is the file written to disk.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes page 6 of the return. Before calling it, oldFile, fileStr, bf, xmlDoc, nsmgr and
    ''' strITRForm must all be set. Coordinates are PDF points from the bottom-left corner. Rows
    ''' step down by 15 points; for example, 800, 785 and 770 are three consecutive lines. With
    ''' ALIGN_RIGHT, x is where the text ends. Item figures end at x 440 and section totals end at
    ''' x 550.
    ''' </summary>
    Public Sub LoadPage6()
        Dim document As iTextSharp.text.Document
        Dim reader As iTextSharp.text.pdf.PdfReader
        Dim writer As iTextSharp.text.pdf.PdfWriter
        Dim fileStream As System.IO.FileStream
        Dim pdfpage As iTextSharp.text.pdf.PdfImportedPage
        Dim contentByte As iTextSharp.text.pdf.PdfContentByte
        ' nodeText carries one field at a time from the XML to the page. It is reused for every
        ' field, which is why it is cleared between reads below.
        Dim nodeText As String
        ' The output name is the fileStr prefix with "6.pdf" appended, so this page goes to its
        ' own file. newFile is a form member rather than a local, so the name can still be read
        ' after the call.
        newFile = fileStr + "6.pdf"
        ' fontSize is also a form member. It is set here before SetFontAndSize reads it, so every
        ' figure on this page is drawn at 10 points whatever other code left in it.
        fontSize = 10
        ' The template PDF is opened from oldFile. It supplies both the page size and the
        ' background page.
        reader = New iTextSharp.text.pdf.PdfReader(oldFile)
        ' The size, including rotation, is taken from the template's first page, not page 6, and
        ' becomes the size of the output page.
        Dim pageSize As iTextSharp.text.Rectangle = reader.GetPageSizeWithRotation(1)
        document = New iTextSharp.text.Document(pageSize)
        ' FileMode.Create makes a new file or truncates an existing one of the same name, so
        ' running the method again replaces the previous output.
        fileStream = New System.IO.FileStream(newFile, System.IO.FileMode.Create, System.IO.FileAccess.Write)
        ' GetInstance ties the writer to both the document and the stream. It has to run before
        ' document.Open so that the writer receives the page content.
        writer = iTextSharp.text.pdf.PdfWriter.GetInstance(document, fileStream)
        ' Opening the document starts its first page, which all the text and the template are
        ' drawn onto.
        document.Open()
        ' DirectContent is the layer drawn above the page content, which is why the figures stay
        ' visible over the template added to DirectContentUnder at the end.
        contentByte = writer.DirectContent
        contentByte.SetColorFill(iTextSharp.text.BaseColor.BLACK)
        ' The fill colour and the font bf at fontSize apply to every string shown in the text
        ' block that follows. Nothing changes them later, so all figures share one style.
        contentByte.SetFontAndSize(bf, fontSize)
        ' All ShowTextAligned calls must fall between this BeginText and the EndText that comes
        ' after normal error handling is restored.
        contentByte.BeginText()
        ' Any failing statement is skipped and execution continues with the next one. A missing
        ' XML node makes SelectSingleNode return Nothing, so reading InnerText fails, the
        ' assignment is skipped and that field is left unprinted rather than stopping the page.
        ' Errors opening the template or output file reach the caller.
        On Error Resume Next
        ' Each query starts with // so that the PARTA_PL element is found at any depth, and
        ' strITRForm is prefixed to every step. nsmgr is what SelectSingleNode uses to resolve
        ' that prefix, and if several elements match, the first in document order is used. Raw
        ' material is the first of three item lines at x 440, on rows 800, 785 and 770.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "ClosingStockDtls/" + strITRForm + "RawMaterial", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 800, 0)
        ' Clearing nodeText is what makes a missing node print as blank. If the next read fails,
        ' its assignment is skipped, and without this reset the previous figure would be drawn
        ' again on the next row.
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "ClosingStockDtls/" + strITRForm + "WorkInProgress", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 785, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "ClosingStockDtls/" + strITRForm + "FinishedGoods", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 770, 0)
        nodeText = ""
        ' ClosingStock is the total for the three lines above, so it ends at x 550 on the next
        ' row, 755.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "ClosingStockDtls/" + strITRForm + "ClosingStock", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 755, 0)
        nodeText = ""
        ' TotCreditsToPL sits one level higher, directly under CreditsToPL rather than inside
        ' ClosingStockDtls.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "CreditsToPL/" + strITRForm + "TotCreditsToPL", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 740, 0)
        nodeText = ""
        ' Rows jump from 740 to 710 here, 30 points, so one template line between the credit total
        ' and the opening stock items gets no figure.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "OpeningStockDtls/" + strITRForm + "RawMaterial", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 710, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "OpeningStockDtls/" + strITRForm + "WorkInProgress", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 695, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "OpeningStockDtls/" + strITRForm + "FinishedGoods", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 680, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "OpeningStockDtls/" + strITRForm + "OpeningStock", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 665, 0)
        nodeText = ""
        ' Purchases has no sub-items, so its single figure goes straight to the total column at x
        ' 550.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "Purchases", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 650, 0)
        nodeText = ""
        ' Another 30-point jump, from 650 to 620, skips one line before the seven duty and tax
        ' items. These run from 620 down to 530 at x 440, with their total at 515.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "DutyTaxPay/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "CustomDuty", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 620, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "DutyTaxPay/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "CounterVailDuty", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 605, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "DutyTaxPay/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "SplAddDuty", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 590, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "DutyTaxPay/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "UnionExciseDuty", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 575, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "DutyTaxPay/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "ServiceTax", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 560, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "DutyTaxPay/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "VATorSaleTax", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 545, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "DutyTaxPay/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "OthDutyTaxCess", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 530, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "DutyTaxPay/" + strITRForm + "ExciseCustomsVAT/" + strITRForm + "TotExciseCustomsVAT", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 515, 0)
        nodeText = ""
        ' Freight through RepairMach are single-figure lines directly under DebitPlAcnt, each at x
        ' 550, on rows 500 down to 425.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "Freight", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 500, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "ConsumptionOfStores", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 485, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "PowerFuel", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 470, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "RentExpdr", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 455, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "RepairsBldg", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 440, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "RepairMach", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 425, 0)
        nodeText = ""
        ' Employee compensation items start after another 30-point jump, from 425 to 395, and run
        ' for ten rows at x 440 down to 260.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "SalsWages", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 395, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "Bonus", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 380, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "MedExpReimb", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 365, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "LeaveEncash", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 350, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "LeaveTravelBenft", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 335, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "ContToSuperAnnFund", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 320, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "ContToPF", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 305, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "ContToGratFund", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 290, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "ContToOthFund", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 275, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "OthEmpBenftExpdr", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 260, 0)
        nodeText = ""
        ' The total drops 20 points rather than 15, from 260 to 240.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "TotEmployeeComp", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 240, 0)
        nodeText = ""
        ' AnyCompPaidToNonRes is a flag rather than a figure, so it is never printed as text. It
        ' only decides where a "---" mark goes.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "AnyCompPaidToNonRes", nsmgr).InnerText
        ' For "Y" the mark ends at x 385 and for "N" it ends at x 400, both on row 210. Any other
        ' value, including the empty string left when the node is missing, draws no mark.
        If nodeText = "Y" Then
            contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, "---", 385, 210, 0)
        End If
        If nodeText = "N" Then
            contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, "---", 400, 210, 0)
        End If
        ' This reset matters more than the others, because nodeText still holds "Y" or "N". If the
        ' next read failed, that letter would otherwise be drawn as the amount on row 200.
        nodeText = ""
        ' The amount sits 10 points below the flag row, at 200, ending in the item column at x
        ' 440.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "EmployeeComp/" + strITRForm + "AmtPaidToNonRes", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 200, 0)
        nodeText = ""
        ' Four insurance items run from 170 to 125 at x 440 after a 30-point jump, with their
        ' total 20 points lower at 105 in the x 550 column.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "Insurances/" + strITRForm + "MedInsur", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 170, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "Insurances/" + strITRForm + "LifeInsur", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 155, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "Insurances/" + strITRForm + "KeyManInsur", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 140, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "Insurances/" + strITRForm + "OthInsur", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 440, 125, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "Insurances/" + strITRForm + "TotInsurances", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 105, 0)
        nodeText = ""
        ' The last three lines, staff welfare, entertainment and hospitality, are single figures
        ' at x 550 on rows 90, 75 and 60.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "StaffWelfareExp", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 90, 0)
        nodeText = ""
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "Entertainment", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 75, 0)
        nodeText = ""
        ' Hospitality is the final read, so nodeText is not cleared after it.
        nodeText = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_PL/" + strITRForm + "DebitsToPL/" + strITRForm + "DebitPlAcnt/" + strITRForm + "Hospitality", nsmgr).InnerText
        contentByte.ShowTextAligned(iTextSharp.text.pdf.PdfContentByte.ALIGN_RIGHT, nodeText, 550, 60, 0)
        ' On Error GoTo 0 restores normal error handling. From here on, any failure in ending the
        ' text, importing the page or closing files is raised to the caller.
        On Error GoTo 0
        ' EndText closes the text object opened by BeginText, and it comes before the template is
        ' added to the under layer.
        contentByte.EndText()
        ' The template page is added after the text but under it, so the figures lie on top of it.
        pdfpage = writer.GetImportedPage(reader, 6)
        ' AddTemplate at offset 0, 0 puts the template's lower-left corner on the page's
        ' lower-left corner. The coordinates used above therefore line up with the form only when
        ' page 6 has the same size as the page 1 size chosen for the document.
        writer.DirectContentUnder.AddTemplate(pdfpage, 0, 0)
        ' Closing the document writes the page and the rest of the PDF to the stream, so it must
        ' come before the stream is closed.
        document.Close()
        fileStream.Close()
        ' The reader stays open until after document.Close because the imported page's content is
        ' copied from it while the writer finishes the file.
        reader.Close()
    End Sub
End Class
