' Fills pages 24 and 25 of a PDF template with values from the loaded XML return. Each method
' imports one page of oldFile as a background, writes text over it at fixed point coordinates, and
' saves the result as a one-page file named fileStr plus the page number. Both rely on form-level
' values set beforehand: oldFile, fileStr, the font bf, xmlDoc, nsmgr and the element prefix
' strITRForm. Each sets the shared newFile and fontSize itself, so the two can run in either
' order. Runtime errors while writing fields are ignored, so a missing XML element does not stop
' the rest of the page.
Imports System.Data.OleDb
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Global declaration and intitalisation"

#End Region

#Region "Main Function"

    ''' <summary>
    ''' Writes page 24: the Schedule 10A and 10AA year-wise deduction tables at 10 pt, then three
    ''' Schedule 80G donee tables at 8 pt, each table followed by its totals.
    ''' </summary>
    Public Sub LoadPage24()

        ' newFile and fontSize are form-level, so this call leaves them set for page 24 until
        ' another page method runs.
        newFile = fileStr + "24.pdf"
        fontSize = 10

        ' The template is reopened on every call and closed at the end; the output page takes its
        ' size from the template's first page rather than from page 24.
        Dim reader As New PdfReader(oldFile)
        Dim size As iTextSharp.text.Rectangle = reader.GetPageSizeWithRotation(1)
        Dim document As New Document(size)
        ' FileMode.Create truncates any earlier output with the same name, so rerunning
        ' regenerates the page.
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As PdfWriter = PdfWriter.GetInstance(document, fs)
        document.Open()
        Dim cb As PdfContentByte = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        ' A font and size must be set on the content byte before any ShowTextAligned call; bf is
        ' reused for every field on the page.
        cb.SetFontAndSize(bf, fontSize)
        Dim page As PdfImportedPage
        page = writer.GetImportedPage(reader, 24)
        ' The imported page is drawn first at the origin so the text written afterwards lands on
        ' top of it; positions are in points from the bottom-left corner, so lowering yPos moves
        ' down the page.
        cb.AddTemplate(page, 0, 0)
        ' ShowTextAligned works only between BeginText and EndText, so every field on the page is
        ' written inside this one block.
        cb.BeginText()
        ' From here any runtime error, such as reading InnerText of an element that is absent and
        ' so Nothing, is ignored and execution resumes at the next statement, leaving text holding
        ' whatever it held before the failed read.
        On Error Resume Next

        Dim text As String
        Dim xPos As Double
        Dim yPos As Double

        Dim i As Integer
        Dim xn As XmlNode

        '******************************************DFRENT CL10A Schedule  ************

        ' first table
        i = 0
        ' Rows start 750 points up and step down 25 per node, so the drawn rows sit at 750, 725,
        ' 700 and 675.
        yPos = 750
        For Each xn In xmlDoc.SelectNodes("//" + strITRForm + "Schedule10A/" + strITRForm + "DeductSEZ/" + strITRForm + "DedUs10Detail/" + strITRForm + "Undertaking/" + strITRForm + "DedFromUndertakingWithAy", nsmgr)
            xPos = 200
            ' Rows beyond the fourth are counted but not drawn, so with six undertakings only the
            ' first four appear.
            If i < 4 Then
                text = xn(strITRForm + "AssmtYrUnit").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, xPos, yPos, 0)
                ' Clearing text before each read means a failed lookup draws an empty string
                ' instead of repeating the previous field.
                text = ""
                ' The year goes left-aligned at x 200 and the amount right-aligned at x 450, so
                ' amounts line up on their right edge.
                xPos = xPos + 250
                text = xn(strITRForm + "DedUs10Sub").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, xPos, yPos, 0)
                text = ""
            End If
            i = i + 1
            ' yPos is stepped outside the If, so nodes past the fourth still move it down although
            ' nothing more is drawn.
            yPos = yPos - 25
        Next
        ' The total sits at a fixed spot below the rows; if its element is missing, the failed
        ' read leaves text at its previous value, normally the empty string set in the loop.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule10A/" + strITRForm + "DeductSEZ/" + strITRForm + "DedUs10Detail/" + strITRForm + "TotalDedUs10Sub", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 660, 0)

        ' second table
        i = 0
        ' Same layout as the first table, 170 points lower: rows at 580 down to 505, total at y
        ' 490.
        yPos = 580
        For Each xn In xmlDoc.SelectNodes("//" + strITRForm + "Schedule10AA/" + strITRForm + "DeductSEZ/" + strITRForm + "DedUs10Detail/" + strITRForm + "Undertaking/" + strITRForm + "DedFromUndertakingWithAy", nsmgr)
            xPos = 200
            If i < 4 Then
                text = ""
                text = xn(strITRForm + "AssmtYrUnit").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 250
                text = xn(strITRForm + "DedUs10Sub").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, xPos, yPos, 0)
                text = ""
            End If
            i = i + 1
            yPos = yPos - 25
        Next
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule10AA/" + strITRForm + "DeductSEZ/" + strITRForm + "DedUs10Detail/" + strITRForm + "TotalDedUs10Sub", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 490, 0)

        'reducing font size
        fontSize = 8
        ' Switching to 8 pt here applies to everything written after this point, including all
        ' three donation tables.
        cb.SetFontAndSize(bf, fontSize)

        '************************************************** SCHEDULE 80G  **************************************************
        ' first table
        yPos = 410
        i = 0
        ' The Schedule 80G tables share one pattern: name at x 90 and PAN at x 280 left-aligned,
        ' the two amounts right-aligned at x 450 and 570, stepping down 15 points per row.
        For Each xn In xmlDoc.SelectNodes("//" + strITRForm + "Schedule80G/" + strITRForm + "Don100Percent/" + strITRForm + "DoneeDetail", nsmgr)
            xPos = 90
            ' The test counts every child node of the donee's parent, including the total elements
            ' read below, not only donee entries. It gives the same answer for every donee, so
            ' either all rows are written or the first pass writes the note and leaves. If the two
            ' totals are the only other children, four donees give 6 and are listed, while five
            ' give 7 and are replaced by the note.
            If xn.ParentNode.ChildNodes.Count < 7 Then
                text = ""
                text = xn(strITRForm + "DoneeName").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 190
                text = xn(strITRForm + "DoneePAN").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 170
                text = xn(strITRForm + "DonationAmt").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 120
                text = xn(strITRForm + "DonationElgAmt").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, xPos, yPos, 0)
                text = ""
                i = i + 1
                yPos = yPos - 15
            Else
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, "Details Attached", 300, 375, 0)
                ' Leaving here also skips the totals below, so a table showing the note has no
                ' totals written.
                Exit For
            End If
            ' The totals are read from the parent node and written inside the loop, so they appear
            ' only when at least one donee row is written and are redrawn at the same spot on each
            ' pass. Reassigning xn does not disturb the For Each, which keeps walking the node
            ' list it started with.
            xn = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80G/" + strITRForm + "Don100Percent", nsmgr)
            text = xn(strITRForm + "TotDon100Percent").InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 450, 340, 0)
            text = ""
            text = xn(strITRForm + "TotElgDon100Percent").InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 340, 0)
        Next


        ' second table
        yPos = 285
        i = 0
        ' Same donee logic for the second table: rows from y 285, the note at y 275 and totals at
        ' y 210.
        For Each xn In xmlDoc.SelectNodes("//" + strITRForm + "Schedule80G/" + strITRForm + "Don50PercentNoApprReqd/" + strITRForm + "DoneeDetail", nsmgr)
            xPos = 90
            If xn.ParentNode.ChildNodes.Count < 7 Then
                text = ""
                text = xn(strITRForm + "DoneeName").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 190
                text = xn(strITRForm + "DoneePAN").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 170
                text = xn(strITRForm + "DonationAmt").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 120
                text = xn(strITRForm + "DonationElgAmt").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, xPos, yPos, 0)
                text = ""
                i = i + 1
                yPos = yPos - 15
            Else
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, "Details Attached", 300, 275, 0)
                Exit For
            End If
            xn = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80G/" + strITRForm + "Don50PercentNoApprReqd", nsmgr)
            text = xn(strITRForm + "TotDon50PercentNoApprReqd").InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 450, 210, 0)
            text = ""
            text = xn(strITRForm + "TotElgDon50PercentNoApprReqd").InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 210, 0)
        Next

        ' third table
        yPos = 160
        i = 0
        ' Same donee logic for the third table: rows from y 160, the note at y 140 and totals at y
        ' 85.
        For Each xn In xmlDoc.SelectNodes("//" + strITRForm + "Schedule80G/" + strITRForm + "Don100PercentApprReqd/" + strITRForm + "DoneeDetail", nsmgr)
            xPos = 90
            If xn.ParentNode.ChildNodes.Count < 7 Then
                text = ""
                text = xn(strITRForm + "DoneeName").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 190
                text = xn(strITRForm + "DoneePAN").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 170
                text = xn(strITRForm + "DonationAmt").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 120
                text = xn(strITRForm + "DonationElgAmt").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, xPos, yPos, 0)
                text = ""
                i = i + 1
                yPos = yPos - 15
            Else
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, "Details Attached", 300, 140, 0)
                Exit For
            End If
            xn = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80G/" + strITRForm + "Don100PercentApprReqd", nsmgr)
            text = xn(strITRForm + "TotDon100PercentApprReqd").InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 450, 85, 0)
            text = ""
            text = xn(strITRForm + "TotElgDon100PercentApprReqd").InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 85, 0)
        Next

        ' Error trapping is switched off before closing so failures while finishing the file reach
        ' the caller.
        On Error GoTo 0
        cb.EndText()
        ' Closing the document writes the page out through the writer, so it must come before
        ' closing fs or the output would be cut short; closing reader last releases the template
        ' file.
        document.Close()
        fs.Close()
        reader.Close()
    End Sub


    ''' <summary>
    ''' Writes page 25: the last Schedule 80G donee table and the schedule's grand totals, then the
    ''' Schedule 80-IA and 80-IB deduction amounts, all at 8 pt.
    ''' </summary>
    Public Sub LoadPage25()
        newFile = fileStr + "25.pdf"
        fontSize = 8

        Dim reader As New PdfReader(oldFile)
        Dim size As iTextSharp.text.Rectangle = reader.GetPageSizeWithRotation(1)
        Dim document As New Document(size)
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As PdfWriter = PdfWriter.GetInstance(document, fs)
        document.Open()

        Dim cb As PdfContentByte = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        cb.SetFontAndSize(bf, fontSize)
        Dim page As PdfImportedPage
        ' Same setup as page 24, but importing page 25 of the template.
        page = writer.GetImportedPage(reader, 25)
        cb.AddTemplate(page, 0, 0)
        cb.BeginText()
        On Error Resume Next

        Dim text As String
        Dim xPos As Double
        Dim yPos As Double
        Dim i As Integer
        Dim xn As XmlNode

        '************************************************** SCHEDULE 80G 2ND PAGE **************************************************
        ' first table
        yPos = 785
        i = 0
        ' Same donee logic as on page 24: rows from y 785, the note at y 750 and the table totals
        ' at y 710, the totals again written only if a row is.
        For Each xn In xmlDoc.SelectNodes("//" + strITRForm + "Schedule80G/" + strITRForm + "Don50PercentApprReqd/" + strITRForm + "DoneeDetail", nsmgr)
            xPos = 90
            If xn.ParentNode.ChildNodes.Count < 7 Then
                text = ""
                text = xn(strITRForm + "DoneeName").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 190
                text = xn(strITRForm + "DoneePAN").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 170
                text = xn(strITRForm + "DonationAmt").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, xPos, yPos, 0)
                text = ""
                xPos = xPos + 120
                text = xn(strITRForm + "DonationElgAmt").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, xPos, yPos, 0)
                text = ""
                i = i + 1
                yPos = yPos - 15
            Else
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, "Details Attached", 300, 750, 0)
                Exit For
            End If
            xn = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80G/" + strITRForm + "Don50PercentApprReqd", nsmgr)
            text = xn(strITRForm + "TotDon50PercentApprReqd").InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 450, 710, 0)
            text = ""
            text = xn(strITRForm + "TotElgDon50PercentApprReqd").InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 710, 0)
        Next

        ' The schedule-wide totals sit outside any loop, so they are attempted even when no donee
        ' table has rows; if Schedule80G is absent, xn is Nothing, each read fails, and the empty
        ' text set beforehand is drawn.
        xn = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80G", nsmgr)
        text = ""
        text = xn(strITRForm + "TotalDonationsUs80G").InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 450, 695, 0)
        text = ""
        text = xn(strITRForm + "TotalEligibleDonationsUs80G").InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 695, 0)


        text = ""
        '************************************************** SCHEDULE 80-IA **************************************************
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IA/" + strITRForm + "DeductUs80_IA_4_ii/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 650, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IA/" + strITRForm + "DeductUs80_IA_4_iii/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 615, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IA/" + strITRForm + "DeductUs80_IA_4_iv/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 575, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IA/" + strITRForm + "DeductUs80_IA_4_v/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 540, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IA/" + strITRForm + "TotSchedule80_IA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 490, 0)
        text = ""

        '************************************************** SCHEDULE 80-IB **************************************************

        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IB/" + strITRForm + "DeductJKLocUs80_IB_4_Und/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 445, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IB/" + strITRForm + "DeductBackStatesUs80_IB_4_Und/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 410, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IB/" + strITRForm + "DeductBackDisttUs80_IB_5_Und/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 370, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IB/" + strITRForm + "DeductMultiplexUs80_IB_7A_Und/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 330, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IB/" + strITRForm + "DeductConvCentUs80_IB_7B_Und/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 295, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IB/" + strITRForm + "DeductMinOilUs80_IB_9_Und/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 255, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IB/" + strITRForm + "DeductHousUs80_IB_10_Und/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 220, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IB/" + strITRForm + "DeductColdChainUs80_IB_11_Und/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 180, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IB/" + strITRForm + "DeductFruitVegUs80_IB_11A_Und/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 145, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IB/" + strITRForm + "DeductFoodGrainUs80_IB_11A_Und/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 105, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "Schedule80_IB/" + strITRForm + "DeductRurHospUs80_IB_11B_Und/" + strITRForm + "Sch80DeductAmtDtls/" + strITRForm + "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 480, 65, 0)

        ' As on page 24, error trapping ends before the document, stream and template are closed,
        ' in that order.
        On Error GoTo 0
        cb.EndText()
        document.Close()
        fs.Close()
        reader.Close()
    End Sub

#End Region

End Class
