' Copies page 28 of the PDF at oldFile onto a new one-page PDF and writes values from xmlDoc over
' it at fixed coordinates. It relies on Form1 state set elsewhere: xmlDoc and nsmgr for the XPath
' lookups, strITRForm as the name prefix in every path, bf as the font, and oldFile and fileStr
' for the file names. It also writes newFile, fontSize and countryTotal1–countryTotal4 for later
' use. The sections run in page order: three summary amounts, tax-payment rows with one character
' per box, TDS rows, TCS rows, then up to two foreign-income country blocks. Each table checks how
' many children its parent holds and prints a "Details as attached" note in place of rows when the
' table would not fit. Errors are suppressed for the whole drawing phase, so a missing node or
' short value skips that statement and drawing carries on.
Imports System.Xml
Imports System.IO
Imports itextsharp.text.pdf
Imports itextsharp.text
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Sub LoadPage28()
        ' newFile is a Form1 field, so after the call it still names this page's output file.
        ' FileMode.Create below truncates any earlier file of that name, so each call rebuilds the
        ' page from scratch.
        newFile = fileStr + "28.pdf"
        fontSize = 10
        Dim l As Integer
        Dim c1, c2 As Double
        Dim text As String
        ' The reader stays open until after pdfDoc.Close, because the imported page's content is
        ' read from it when the document is written.
        Dim pdfReader As New PdfReader(oldFile)
        ' The new page takes its size from page 1 of the source, with rotation applied. The
        ' page-28 template is placed at the origin, and every coordinate below is measured from
        ' the lower-left corner of that page.
        Dim sizerect As iTextSharp.text.Rectangle = pdfReader.GetPageSizeWithRotation(1)
        Dim pdfDoc As New iTextSharp.text.Document(sizerect)
        Dim n As Integer = 0
        Dim fileStream As New System.IO.FileStream(newFile, System.IO.FileMode.Create, System.IO.FileAccess.Write)
        Dim writer As PdfWriter = PdfWriter.GetInstance(pdfDoc, fileStream)
        pdfDoc.Open()
        ' Text goes straight onto the direct content layer above the imported page. The font from
        ' bf must be set before any ShowTextAligned call, and size 10 covers the summary and
        ' tax-payment sections.
        Dim cb As PdfContentByte = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        cb.SetFontAndSize(bf, fontSize)
        ' Page 28 is imported as a template and stamped at (0,0), so the form's printed boxes sit
        ' under the values drawn next.
        Dim page As PdfImportedPage = writer.GetImportedPage(pdfReader, 28)
        cb.AddTemplate(page, 0, 0)
        ' All later ShowTextAligned calls belong to this one text block. It is closed by EndText
        ' after normal error handling is restored.
        cb.BeginText()
        ' From here on, each failing statement is skipped and execution goes on at the next one.
        ' When a node is missing, InnerText throws, the assignment is skipped and text keeps its
        ' previous value. Setting text = "" before most lookups stops the previous value from
        ' being drawn again.
        On Error Resume Next
        ' The three ScheduleEI totals are right-aligned at x 560, stacked 15 units apart from y
        ' 800 down to 770.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleEI/" + strITRForm + "TotalShareIncAOP", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 560, 800, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleEI/" + strITRForm + "Others", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 560, 785, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleEI/" + strITRForm + "TotalExemptInc", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 560, 770, 0)

        text = ""
        ' c2 is the baseline of the current payment row. The first row sits at y 705, and each
        ' drawn row lowers it by 15.
        c2 = 705
        For Each childnode As XmlNode In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleIT/" + strITRForm + "TaxPayment", nsmgr)
            ' More than three children under ScheduleIT end the table. The note is printed at a
            ' fixed spot and later payments are not drawn, but rows already drawn stay.
            If childnode.ParentNode.ChildNodes.Count <= 3 Then
                text = ""
                ' The BSR code is drawn one character per box. x starts at 70 and steps 15 after
                ' each of the first four characters and 25 after the rest, giving 70, 85, 100,
                ' 115, 130, 155 and 180. If the code is shorter, text(n) fails for the missing
                ' positions and those boxes stay empty. Characters past the seventh are not drawn.
                text = childnode.Item(strITRForm + "BSRCode").InnerText
                c1 = 70
                For n = 0 To 6
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text(n), c1, c2, 0)
                    If n >= 4 Then
                        c1 = c1 + 25
                    Else
                        c1 = c1 + 15
                    End If
                Next
                text = ""
                ' DateDep is parsed with CDate and rewritten as eight digits in ddMMyyyy order.
                ' The boxes step 15 apart except for a 25 gap after the seventh digit, so the
                ' digits fall at x 200 through 290 and the last one at 315. If CDate fails, text
                ' stays empty and every box is blank.
                text = Format(CDate(childnode.Item(strITRForm + "DateDep").InnerText), "ddMMyyyy")
                c1 = 200
                For n = 0 To 7
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text(n), c1, c2, 0)
                    If n = 6 Then
                        c1 = c1 + 25
                    Else
                        c1 = c1 + 15
                    End If
                Next
                text = ""
                ' The challan serial fills five boxes: a 20 step after the first character and 25
                ' after each later one, giving x 330, 350, 375, 400 and 425.
                text = childnode.Item(strITRForm + "SrlNoOfChaln").InnerText
                c1 = 330
                For n = 0 To 4
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text(n), c1, c2, 0)
                    If n >= 1 Then
                        c1 = c1 + 25
                    Else
                        c1 = c1 + 20
                    End If
                Next
                text = ""
                ' The amount is left-padded with spaces to eight characters, so its digits land
                ' right-justified in the fixed boxes. The loop bound is evaluated once, so the
                ' loop runs 8 minus the length times: "12345" gets three spaces and becomes "
                ' 12345". A value of eight or more characters gets no padding, and only its first
                ' eight characters are drawn.
                text = childnode.Item(strITRForm + "Amt").InnerText
                For n = 0 To 7 - text.Length
                    text = " " + text
                Next
                ' The eight box positions are not evenly spaced, so each one is given explicitly.
                ' Index 0 is the leftmost box, and index 7 at x 560 takes the last digit.
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text(0), 440, c2, 0)
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text(1), 454, c2, 0)
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text(2), 470, c2, 0)
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text(3), 484, c2, 0)
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text(4), 502, c2, 0)
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text(5), 520, c2, 0)
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text(6), 538, c2, 0)
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text(7), 560, c2, 0)
                c2 = c2 - 15
            Else
                ' The note's position is fixed inside the payment area, whatever number of rows
                ' came before it.
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Details as attached", 250, 700, 0)
                Exit For
            End If
        Next
        ' The TDS, TCS and foreign-income sections use size 8. fontSize is a Form1 field and keeps
        ' this value after the method returns.
        fontSize = 8
        cb.SetFontAndSize(bf, fontSize)
        ' TDS rows start at baseline 545 and each row takes 35 units of height. That leaves room
        ' for the wrapped first name line, which is drawn 15 units above the baseline.
        c2 = 545
        n = 0
        c1 = 80
        For Each childnode As XmlNode In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleTDS2/" + strITRForm + "TDSonOthThanSal", nsmgr)
            ' c1 is reset for each row. The columns fall at x 80, 133, 213 and 278, then
            ' right-aligned amounts end at 358, 405, 505 and 560.
            c1 = 80
            ' All nodes under one ScheduleTDS2 share the same parent count, so either all of that
            ' parent's rows are drawn or only the note at y 550 is.
            If childnode.ParentNode.ChildNodes.Count <= 2 Then
                text = ""
                ' The first child of the deductor details element goes in the first column.
                text = childnode.Item(strITRForm + "EmployerOrDeductorOrCollectDetl").FirstChild.InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, c1, c2, 0)
                c1 = c1 + 53
                text = ""
                text = childnode.Item(strITRForm + "EmployerOrDeductorOrCollectDetl").LastChild.InnerText
                text = childnode.Item(strITRForm + "EmployerOrDeductorOrCollectDetl/" + strITRForm + "EmployerOrDeductorOrCollecterName").InnerText
                ' Text of up to 15 characters fits on the row baseline. Longer text is split: the
                ' first 15 characters go 15 units above the row, the next 15 or fewer go on the
                ' row, and anything past 30 is dropped. For example, a 20-character value gives 15
                ' above and 5 below. c2 is raised and then restored so the later columns stay on
                ' the baseline.
                If text.Length <= 15 Then
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, c1, c2, 0)
                End If
                If text.Length > 15 Then
                    c2 = c2 + 15
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text.Substring(0, 15), c1, c2, 0)
                    c2 = c2 - 15
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text.Substring(15, Math.Min(15, text.Length - 15)), c1, c2, 0)
                End If
                c1 = c1 + 80
                ' The certificate number and year are left-aligned from their column start. The
                ' four amounts after them are right-aligned, so their last digits line up at each
                ' column's x.
                text = childnode.Item(strITRForm + "UniqueTDSCerNo").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, c1, c2, 0)
                text = ""
                c1 = c1 + 65
                text = childnode.Item(strITRForm + "DeductedYr").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, c1, c2, 0)
                text = ""
                c1 = c1 + 80
                text = childnode.Item(strITRForm + "BroughtFwdTDSAmt").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, c1, c2, 0)
                text = ""
                c1 = c1 + 47
                text = childnode.Item(strITRForm + "TotTDSOnAmtPaidCY").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, c1, c2, 0)
                text = ""
                c1 = c1 + 100
                text = childnode.Item(strITRForm + "ClaimOutOfTotTDSOnAmtPaid").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, c1, c2, 0)
                text = ""
                c1 = c1 + 55
                text = childnode.Item(strITRForm + "AmtCarriedFwd").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, c1, c2, 0)
                text = ""
                n = n + 1
                c2 = c2 - 35
            Else
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Details as attached", 250, 550, 0)
                Exit For
            End If
        Next
        ' TCS rows start at baseline 380 and step down 35 like the TDS rows. The columns fall at x
        ' 80 for the TAN, 173 for the name and 274 for the year, then right-aligned amounts end at
        ' 359, 409, 504 and 564.
        c2 = 380
        n = 0
        c1 = 80
        For Each childnode As XmlNode In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleTCS/" + strITRForm + "TCSDetails", nsmgr)
            c1 = 80
            ' As with TDS, children under one ScheduleTCS are drawn as rows only while that parent
            ' has at most two. Otherwise only the note at y 370 is printed.
            If childnode.ParentNode.ChildNodes.Count <= 2 Then
                text = ""
                ' Nested paths are resolved with SelectSingleNode and nsmgr, while direct children
                ' are fetched with Item by element name.
                text = childnode.SelectSingleNode(strITRForm + "EmployerOrDeductorOrCollectDetl/" + strITRForm + "TAN", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, c1, c2, 0)
                c1 = c1 + 93
                text = ""
                text = childnode.SelectSingleNode(strITRForm + "EmployerOrDeductorOrCollectDetl/" + strITRForm + "EmployerOrDeductorOrCollecterName", nsmgr).InnerText
                If text.Length <= 15 Then
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, c1, c2, 0)
                End If
                If text.Length > 15 Then
                    c2 = c2 + 15
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text.Substring(0, 15), c1, c2, 0)
                    c2 = c2 - 15
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text.Substring(15, Math.Min(15, text.Length - 15)), c1, c2, 0)
                End If
                c1 = c1 + 101
                text = childnode.Item(strITRForm + "DeductedYr").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, c1, c2, 0)
                text = ""
                c1 = c1 + 85
                text = childnode.Item(strITRForm + "BroughtFwdTCSAmt").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, c1, c2, 0)
                text = ""
                c1 = c1 + 50
                text = childnode.Item(strITRForm + "TotalTCS").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, c1, c2, 0)
                text = ""
                c1 = c1 + 95
                text = childnode.Item(strITRForm + "AmtTCSClaimedThisYear").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, c1, c2, 0)
                text = ""
                c1 = c1 + 60
                text = childnode.Item(strITRForm + "AmtCarriedFwd").InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, c1, c2, 0)
                text = ""
                n = n + 1
                c2 = c2 - 35
            Else
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Details as attached", 250, 370, 0)
                Exit For
            End If
        Next
        text = ""
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, 65, 705, 0)

        ' n is reused as the country-block counter. It must start at 0 so that the first block
        ' matches n = 1.
        n = 0
        For Each childnodeFSI As XmlNode In xmlDoc.SelectNodes("//" + strITRForm + "ItrScheduleFsiAy2014/" + strITRForm + "ScheduleFsiAy2014", nsmgr)
            ' At most two country blocks fit. n counts the blocks: the first goes in rows
            ' 210 down to 135 and the second in rows 120 down to 60.
            If childnodeFSI.ParentNode.ChildNodes.Count < 3 Then
                n = n + 1
                If n = 1 Then
                    If childnodeFSI.HasChildNodes Then
                        ' Each child of the country block is visited once. The Select Case picks
                        ' that child's row from its name, and a child whose name matches no Case
                        ' draws no amounts.
                        For l = 0 To childnodeFSI.ChildNodes.Count - 1
                            text = ""
                            ' The second and third children of the block go at x 70 and 120 on the
                            ' block's first row. The same two values are written at the same spot
                            ' on every pass.
                            text = childnodeFSI.ChildNodes(1).InnerText
                            cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, 70, 210, 0)
                            text = ""
                            text = childnodeFSI.ChildNodes(2).InnerText
                            cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, 120, 210, 0)
                            text = ""
                            ' Removing strITRForm from the element name leaves the bare name for
                            ' the Case labels. Each income head has its own row: 210, 190, 170,
                            ' 150, and 135 for the total. The head's first five children fill
                            ' right-aligned columns ending at x 315, 375, 435, 500 and 570.
                            Select Case childnodeFSI.ChildNodes.Item(l).Name.Replace(strITRForm, "")
                                Case "IncFromHP"
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(0).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 315, 210, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(1).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 375, 210, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(2).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 210, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(3).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 500, 210, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(4).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 210, 0)
                                Case "IncFromBusiness"
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(0).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 315, 190, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(1).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 375, 190, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(2).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 190, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(3).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 500, 190, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(4).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 190, 0)
                                Case "IncCapGain"
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(0).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 315, 170, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(1).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 375, 170, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(2).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 170, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(3).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 500, 170, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(4).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 170, 0)
                                Case "IncOthSrc"
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(0).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 315, 150, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(1).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 375, 150, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(2).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 150, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(3).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 500, 150, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(4).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 150, 0)
                                ' The country total uses only its first four children, so the
                                ' fifth column stays empty on this row.
                                Case "TotalCountryWise"
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(0).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 315, 135, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(1).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 375, 135, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(2).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 135, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(l).ChildNodes(3).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 500, 135, 0)
                            End Select
                        Next
                    End If
                End If
                ' The second block uses the same column layout 90 units lower, on rows 120, 100,
                ' 80 and 60 for the four income heads.
                If n = 2 Then
                    If childnodeFSI.HasChildNodes Then
                        ' r is this block's own loop variable. Otherwise the loop mirrors the
                        ' first block, with the two identifying values drawn at y 120.
                        For r = 0 To childnodeFSI.ChildNodes.Count - 1
                            text = ""
                            text = childnodeFSI.ChildNodes(1).InnerText
                            cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, 70, 120, 0)
                            text = ""
                            text = childnodeFSI.ChildNodes(2).InnerText
                            cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, text, 120, 120, 0)
                            text = ""
                            Select Case childnodeFSI.ChildNodes.Item(r).Name.Replace(strITRForm, "")
                                Case "IncFromHP"
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(0).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 315, 120, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(1).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 375, 120, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(2).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 120, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(3).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 500, 120, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(4).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 120, 0)
                                Case "IncFromBusiness"
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(0).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 315, 100, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(1).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 375, 100, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(2).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 100, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(3).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 500, 100, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(4).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 100, 0)
                                Case "IncCapGain"
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(0).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 315, 80, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(1).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 375, 80, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(2).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 80, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(3).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 500, 80, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(4).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 80, 0)
                                Case "IncOthSrc"
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(0).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 315, 60, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(1).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 375, 60, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(2).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 60, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(3).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 500, 60, 0)
                                    text = ""
                                    text = childnodeFSI.ChildNodes.Item(r).ChildNodes(4).InnerText
                                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 570, 60, 0)
                                Case "TotalCountryWise"
                                    ' For the second country block the totals are kept in the
                                    ' class fields countryTotal1–countryTotal4 and not drawn on
                                    ' this page.
                                    countryTotal1 = childnodeFSI.ChildNodes.Item(r).ChildNodes(0).InnerText
                                    countryTotal2 = childnodeFSI.ChildNodes.Item(r).ChildNodes(1).InnerText
                                    countryTotal3 = childnodeFSI.ChildNodes.Item(r).ChildNodes(2).InnerText
                                    countryTotal4 = childnodeFSI.ChildNodes.Item(r).ChildNodes(3).InnerText
                            End Select
                        Next
                    End If
                End If
            Else
                ' When the parent holds three or more children, the check fails before n is
                ' incremented. The note goes at y 250, and no block under that parent is drawn.
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Details as Attached", 250, 250, 0)
                Exit For
            End If
        Next
        ' Normal error handling is restored here, so a failure in EndText or while closing is
        ' raised to the caller.
        On Error GoTo 0
        ' EndText must run before the document closes. pdfDoc.Close writes the page to fileStream,
        ' then the stream is closed, and the reader is closed last because the imported page is
        ' copied from it while the document is written.
        cb.EndText()
        pdfDoc.Close()
        fileStream.Close()
        pdfReader.Close()
    End Sub

End Class
