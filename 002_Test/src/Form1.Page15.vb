' Produces a filled copy of page 15 of the PDF named by oldFile, saved as fileStr plus "15.pdf".
' LoadPage15 copies that source page onto a new one-page document. It then reads values from the
' shared xmlDoc and writes each one right-aligned at a fixed point on top of the page. The call
' depends on form-level state that must already be set: oldFile, fileStr, bf, xmlDoc, nsmgr and
' strITRForm. It also overwrites the shared newFile and fontSize.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens the source, output file and writer, then draws the imported page followed by about
    ''' three dozen XML values. Finally it closes the document, the stream and the reader, in that
    ''' order.
    ''' </summary>
    Sub LoadPage15()

        ' The output name is the shared prefix plus the page number, so a fileStr of "Out" gives
        ' "Out15.pdf".
        newFile = fileStr + "15.pdf"
        fontSize = 10


        Dim cb As PdfContentByte
        Dim reader As pdf.PdfReader = New PdfReader(oldFile)
        ' The new page takes the size and rotation of source page 1, not page 15, so both pages
        ' are expected to match.
        Dim pageSize As Rectangle = reader.GetPageSizeWithRotation(1)

        Dim document As New Document(pageSize)
        ' FileMode.Create replaces any earlier output with the same name.
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As PdfWriter = PdfWriter.GetInstance(document, fs)
        Dim page As pdf.PdfImportedPage

        Dim out As String

        ' The document is opened before the writer's DirectContent is used for drawing.
        document.Open()
        cb = writer.DirectContent

        cb.SetColorFill(BaseColor.BLACK)
        cb.SetFontAndSize(bf, fontSize)

        ' Page numbers here start at 1, so 15 is the fifth-from-twentieth page of the source. This
        ' runs before error trapping starts, so a source with fewer pages raises the error to the
        ' caller.
        page = writer.GetImportedPage(reader, 15)
        ' The imported page is placed at the origin as a full-page underlay, so text drawn
        ' afterwards sits on top of it.
        cb.AddTemplate(page, 0.0F, 0.0F)


        cb.BeginText()
        ' From here, a failing statement is skipped. If SelectSingleNode finds no node, reading
        ' InnerText fails and out keeps its previous content. Because each draw is a separate
        ' statement, the following ShowTextAligned still runs with that content.
        On Error Resume Next
        ' The path is built from the prefix, resolved through nsmgr, for example
        ' "//p:CorpScheduleBP/p:BusinessIncOthThanSpec/p:AmtDebPLDisallowUs36" when strITRForm is
        ' "p:". A leading "//" searches the whole document and takes the first match only.
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "AmtDebPLDisallowUs36", nsmgr).InnerText
        ' With ALIGN_RIGHT, x=450 is where the text ends, so figures of any length line up on
        ' their right edge. The y value is measured up from the bottom of the page, in points.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 770, 0)
        ' Clearing out after each draw means a missing node leaves the next position blank instead
        ' of repeating the value just printed.
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "AmtDebPLDisallowUs37", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 750, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "AmtDebPLDisallowUs40", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 725, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "AmtDebPLDisallowUs40A", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 705, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "AmtDebPLDisallowUs43B", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 685, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "InterestDisAllowUs23SMEAct", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 660, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemIncUs41", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 640, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemIncUs3380HHD80IA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 620, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemIncUs43CA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 605, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "OthItemDisallowUs28To44DA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 590, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "AnyOthIncNotInclInExpDisallowPL", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 565, 0)
        out = ""
        ' Values drawn at x=550 line up in a column to the right of the x=450 items.
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "TotAfterAddToPLDeprOthSpecInc", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 550, 535, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeductUs32_1_iii", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 520, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DebPLUs35ExcessAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 490, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "AmtDisallUs40NowAllow", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 450, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "AmtDisallUs43BNowAllow", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 420, 0)
        out = ""
        ' These three values sit one level deeper, under the DeductUs35AC element, so the path has
        ' an extra step.
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeductUs35AC/" & strITRForm & "DebPL35ACAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 380, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeductUs35AC/" & strITRForm & "AmtAllowUs35ACt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 365, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeductUs35AC/" & strITRForm & "ExcessAmtDeduct35AC", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 350, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "AnyOthAmtAllDeduct", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 330, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "TotDeductionAmts", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 550, 315, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "PLAftAdjDedBusOthThanSpec", nsmgr).InnerText
        ' The y values go down the page with uneven gaps, 10 to 40 points, presumably to follow
        ' the spacing of the printed rows. Moving a field means changing only its x and y.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 550, 305, 0)
        out = ""
        ' This group reads the children of DeemedProfitBusUs, drawn from y=275 down to y=145.
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemedProfitBusUs/" & strITRForm & "Section44AD", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 275, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemedProfitBusUs/" & strITRForm & "Section44AE", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 260, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemedProfitBusUs/" & strITRForm & "Section44B", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 245, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemedProfitBusUs/" & strITRForm & "Section44BB", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 235, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemedProfitBusUs/" & strITRForm & "Section44BBA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 220, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemedProfitBusUs/" & strITRForm & "Section44BBB", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 205, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemedProfitBusUs/" & strITRForm & "Section44D", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 190, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemedProfitBusUs/" & strITRForm & "Section44DA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 175, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemedProfitBusUs/" & strITRForm & "FirstSchTAct", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 450, 160, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "DeemedProfitBusUs/" & strITRForm & "TotDeemedProfitBusUs", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 550, 145, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "NetPLAftAdjBusOthThanSpec", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 550, 130, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "BusinessIncOthThanSpec/" & strITRForm & "NetPLBusOthThanSpec7A7B7C", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 550, 110, 0)
        out = ""
        ' The last two values come from the SpecBusinessInc sibling rather than
        ' BusinessIncOthThanSpec, near the bottom edge of the page.
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "SpecBusinessInc/" & strITRForm & "NetPLFrmSpecBus", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 550, 65, 0)
        out = ""
        out = xmlDoc.SelectSingleNode("//" & strITRForm & "CorpScheduleBP/" & strITRForm & "SpecBusinessInc/" & strITRForm & "AdditionUs28to44DA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, out, 550, 55, 0)
        out = ""

        ' Normal error handling is restored, so failures while closing the output reach the caller
        ' instead of being skipped.
        On Error GoTo 0
        cb.EndText()
        ' Closing the document finishes writing the PDF to the stream. The stream is closed next,
        ' and then the reader is released from oldFile.
        document.Close()
        fs.Close()
        reader.Close()
    End Sub
End Class
