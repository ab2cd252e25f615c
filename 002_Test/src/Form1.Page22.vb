' Stamps values from the loaded XML document onto page 22 of a template PDF and saves the result
' as a new one-page PDF. LoadPage22 opens the template named by oldFile and draws its page 22 as
' the background. It then reads each value with an XPath query and writes it right-aligned at
' fixed page coordinates: first the ScheduleOS block at 10 points, then the ScheduleCYLA and
' ScheduleBFLA grids at 7 points. It uses Form1 state that must be set before the call: fileStr,
' oldFile, bf, xmlDoc, nsmgr and strITRForm. It overwrites the shared fields newFile and fontSize.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "PDF page22"
    ''' <summary>
    ''' Builds the page in one pass: open the template, import page 22, open a text object, draw
    ''' every field, then close the text object, the document, the output stream and the reader in
    ''' that order. Errors before the text object opens, such as a missing template, a template with
    ''' fewer than 22 pages or a locked output file, are raised to the caller. Errors while fields
    ''' are drawn are suppressed.
    ''' </summary>
    Sub LoadPage22()
        ' The output name is the shared prefix with "22.pdf" appended. For example, a fileStr of
        ' "out\ITR" gives "out\ITR22.pdf". Because newFile is a shared field, it holds this page's
        ' path once the routine has run.
        newFile = fileStr + "22.pdf"

        ' fontSize is a shared field, so this assignment and the later change to 7 are left for
        ' whatever code runs next. The value 10 applies to the ScheduleOS block, which is drawn
        ' before the switch.
        fontSize = 10
        ' The reader stays open until the last line. The imported page's content is copied from it
        ' when the document is closed.
        Dim reader As New PdfReader(oldFile)
        ' The new page takes the size and rotation of template page 1, not page 22. Page 22 is
        ' then drawn onto a page of that size.
        Dim size As iTextSharp.text.Rectangle = reader.GetPageSizeWithRotation(1)
        Dim pdfDoc As New Document(size)

        ' FileMode.Create replaces any existing file at newFile. A failure here occurs before On
        ' Error Resume Next, so it propagates to the caller.
        Dim pfs2 As New FileStream(newFile, FileMode.Create, FileAccess.Write)

        ' The writer must be bound to the document and stream before Open. Otherwise DirectContent
        ' has no page to draw on.
        Dim writer As PdfWriter = PdfWriter.GetInstance(pdfDoc, pfs2)

        pdfDoc.Open()
        ' DirectContent draws above the page's normal content. Combined with the order of calls
        ' below, this puts the text on top of the imported template.
        Dim cb As PdfContentByte = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        ' bf is a shared BaseFont and must already be created. Selecting the font before BeginText
        ' means the first ShowTextAligned calls use 10-point text.
        cb.SetFontAndSize(bf, fontSize)

        ' Page numbers here are 1-based, so this takes the template's twenty-second page. A
        ' template with fewer pages makes this call fail before error suppression starts.
        Dim newPage As PdfImportedPage = writer.GetImportedPage(reader, 22)

        ' Draws the imported page unscaled with its lower-left corner at the origin. It must be
        ' placed before the text so the values print over the form and not under it.
        cb.AddTemplate(newPage, 0, 0)
        ' Every ShowTextAligned call below must lie between this BeginText and the EndText near
        ' the end. Font changes made inside the text object apply to the text that follows them.
        cb.BeginText()
        ' Until EndText any statement that raises an error is skipped and the routine goes on to
        ' the next line, so a missing XML element gives a blank field rather than an exception.
        On Error Resume Next

        ' Each query starts with "//", so the first match anywhere in the document is used.
        ' strITRForm is prepended to every step and nsmgr is passed to resolve the prefixes, so
        ' the two must agree. If this first lookup fails, genString stays Nothing and not "" like
        ' the later fields. Coordinates are PDF points measured from the bottom-left corner. x 570
        ' is the right edge of the text and y 795 is its baseline, and the final 0 means no
        ' rotation.
        Dim genString As String = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "IncChargblSplRateOS/" & strITRForm & "WinningFrmLotteries", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 795, 0)

        ' The reset to "" matters because a failed lookup leaves the variable unchanged. For
        ' example, if SecXIIOth is absent and this reset were removed, the lottery value drawn at
        ' y 780 would be repeated at y 795. The same pattern guards every field below.
        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "IncChargblSplRateOS/" & strITRForm & "SecXIIOth", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 780, 0)

        genString = ""

        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "IncChargblSplRateOS/" & strITRForm & "TotalOSGrossChargblSplRate", nsmgr).InnerText
        ' The three special-rate values are stacked 15 points apart, at 795, 780 and 765, in the x
        ' 570 column.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 765, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "Deductions/" & strITRForm & "Expenses", nsmgr).InnerText
        ' The deduction items are right-aligned at x 460, an inner column to the left of the x 570
        ' column used for the surrounding amounts.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 460, 730, 0)

        genString = ""

        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "Deductions/" & strITRForm & "Depreciation", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 460, 715, 0)

        genString = ""

        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "Deductions/" & strITRForm & "TotDeductions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 460, 700, 0)

        genString = ""

        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "BalanceNoRaceHorse", nsmgr).InnerText
        ' The balance returns to the x 570 column, 15 points below TotDeductions.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 685, 0)

        genString = ""
        ' This element sits directly under ScheduleOS, outside IncOthThanOwnRaceHorse, which is
        ' why its path is one step shorter than the rows above.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "TotOthSrcNoRaceHorse", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 660, 0)


        genString = ""
        ' The IncFromOwnHorse rows use a 10-point gap (630, then 620) instead of the 15-point gap
        ' used elsewhere on this page. Moving one of them needs matching changes to its
        ' neighbours.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncFromOwnHorse/" & strITRForm & "Receipts", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 460, 630, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncFromOwnHorse/" & strITRForm & "DeductSec57", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 460, 620, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncFromOwnHorse/" & strITRForm & "BalanceOwnRaceHorse", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 605, 0)

        genString = ""
        ' IncChargeableFrmOthSrc is the last field drawn at 10 points.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncChargeableFrmOthSrc", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 590, 0)

        fontSize = 7
        ' From here on, every field is drawn at 7 points. Setting the font again is needed because
        ' changing fontSize alone does not affect the content stream.
        cb.SetFontAndSize(bf, fontSize)

        genString = ""
        ' This starts the ScheduleCYLA grid. Each head is a row, and its five values go to fixed
        ' columns at x 290, 360, 430, 520 and 570. A row has a single y value shared by all five
        ' calls, starting at 455 and moving down.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "HP/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrUnderThatHead", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 290, 455, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "HP/" & strITRForm & "IncCYLA/" & strITRForm & "HPlossCurYrSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 455, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "HP/" & strITRForm & "IncCYLA/" & strITRForm & "BusLossSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 455, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "HP/" & strITRForm & "IncCYLA/" & strITRForm & "OthSrcLossNoRaceHorseSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 455, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "HP/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrAfterSetOff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 455, 0)

        genString = ""
        ' The BusProfExclSpecProf row sits 20 points below the HP row. The vertical gaps vary from
        ' row to row (20, 25, 15, 20, 15, 20, 15, 15, 30), so each row's y is set by hand.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "BusProfExclSpecProf/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrUnderThatHead", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 290, 435, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "BusProfExclSpecProf/" & strITRForm & "IncCYLA/" & strITRForm & "HPlossCurYrSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 435, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "BusProfExclSpecProf/" & strITRForm & "IncCYLA/" & strITRForm & "BusLossSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 435, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "BusProfExclSpecProf/" & strITRForm & "IncCYLA/" & strITRForm & "OthSrcLossNoRaceHorseSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 435, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "BusProfExclSpecProf/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrAfterSetOff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 435, 0)

        genString = ""
        ' The SpeculationIncome row uses the same five columns at y 410.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "SpeculationIncome/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrUnderThatHead", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 290, 410, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "SpeculationIncome/" & strITRForm & "IncCYLA/" & strITRForm & "HPlossCurYrSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 410, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "SpeculationIncome/" & strITRForm & "IncCYLA/" & strITRForm & "BusLossSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 410, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "SpeculationIncome/" & strITRForm & "IncCYLA/" & strITRForm & "OthSrcLossNoRaceHorseSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 410, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "SpeculationIncome/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrAfterSetOff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 410, 0)

        genString = ""
        ' The SpecifiedBusIncome row is at y 395, 15 points below the SpeculationIncome row.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "SpecifiedBusIncome/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrUnderThatHead", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 290, 395, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "SpecifiedBusIncome/" & strITRForm & "IncCYLA/" & strITRForm & "HPlossCurYrSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 395, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "SpecifiedBusIncome/" & strITRForm & "IncCYLA/" & strITRForm & "BusLossSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 395, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "SpecifiedBusIncome/" & strITRForm & "IncCYLA/" & strITRForm & "OthSrcLossNoRaceHorseSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 395, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "SpecifiedBusIncome/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrAfterSetOff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 395, 0)

        genString = ""
        ' The capital gains rows follow: STCG15Per at 375, STCG30Per at 360, STCGAppRate at 340,
        ' LTCG10Per at 320 and LTCG20Per at 305.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCG15Per/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrUnderThatHead", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 290, 375, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCG15Per/" & strITRForm & "IncCYLA/" & strITRForm & "HPlossCurYrSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 375, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCG15Per/" & strITRForm & "IncCYLA/" & strITRForm & "BusLossSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 375, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCG15Per/" & strITRForm & "IncCYLA/" & strITRForm & "OthSrcLossNoRaceHorseSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 375, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCG15Per/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrAfterSetOff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 375, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCG30Per/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrUnderThatHead", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 290, 360, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCG30Per/" & strITRForm & "IncCYLA/" & strITRForm & "HPlossCurYrSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 360, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCG30Per/" & strITRForm & "IncCYLA/" & strITRForm & "BusLossSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 360, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCG30Per/" & strITRForm & "IncCYLA/" & strITRForm & "OthSrcLossNoRaceHorseSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 360, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCG30Per/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrAfterSetOff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 360, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCGAppRate/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrUnderThatHead", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 290, 340, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCGAppRate/" & strITRForm & "IncCYLA/" & strITRForm & "HPlossCurYrSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 340, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCGAppRate/" & strITRForm & "IncCYLA/" & strITRForm & "BusLossSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 340, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCGAppRate/" & strITRForm & "IncCYLA/" & strITRForm & "OthSrcLossNoRaceHorseSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 340, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "STCGAppRate/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrAfterSetOff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 340, 0)

        genString = ""
        ' This row has no blank lines between its steps but follows the same reset, look up and
        ' draw sequence as the others.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "LTCG10Per/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrUnderThatHead", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 290, 320, 0)
        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "LTCG10Per/" & strITRForm & "IncCYLA/" & strITRForm & "HPlossCurYrSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 320, 0)
        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "LTCG10Per/" & strITRForm & "IncCYLA/" & strITRForm & "BusLossSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 320, 0)
        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "LTCG10Per/" & strITRForm & "IncCYLA/" & strITRForm & "OthSrcLossNoRaceHorseSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 320, 0)
        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "LTCG10Per/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrAfterSetOff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 320, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "LTCG20Per/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrUnderThatHead", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 290, 305, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "LTCG20Per/" & strITRForm & "IncCYLA/" & strITRForm & "HPlossCurYrSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 305, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "LTCG20Per/" & strITRForm & "IncCYLA/" & strITRForm & "BusLossSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 305, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "LTCG20Per/" & strITRForm & "IncCYLA/" & strITRForm & "OthSrcLossNoRaceHorseSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 305, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "LTCG20Per/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrAfterSetOff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 305, 0)

        genString = ""
        ' The OthSrcExclRaceHorseLottery row is at y 290, 15 points below LTCG20Per.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "OthSrcExclRaceHorseLottery/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrUnderThatHead", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 290, 290, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "OthSrcExclRaceHorseLottery/" & strITRForm & "IncCYLA/" & strITRForm & "HPlossCurYrSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 290, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "OthSrcExclRaceHorseLottery/" & strITRForm & "IncCYLA/" & strITRForm & "BusLossSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 290, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "OthSrcExclRaceHorseLottery/" & strITRForm & "IncCYLA/" & strITRForm & "OthSrcLossNoRaceHorseSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 290, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "OthSrcExclRaceHorseLottery/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrAfterSetOff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 290, 0)

        genString = ""
        ' The ProfitFrmRaceHorse row is at y 260, a 30-point gap from the previous row.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "ProfitFrmRaceHorse/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrUnderThatHead", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 290, 260, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "ProfitFrmRaceHorse/" & strITRForm & "IncCYLA/" & strITRForm & "HPlossCurYrSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 260, 0)
        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "ProfitFrmRaceHorse/" & strITRForm & "IncCYLA/" & strITRForm & "BusLossSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 260, 0)
        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "ProfitFrmRaceHorse/" & strITRForm & "IncCYLA/" & strITRForm & "OthSrcLossNoRaceHorseSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 260, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "ProfitFrmRaceHorse/" & strITRForm & "IncCYLA/" & strITRForm & "IncOfCurYrAfterSetOff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 260, 0)

        ' The total row reads its children from one node. If rowNode is Nothing, each .Item call
        ' fails and is skipped, and the reset "" is drawn instead.
        Dim rowNode As XmlNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "TotalLossSetOff", nsmgr)
        genString = ""
        ' XmlNode.Item(name) looks up a child element by its name as written, prefix included, and
        ' does not use nsmgr. This lookup works only if strITRForm matches the prefix actually
        ' used in the document. The total row fills only the three middle columns (360, 430 and
        ' 520) at y 240.
        genString = rowNode.Item(strITRForm & "TotHPlossCurYrSetoff").InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 240, 0)


        genString = ""
        genString = rowNode.Item(strITRForm & "TotBusLossSetoff").InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 240, 0)


        genString = ""
        genString = rowNode.Item(strITRForm & "TotOthSrcLossNoRaceHorseSetoff").InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 240, 0)

        ' Reassigning rowNode points the next three lookups at LossRemAftSetOff. If this node is
        ' missing, rowNode becomes Nothing and all three fields draw "". Their values are drawn in
        ' the same three columns at y 225.
        rowNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "LossRemAftSetOff", nsmgr)
        genString = ""
        genString = rowNode.Item(strITRForm & "BalHPlossCurYrAftSetoff").InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 225, 0)


        genString = ""
        genString = rowNode.Item(strITRForm & "BalBusLossAftSetoff").InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 225, 0)


        genString = ""
        genString = rowNode.Item(strITRForm & "BalOthSrcLossNoRaceHorseAftSetoff").InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 225, 0)

        ' TotalCurYr is drawn at y 475, above the first ScheduleCYLA head row at 455, even though
        ' it is drawn last. Placement depends only on the coordinates, not on the order of the
        ' calls.
        rowNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCYLA/" & strITRForm & "TotalCurYr", nsmgr)
        genString = ""
        genString = rowNode.Item(strITRForm & "TotHPlossCurYr").InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 360, 475, 0)

        genString = ""
        genString = rowNode.Item(strITRForm & "TotBusLoss").InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 430, 475, 0)

        genString = ""
        genString = rowNode.Item(strITRForm & "TotOthSrcLossNoRaceHorse").InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 520, 475, 0)

        genString = ""
        ' This starts the ScheduleBFLA grid. It uses its own columns at x 280, 370, 440, 510 and
        ' 570, so its values do not line up with the ScheduleCYLA columns above. Rows are at y
        ' 130, 110, 85 and 65.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "HP/" & strITRForm & "IncBFLA/" & strITRForm & "IncOfCurYrUndHeadFromCYLA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 280, 130, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "HP/" & strITRForm & "IncBFLA/" & strITRForm & "BFlossPrevYrUndSameHeadSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 370, 130, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "HP/" & strITRForm & "IncBFLA/" & strITRForm & "BFUnabsorbedDeprSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 440, 130, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "HP/" & strITRForm & "IncBFLA/" & strITRForm & "BFAllUs35Cl4Setoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 510, 130, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "HP/" & strITRForm & "IncBFLA/" & strITRForm & "IncOfCurYrAfterSetOffBFLosses", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 130, 0)

        genString = ""
        ' The BusProfExclSpecProf row is at y 110, 20 points below HP.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "BusProfExclSpecProf/" & strITRForm & "IncBFLA/" & strITRForm & "IncOfCurYrUndHeadFromCYLA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 280, 110, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "BusProfExclSpecProf/" & strITRForm & "IncBFLA/" & strITRForm & "BFlossPrevYrUndSameHeadSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 370, 110, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "BusProfExclSpecProf/" & strITRForm & "IncBFLA/" & strITRForm & "BFUnabsorbedDeprSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 440, 110, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "BusProfExclSpecProf/" & strITRForm & "IncBFLA/" & strITRForm & "BFAllUs35Cl4Setoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 510, 110, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "BusProfExclSpecProf/" & strITRForm & "IncBFLA/" & strITRForm & "IncOfCurYrAfterSetOffBFLosses", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 110, 0)

        genString = ""
        ' The SpeculationIncome row is at y 85, 25 points below the previous row.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "SpeculationIncome/" & strITRForm & "IncBFLA/" & strITRForm & "IncOfCurYrUndHeadFromCYLA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 280, 85, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "SpeculationIncome/" & strITRForm & "IncBFLA/" & strITRForm & "BFlossPrevYrUndSameHeadSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 370, 85, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "SpeculationIncome/" & strITRForm & "IncBFLA/" & strITRForm & "BFUnabsorbedDeprSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 440, 85, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "SpeculationIncome/" & strITRForm & "IncBFLA/" & strITRForm & "BFAllUs35Cl4Setoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 510, 85, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "SpeculationIncome/" & strITRForm & "IncBFLA/" & strITRForm & "IncOfCurYrAfterSetOffBFLosses", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 85, 0)


        genString = ""
        ' The SpecifiedBusIncome row is at y 65, the lowest text on the page.
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "SpecifiedBusIncome/" & strITRForm & "IncBFLA/" & strITRForm & "IncOfCurYrUndHeadFromCYLA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 280, 65, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "SpecifiedBusIncome/" & strITRForm & "IncBFLA/" & strITRForm & "BFlossPrevYrUndSameHeadSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 370, 65, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "SpecifiedBusIncome/" & strITRForm & "IncBFLA/" & strITRForm & "BFUnabsorbedDeprSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 440, 65, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "SpecifiedBusIncome/" & strITRForm & "IncBFLA/" & strITRForm & "BFAllUs35Cl4Setoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 510, 65, 0)

        genString = ""
        genString = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" & strITRForm & "SpecifiedBusIncome/" & strITRForm & "IncBFLA/" & strITRForm & "IncOfCurYrAfterSetOffBFLosses", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, genString, 570, 65, 0)

        genString = ""

        ' This restores normal error handling before the closing calls. A failure while finishing
        ' the text object or writing the file then reaches the caller instead of being skipped.
        On Error GoTo 0
        ' This closes the text object opened by BeginText. It must come before the document is
        ' closed.
        cb.EndText()
        ' Closing the document finishes the page and writes the PDF through the writer into pfs2.
        ' It has to run before the stream is closed, or the output file is left incomplete.
        pdfDoc.Close()
        pfs2.Close()
        ' The reader is closed last because the imported template page is read from it while the
        ' document is being closed.
        reader.Close()

    End Sub
#End Region

End Class
