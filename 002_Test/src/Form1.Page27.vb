' Builds one output PDF that overlays data from the shared xmlDoc onto page 27 of the template.
' LoadPage27 imports that page as a background, then opens a single text block on the direct
' content. It looks up each value by an XPath built from strITRForm and resolved through nsmgr,
' and draws it at fixed page coordinates. Two loops handle repeating entries: one places rows by
' their SecCode, and one stacks rows down the page. The shared fields must already be set before
' the call: xmlDoc, nsmgr, strITRForm, oldFile, fileStr, bf and img.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System
Imports System.IO
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Draws the values for page 27 of the template in oldFile over that page and writes the result
    ''' to its own file. While the values are drawn, any statement that throws is skipped and the
    ''' next one runs, so a missing XML node leaves its field blank instead of stopping the page.
    ''' </summary>
    Sub LoadPage27()

        ' The output name is fileStr with "27.pdf" appended. FileMode.Create below replaces any
        ' file already at that path.
        newFile = fileStr + "27.pdf"
        ' This assigns the shared fontSize field rather than a local, so the value stays set after
        ' this method returns.
        fontSize = 10
        Dim reader As PdfReader = New PdfReader(oldFile)
        ' The new document takes its size and rotation from page 1 of the template, not page 27.
        Dim size As Rectangle = reader.GetPageSizeWithRotation(1)
        Dim document As Document = New Document(size)
        Dim fs As FileStream = New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As PdfWriter = PdfWriter.GetInstance(document, fs)
        ' The document must be open before content is drawn through writer.DirectContent. Errors
        ' up to this point are not caught, because error skipping starts only at the On Error
        ' line.
        document.Open()
        Dim cb As PdfContentByte = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        ' The font and size set here apply to every string shown in the text block that follows.
        cb.SetFontAndSize(bf, fontSize)
        ' PdfReader pages are 1-based, so 27 is the template's 27th page.
        Dim page As PdfImportedPage = writer.GetImportedPage(reader, 27)
        Dim strValue As String
        ' The template is placed first at the origin so that every value drawn afterwards lands on
        ' top of it.
        cb.AddTemplate(page, 0, 0)
        cb.BeginText()
        ' If a node is missing, SelectSingleNode yields Nothing and reading InnerText throws. The
        ' whole assignment is then skipped, so strValue keeps whatever it held before. That is why
        ' each later lookup clears strValue first; without the reset, the previous field's value
        ' would be drawn again in the empty slot.
        On Error Resume Next
        ' strITRForm is put in front of every step name and resolved through nsmgr. With
        ' ALIGN_RIGHT, x is the right edge of the text, so this value ends at x=440 on the
        ' baseline y=800, counted in points from the bottom-left corner.
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMT/" + strITRForm + "AdjustmentSec115JC/" + strITRForm + "DeductClaimSec10AA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 440, 800, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMT/" + strITRForm + "AdjustmentSec115JC/" + strITRForm + "Total", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 440, 785, 0)

        strValue = ""
        ' Values from this point use a right edge of 550 instead of 440. The rows keep stepping
        ' down by 15 points, from 770 to 755.
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMT/" + strITRForm + "AdjustedUnderSec115JC", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 550, 770, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMT/" + strITRForm + "TaxPayableUnderSec115JC", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 550, 755, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "TaxSection115JC", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 550, 705, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "TaxOthProvisions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 550, 690, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "AmtTaxCreditAvailable", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 550, 675, 0)

        strValue = ""
        ' These five values fill one row at y=540 as left-aligned columns starting at x=190, 260,
        ' 340, 430 and 520. Later rows reuse the same x positions.
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "ScheduleAMTC/" + strITRForm + "AmtCreditFwd", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 190, 540, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "ScheduleAMTC/" + strITRForm + "AmtCreditSetOfEy", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 260, 540, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "ScheduleAMTC/" + strITRForm + "AmtCreditBalBroughtFwd", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 340, 540, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "ScheduleAMTC/" + strITRForm + "AmtCreditUtilized", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 430, 540, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "ScheduleAMTC/" + strITRForm + "BalAmtCreditCarryFwd", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 520, 540, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "CurrYrAmtCreditFwd", nsmgr).InnerText
        ' The y=520 row fills only three of the five columns: x=190, 340 and 520.
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 190, 520, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "CurrYrCreditBalBF", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 340, 520, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "CurrYrCreditCarryFwd", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 520, 520, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "TotAMTGross", nsmgr).InnerText
        ' The y=480 row fills all five columns again, at the same x positions as the y=540 row.
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 190, 480, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "TotSetOffEys", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 260, 480, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "TotBalBF", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 340, 480, 0)


        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "TotAmtCreditUtilisedCY", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 430, 480, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "TotBalAMTCreditCF", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 520, 480, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "TaxSection115JD", nsmgr).InnerText
        ' The two values at y=465 and y=450 both start at x=470.
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 470, 465, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ITRScheduleAMTC/" + strITRForm + "AmtLiabilityAvailable", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue, 470, 450, 0)

        ' j counts the SplRateCodeTax entries whose SecCode matches none of the fixed cases. Only
        ' the first two of these get drawn, on rows y=220 and y=207; a third or later one
        ' increments j and draws nothing.
        Dim j As Integer = 0
        ' If no entry matches the path, the loop body never runs and these rows stay blank.
        For Each node As XmlNode In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleSI/" + strITRForm + "SplCodeRateTax", nsmgr)
            strValue = ""
            ' If an entry has no SecCode child, this line fails and strValue stays "". The entry
            ' then falls into Case Else and takes one of the two free rows, drawing blanks there.
            strValue = node.SelectSingleNode(strITRForm + "SecCode", nsmgr).InnerText
            ' Each fixed code owns one row. Its income ends at x=500, its tax ends at x=570, and
            ' img is placed at x=333 on the same y. For example, "22" maps to y=360. Codes are
            ' matched exactly and are case-sensitive.
            Select Case strValue
                Case "1A"
                    strValue = ""
                    ' Item(name) returns the first child element whose qualified Name equals the
                    ' string, without using nsmgr. These lookups therefore find nodes only when
                    ' strITRForm matches the prefix actually written in the XML.
                    strValue = node.Item(strITRForm + "SplRateInc").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 382, 0)
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 382, 0)
                    ' The same img object is moved and added again for every matched row.
                    ' SetAbsolutePosition must come before AddImage, because AddImage uses the
                    ' position that was last set.
                    img.SetAbsolutePosition(333, 382)
                    cb.AddImage(img)
                Case "5ADii"
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateInc").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 372, 0)
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 372, 0)
                    img.SetAbsolutePosition(333, 372)
                    cb.AddImage(img)
                Case "22"
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateInc").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 360, 0)
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 360, 0)
                    img.SetAbsolutePosition(333, 360)
                    cb.AddImage(img)
                Case "21ciii"
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateInc").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 347, 0)
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 347, 0)
                    img.SetAbsolutePosition(333, 347)
                    cb.AddImage(img)

                Case "5AB1b"
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateInc").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 333, 0)
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 333, 0)
                    img.SetAbsolutePosition(333, 333)
                    cb.AddImage(img)

                Case "5AC1ab"
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateInc").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 320, 0)
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 320, 0)
                    img.SetAbsolutePosition(333, 320)
                    cb.AddImage(img)

                Case "5ADiii"
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateInc").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 310, 0)
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 310, 0)
                    img.SetAbsolutePosition(333, 310)
                    cb.AddImage(img)

                Case "21"
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateInc").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 295, 0)
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 295, 0)
                    img.SetAbsolutePosition(333, 295)
                    cb.AddImage(img)

                Case "5ACA1a"
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateInc").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 280, 0)
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 280, 0)
                    img.SetAbsolutePosition(333, 280)
                    cb.AddImage(img)

                Case "5BB"
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateInc").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 262, 0)
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 262, 0)
                    img.SetAbsolutePosition(333, 262)
                    cb.AddImage(img)

                Case "5BBE"
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateInc").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 248, 0)
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 248, 0)
                    img.SetAbsolutePosition(333, 248)
                    cb.AddImage(img)


                Case "5A1bA"
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateInc").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 238, 0)
                    strValue = ""
                    strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 238, 0)
                    img.SetAbsolutePosition(333, 238)
                    cb.AddImage(img)

                ' Only these free rows draw the SecCode text itself, at x=100, and the rate
                ' percent, at x=385. The fixed rows draw just income, tax and the image.
                Case Else
                    j = j + 1
                    If j = 1 Then
                        strValue = ""
                        strValue = node.Item(strITRForm + "SecCode").InnerText
                        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 100, 220, 0)
                        strValue = ""
                        strValue = node.Item(strITRForm + "SplRatePercent").InnerText
                        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 385, 220, 0)
                        strValue = ""
                        strValue = node.Item(strITRForm + "SplRateInc").InnerText
                        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 220, 0)
                        strValue = ""
                        strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 220, 0)
                        img.SetAbsolutePosition(333, 220)
                        cb.AddImage(img)
                    End If
                    ' This is a separate If rather than ElseIf, but j has a single value per pass,
                    ' so at most one of the two blocks runs for each entry.
                    If j = 2 Then
                        strValue = ""
                        strValue = node.Item(strITRForm + "SecCode").InnerText
                        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 100, 207, 0)
                        strValue = ""
                        strValue = node.Item(strITRForm + "SplRatePercent").InnerText
                        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 385, 207, 0)
                        strValue = ""
                        strValue = node.Item(strITRForm + "SplRateInc").InnerText
                        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 500, 207, 0)
                        strValue = ""
                        strValue = node.Item(strITRForm + "SplRateIncTax").InnerText
                        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 207, 0)
                        img.SetAbsolutePosition(333, 207)
                        cb.AddImage(img)
                    End If
            End Select
        Next

        strValue = ""
        ' The total is drawn at y=195, just below the second free row at y=207, with the same
        ' x=570 right edge as the tax column.
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleSI/" + strITRForm + "TotSplRateIncTax", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 570, 195, 0)

        strValue = ""
        ' The four values from here on share a right edge of 550 and step down 15 points per row,
        ' from y=150 to y=105.
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleEI/" + strITRForm + "InterestInc", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 550, 150, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleEI/" + strITRForm + "DividendInc", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 550, 135, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleEI/" + strITRForm + "LTCGWhereSTTPaid", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 550, 120, 0)

        strValue = ""
        strValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleEI/" + strITRForm + "NetAgriIncOrOthrIncRule7", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 550, 105, 0)


        strValue = ""
        ' k is the baseline of the current entry row. It starts at 75 and drops 15 for each entry,
        ' so the rows fall at 75, 60, 45 and so on, with no lower limit.
        Dim k As Double = 75
        For Each node As XmlNode In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleEI/" + strITRForm + "ShareOfProfitFirmAOP", nsmgr)
            strValue = ""
            ' If PAN is missing, strValue stays "". Every character draw then fails and is
            ' skipped, but the Amount is still drawn on the row.
            strValue = node.SelectSingleNode(strITRForm + "PAN", nsmgr).InnerText
            Dim xPos As Double = 130
            ' Exactly 11 characters are drawn, one per box, 17 points apart: x=130, 147, ... up to
            ' 300. A shorter string makes strValue(i) throw past its end; that draw is skipped,
            ' xPos still advances, and the remaining boxes stay empty. Characters after index 10
            ' are never drawn.
            For i = 0 To 10
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strValue(i), xPos, k, 0)
                xPos += 17
            Next

            strValue = ""
            strValue = node.SelectSingleNode(strITRForm + "Amount", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strValue, 440, k, 0)
            ' The row step happens after both the PAN and the Amount, so each entry keeps them on
            ' one baseline.
            k -= 15
        Next

        ' Normal error handling is restored here, so failures while ending the text or closing
        ' files are raised to the caller instead of being skipped.
        On Error GoTo 0
        ' EndText closes the text block opened by BeginText. It must come before the document is
        ' closed.
        cb.EndText()
        document.Close()
        fs.Close()
        ' The reader is closed last, after the document has been written, because page 27's
        ' content is taken from it.
        reader.Close()
    End Sub

End Class
