Imports System.IO
Imports iTextSharp.text.pdf
Imports System.text
Imports System.Xml
Imports System.Xml.XPath
Imports System.Data.OleDb
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    '******************************** Load Page 21***************************
    Public Sub LoadPage21()
        ' The name ends in the page number, so this page writes its own "21.pdf" next to the other
        ' page files built from the same fileStr, and each page lands in a separate PDF.
        newFile = fileStr + "21.pdf"
        ' fontSize is a shared field, so it is set again here before SetFontAndSize reads it
        ' below.
        fontSize = 10
        ' The reader has to stay open until after document.Close, because the imported page's
        ' content is copied from it when the document is written out.
        Dim reader As New PdfReader(oldFile)
        'size of the new PDF will be the same as the page 1 of the template
        Dim Rectangle As iTextSharp.text.Rectangle = reader.GetPageSizeWithRotation(1)
        ' Page 21 is stamped at the origin of a page sized from page 1, so it fills the page
        ' exactly only when both template pages share a size.
        Dim document As New iTextSharp.text.Document(Rectangle)
        ' FileMode.Create truncates any existing file at newFile, so running this page again
        ' replaces its previous output.
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        ' GetInstance binds the writer to the document and the stream, and it has to run before
        ' document.Open so the writer receives the page.
        Dim Writer As iTextSharp.text.pdf.PdfWriter = PdfWriter.GetInstance(document, fs)
        ' The document must be open before DirectContent is drawn on, because the first page only
        ' exists after Open.
        document.Open()
        ' DirectContent draws at absolute positions on the current page, outside any paragraph
        ' flow, which is why every figure below carries its own x and y.
        Dim cb As PdfContentByte = Writer.DirectContent
        ' The fill colour is what text is painted with, so this makes every figure drawn below
        ' black.
        cb.SetColorFill(iTextSharp.text.BaseColor.BLACK)
        ' This font state carries into the BeginText block below, so bf must already be loaded
        ' before this runs.
        cb.SetFontAndSize(bf, fontSize)
        ' The imported page is a reusable template object; declaring it here keeps it available
        ' for AddTemplate after GetImportedPage fills it.
        Dim page As PdfImportedPage
        ' Only page 21 of the template is copied, so the output file holds this one page.
        page = Writer.GetImportedPage(reader, 21)
        ' The template page is drawn first, at the origin, so every figure below is painted over
        ' it. Coordinates are PDF points measured from the bottom-left corner.
        cb.AddTemplate(page, 0, 0)

        ' Every ShowTextAligned call below must sit between this BeginText and the EndText near
        ' the end, with the font set before it.
        cb.BeginText()
        ' With Resume Next, a missing XML node makes .InnerText throw and skips the assignment, so
        ' str keeps its old value. The str = "" lines before each read stop one field's text from
        ' being drawn again in the next field's cell.
        On Error Resume Next
        ' no is a Double used as a plain counter; as a VB local it starts at 0, which the first
        ' claim loop relies on.
        Dim no As Double
        ' x is rewritten before each use and only drives drawing in the accrual grid loop, where
        ' it steps across columns.
        Dim x As Double
        ' y holds the current row height in the accrual grid and moves down by 20 for each row.
        Dim y As Double
        Dim ynode As XmlNode
        ' xnode is reused throughout: as the loop variable for claims, as the current CurrYrLosses
        ' group, and as the loop variable for accruals and other-source entries.
        Dim xnode As XmlNode
        Dim str As String
        ' The path has ExemptionOrDednUs54 directly under LongTermCapGain, so it picks the overall
        ' total and not the exemption blocks nested inside each sale group.
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "LongTermCapGain/" & strITRForm & "ExemptionOrDednUs54/" & strITRForm & "ExemptionGrandTotal", nsmgr).InnerText
        ' ALIGN_RIGHT makes x the right edge of the text, so amounts sharing an x line up on their
        ' last digit.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 560, 800, 0)
        str = ""
        'Total Capital
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "LongTermCapGain/" & strITRForm & "TotalLTCG", nsmgr).InnerText
        ' TotalLTCG and the next figure share x 560 with the exemption total, stacking at 800, 780
        ' and 765.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 560, 780, 0)
        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "LongTermCapGain/" & strITRForm & "IncChargeableHeadCapGain", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 560, 765, 0)
        str = ""
        'DeducClaimInfo
        For Each xnode In xmlDoc.SelectNodes("//" & strITRForm & "ScheduleCG/" & strITRForm & "DeducClaimInfo/" & strITRForm & "DeducClaimDtls", nsmgr)

            x = 120
            no = no + 1
            ' Stopping at the first node leaves xnode on the first DeducClaimDtls entry. With no
            ' entries the loop never runs, no stays 0 and the block below is skipped.
            If no = 1 Then
                Exit For
            End If


        Next
        If no = 1 Then

            str = ""
            ' These paths have no leading "//", so they are evaluated from xnode's own children
            ' and read only the selected claim's fields.
            str = xnode.SelectSingleNode(strITRForm & "DeductedSecCode", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 150, 720, 0)
            str = ""
            str = xnode.SelectSingleNode(strITRForm & "AmtDeducted", nsmgr).InnerText
            ' In the first claim the amount column runs down 723, 710, 695 and 680; the second
            ' claim's cells sit 60, 60, 55 and 55 points lower.
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 723, 0)
            str = ""
            str = xnode.SelectSingleNode(strITRForm & "CostofAsset", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 710, 0)
            str = ""
            ' CDate parses with the current culture, and the output is always day/month/year. If
            ' parsing fails, the cleared str leaves this cell blank.
            str = Format(CDate(xnode.SelectSingleNode(strITRForm & "DateofAcquist", nsmgr).InnerText), "dd/MM/yyyy")
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 695, 0)
            str = ""
            str = xnode.SelectSingleNode(strITRForm & "AmtDeposited", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 680, 0)
            str = ""

        End If
        ' Resetting the count lets the loop stop on the second claim. With only one claim it ends
        ' at no = 1, and the second row stays empty. Claims past the second are not drawn.
        no = 0
        For Each xnode In xmlDoc.SelectNodes("//" & strITRForm & "ScheduleCG/" & strITRForm & "DeducClaimInfo/" & strITRForm & "DeducClaimDtls", nsmgr)

            no = no + 1
            ' Exiting here leaves xnode on the second claim entry, which the block below reads.
            If no = 2 Then
                Exit For
            End If

        Next

        If no = 2 Then
            str = ""
            str = xnode.SelectSingleNode(strITRForm & "DeductedSecCode", nsmgr).InnerText
            ' The second claim row sits 60 points below the first, moving from 720 to 660.
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 150, 660, 0)
            str = ""
            str = xnode.SelectSingleNode(strITRForm & "AmtDeducted", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 663, 0)
            str = ""
            str = xnode.SelectSingleNode(strITRForm & "CostofAsset", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 650, 0)
            str = ""
            str = Format(CDate(xnode.SelectSingleNode(strITRForm & "DateofAcquist", nsmgr).InnerText), "dd/MM/yyyy")
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 640, 0)
            str = ""
            str = xnode.SelectSingleNode(strITRForm & "AmtDeposited", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 625, 0)
            str = ""
        End If
        ' The claim total is drawn whether or not any claim rows were printed above it.
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "DeducClaimInfo/" & strITRForm & "TotDeductClaim", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 613, 0)
        str = ""

        'CurrYrLoss
        xnode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "CurrYrLosses/" & strITRForm & "InLossSetOff", nsmgr)

        ' If InLossSetOff is missing, xnode is Nothing, every read in this row throws and is
        ' skipped, and the row stays blank. The columns are 238 income, 280, 310 and 365
        ' short-term, 415 and 480 long-term, and 570 gain.
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff15Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 280, 500, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff30Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 310, 500, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoffAppRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 365, 500, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "LtclSetOff10Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 415, 500, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "LtclSetOff20Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 480, 500, 0)


        ' Assigning straight from SelectSingleNode replaces xnode with Nothing when a group is
        ' missing, so its row cannot fall back to the previous group's values. Each In row leaves
        ' out the column matching its own rate, so this row has no 280 cell.
        xnode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "CurrYrLosses/" & strITRForm & "InStcg15Per", nsmgr)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "CurrYearIncome", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 238, 480, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff30Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 310, 480, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoffAppRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 365, 480, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "CurrYrCapGain", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 570, 480, 0)

        ' This row at y 465 leaves out the 310 column, and the InStcgAppRate row below leaves out
        ' 365.
        xnode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "CurrYrLosses/" & strITRForm & "InStcg30Per", nsmgr)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "CurrYearIncome", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 238, 465, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff15Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 280, 465, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoffAppRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 365, 465, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "CurrYrCapGain", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 570, 465, 0)

        xnode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "CurrYrLosses/" & strITRForm & "InStcgAppRate", nsmgr)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "CurrYearIncome", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 238, 450, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff15Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 280, 450, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff30Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 310, 450, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "CurrYrCapGain", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 570, 450, 0)

        ' The long-term rows at 430 and 415 each leave out their own rate column: 415 for the 10
        ' per cent row and 480 for the 20 per cent row.
        xnode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "CurrYrLosses/" & strITRForm & "InLtcg10Per", nsmgr)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "CurrYearIncome", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 238, 430, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff15Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 280, 430, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff30Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 310, 430, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoffAppRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 365, 430, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "LtclSetOff20Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 480, 430, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "CurrYrCapGain", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 570, 430, 0)

        xnode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "CurrYrLosses/" & strITRForm & "InLtcg20Per", nsmgr)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "CurrYearIncome", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 238, 415, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff15Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 280, 415, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff30Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 310, 415, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoffAppRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 365, 415, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "LtclSetOff10Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 415, 415, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "CurrYrCapGain", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 570, 415, 0)

        ' Neither the total row nor the remaining-loss row has an income or gain cell. They print
        ' only the five set-off columns, at y 395 and 380.
        xnode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "CurrYrLosses/" & strITRForm & "TotLossSetOff", nsmgr)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff15Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 280, 395, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff30Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 310, 395, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoffAppRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 365, 395, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "LtclSetOff10Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 415, 395, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "LtclSetOff20Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 480, 395, 0)

        xnode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "CurrYrLosses/" & strITRForm & "LossRemainSetOff", nsmgr)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff15Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 280, 380, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoff30Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 310, 380, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "StclSetoffAppRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 365, 380, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "LtclSetOff10Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 415, 380, 0)

        str = ""
        str = xnode.SelectSingleNode(strITRForm & "LtclSetOff20Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 480, 380, 0)


        ' One row is drawn per child of each AccruOrRecOfCG node, starting at y 330 and moving 20
        ' points lower each time. x returns to 410 for each row and steps by 55 per period column:
        ' 410, 465, 520, 575.
        no = 0
        ' Rows in the accrual grid start at 330; with three child rows they land at 330, 310 and
        ' 290.
        y = 330
        For Each xnode In xmlDoc.SelectNodes("//" & strITRForm & "ScheduleCG/" & strITRForm & "AccruOrRecOfCG", nsmgr)
            ' For Each over an XmlNode walks its ChildNodes, so each child of an AccruOrRecOfCG
            ' element becomes one row.
            For Each ynode In xnode
                x = 410
                ' Each grandchild supplies four period amounts. x is reset per child and not per
                ' grandchild, so a second grandchild would continue to the right of 575.
                For Each n As XmlNode In ynode
                    str = ""
                    str = n.SelectSingleNode(strITRForm & "Upto15Of9", nsmgr).InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, x, y, 0)
                    str = ""
                    ' Each step of 55 moves to the next period column.
                    x = x + 55
                    str = n.SelectSingleNode(strITRForm & "Up16Of9To15Of12", nsmgr).InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, x, y, 0)
                    str = ""
                    x = x + 55
                    str = n.SelectSingleNode(strITRForm & "Up16Of12To15Of3", nsmgr).InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, x, y, 0)
                    str = ""
                    x = x + 55
                    str = n.SelectSingleNode(strITRForm & "Up16Of3To31Of3", nsmgr).InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, x, y, 0)
                    str = ""
                Next
                ' The row moves down only after all grandchildren of a child are drawn.
                y = y - 20
            Next
        Next

        ' The ScheduleOS figures share x 460 at y 190, 178 and 165. Before this read str holds
        ' whatever the previous steps left in it, because it is not cleared here.
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "DividendGross", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 190, 0)
        str = ""

        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "InterestGross", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 178, 0)
        str = ""

        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "RentFromMachPlantBldgs", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 165, 0)

        ' The count is reset so the other-source entries are numbered from 1, independent of the
        ' claim loops above.
        no = 0
        For Each xnode In xmlDoc.SelectNodes("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "OthersGrossDtls", nsmgr)
            ' Every entry is counted, including those past the third, so no ends equal to the
            ' number of OthersGrossDtls entries.
            no = no + 1

            ' The first entry prints only its amount, at 130. Entries two and three also print
            ' their description, left-aligned at 120. A fourth or later entry is counted but not
            ' drawn.
            If no = 1 Then
                str = ""
                ' xnode(name) is the XmlNode indexer. It matches the child's qualified name as
                ' written in the document rather than going through nsmgr, so the document's own
                ' prefix has to equal strITRForm.
                str = xnode(strITRForm & "SourceAmount").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 130, 0)
            End If

            ' The second entry's row sits at y 110, with its description starting at 120 and its
            ' amount ending at 460.
            If no = 2 Then
                str = ""
                str = xnode(strITRForm & "SourceDescription").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, str, 120, 110, 0)

                str = ""
                str = xnode(strITRForm & "SourceAmount").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 110, 0)
            End If

            ' The third entry's row is 15 points lower, at y 95.
            If no = 3 Then
                str = ""
                str = xnode(strITRForm & "SourceDescription").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, str, 120, 95, 0)

                str = ""
                str = xnode(strITRForm & "SourceAmount").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 95, 0)
            End If


        Next
        str = ""
        ' The other-sources total sits below the entry rows, at y 80 in the inner column.
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "OthersGross", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 460, 80, 0)
        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleOS/" & strITRForm & "IncOthThanOwnRaceHorse/" & strITRForm & "TotalOSGross", nsmgr).InnerText
        ' The grand total moves to the outer column at x 570, below everything else on the page.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 570, 65, 0)

        ' From here normal error handling is back, so a failure in EndText or while closing raises
        ' an exception instead of being skipped.
        On Error GoTo 0
        cb.EndText()
        ' Closing the document writes the PDF into fs, so EndText has to come first to close the
        ' text block.
        document.Close()
        ' The stream is closed only after document.Close has finished writing the PDF into it.
        fs.Close()
        ' The reader is closed last, after the document has taken the copied page content it
        ' needed.
        reader.Close()
    End Sub


End Class
