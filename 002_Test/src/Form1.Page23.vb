Imports System.IO
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.Xml

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Draws page 23 of the template PDF at oldFile into a new one-page file named fileStr plus
    ''' "23.pdf". It then overlays values from xmlDoc: the ScheduleBFLA set-off rows, the
    ''' ScheduleCFL carry-forward rows and the ITRScheduleUD rows. Every position is in PDF points
    ''' from the bottom-left corner of the page.
    ''' </summary>
    Public Sub LoadPage23()
        ' pdfTmp is the page's direct content layer. Every template and text call in this method
        ' draws through it in the order made, so later calls land on top of earlier ones.
        Dim pdfTmp As PdfContentByte
        Dim rdr As PdfReader
        Dim doc As Document
        ' docSize fixes the page that the hard-coded x and y values below are measured on. They
        ' assume the new page has the size and rotation of page 1 of oldFile.
        Dim docSize As iTextSharp.text.Rectangle
        Dim newFileStream As FileStream
        ' pdfWrite ties doc to newFileStream and also supplies the imported page below. iTextSharp
        ' only lets a writer draw pages that it imported itself.
        Dim pdfWrite As PdfWriter
        ' page holds page 23 of oldFile as a template, which is drawn once beneath the values.
        Dim page As PdfImportedPage

        ' FileMode.Create below overwrites any existing file of this name.
        newFile = fileStr + "23.pdf"
        ' rdr keeps oldFile open for the whole method. It is closed only after doc.Close, because
        ' the writer still reads the imported page's content from it while the document is written
        ' out.
        rdr = New PdfReader(oldFile)
        ' The output page takes page 1's size and rotation, while the content imported below comes
        ' from page 23.
        docSize = rdr.GetPageSizeWithRotation(1)
        ' fontSize is not declared here, so this sets a member of the form. The method later
        ' changes it to 8 and then 10, and the last size reached stays in that member after the
        ' method returns.
        fontSize = 7
        ' The Document gets docSize as its page size. Nothing here starts a second page, so every
        ' value below is drawn on the one page of the new file.
        doc = New Document(docSize)
        ' No error trapping is active yet. If the file cannot be created, for example because it
        ' is open elsewhere, the exception goes back to the caller before any page is written.
        newFileStream = New FileStream(newFile, FileMode.Create, FileAccess.Write)

        ' The writer has to be attached before doc.Open so the page that opens is written to
        ' newFileStream.
        pdfWrite = PdfWriter.GetInstance(doc, newFileStream)
        ' Opening the document starts its first page, and everything drawn below goes onto that
        ' page.
        doc.Open()

        ' DirectContent draws at absolute page coordinates and ignores the document's margins.
        ' That is why the fixed x and y values below map straight onto the template's boxes.
        pdfTmp = pdfWrite.DirectContent
        ' The fill colour is what iTextSharp uses to paint ordinary text, so every value below
        ' prints in black.
        pdfTmp.SetColorFill(BaseColor.BLACK)
        ' iTextSharp refuses ShowTextAligned until a font and size have been set, so this call
        ' must stay ahead of the first text. bf is the font for every field on the page.
        pdfTmp.SetFontAndSize(bf, fontSize)
        ' PdfReader page numbers start at 1. This takes page 23 of oldFile whatever the new
        ' document's page count.
        page = pdfWrite.GetImportedPage(rdr, 23)
        ' Placed at 0,0 with no scaling and before any text, so the form sits underneath and the
        ' values print over it.
        pdfTmp.AddTemplate(page, 0, 0)


        ' Every ShowTextAligned call must fall between this BeginText and the EndText at the end
        ' of the method.
        pdfTmp.BeginText()
        ' Until EndText any statement that throws is skipped and the method carries on. A missing
        ' node makes .InnerText throw, which skips the assignment to strTemp, so strTemp is
        ' cleared before each read and the cell stays blank.
        On Error Resume Next
        
        ' currNode is reused throughout. It holds each ScheduleCFL row in turn, then serves as the
        ' For Each variable over the ScheduleUD rows, and inside that loop it is pointed at the
        ' ITRScheduleUD parent as well.
        Dim currNode As XmlNode
        ' strTemp carries one value at a time from the XML to ShowTextAligned. An empty string
        ' draws nothing visible, which is how a missing value ends up as a blank cell on the form.
        Dim strTemp As String

        ' ScheduleBFLA rows, one per income kind, 20 points apart from y 800. Columns are
        ' right-aligned, so x is where the number ends. The columns are 280
        ' IncOfCurYrUndHeadFromCYLA, 365 BFlossPrevYrUndSameHeadSetoff, 430
        ' BFUnabsorbedDeprSetoff, 500 BFAllUs35Cl4Setoff and 570 IncOfCurYrAfterSetOffBFLosses.
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCG15Per/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrUndHeadFromCYLA", nsmgr).InnerText
        ' strTemp has not been reset before this first read, so if the lookup fails it is still
        ' Nothing rather than an empty string. SelectSingleNode returns the first match in
        ' document order, so if the XML holds several ScheduleBFLA elements only the first one's
        ' values are drawn. strITRForm is put in front of every step name, and nsmgr is passed so
        ' that the XPath can resolve whatever prefix those names carry.
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 280, 800, 0)
        ' Clearing strTemp before a read means a node that fails to resolve prints as a blank
        ' field rather than the amount drawn just before it.
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCG15Per/" + strITRForm + "IncBFLA/" + strITRForm + "BFlossPrevYrUndSameHeadSetoff", nsmgr).InnerText
        ' The last argument of every ShowTextAligned call is the rotation in degrees, and 0 keeps
        ' the text level.
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 365, 800, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCG15Per/" + strITRForm + "IncBFLA/" + strITRForm + "BFUnabsorbedDeprSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 430, 800, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCG15Per/" + strITRForm + "IncBFLA/" + strITRForm + "BFAllUs35Cl4Setoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 500, 800, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCG15Per/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrAfterSetOffBFLosses", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 800, 0)

        strTemp = ""
        ' STCG30Per row, one 20-point step below the STCG15Per row (800 - 20 = 780), with the same
        ' five columns.
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCG30Per/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrUndHeadFromCYLA", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 280, 780, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCG30Per/" + strITRForm + "IncBFLA/" + strITRForm + "BFlossPrevYrUndSameHeadSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 365, 780, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCG30Per/" + strITRForm + "IncBFLA/" + strITRForm + "BFUnabsorbedDeprSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 430, 780, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCG30Per/" + strITRForm + "IncBFLA/" + strITRForm + "BFAllUs35Cl4Setoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 500, 780, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCG30Per/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrAfterSetOffBFLosses", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 780, 0)

        strTemp = ""
        ' STCGAppRate row at 760, the third of the evenly spaced rows.
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCGAppRate/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrUndHeadFromCYLA", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 280, 760, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCGAppRate/" + strITRForm + "IncBFLA/" + strITRForm + "BFlossPrevYrUndSameHeadSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 365, 760, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCGAppRate/" + strITRForm + "IncBFLA/" + strITRForm + "BFUnabsorbedDeprSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 430, 760, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCGAppRate/" + strITRForm + "IncBFLA/" + strITRForm + "BFAllUs35Cl4Setoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 500, 760, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "STCGAppRate/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrAfterSetOffBFLosses", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 760, 0)

        strTemp = ""
        ' LTCG10Per row at 740.
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "LTCG10Per/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrUndHeadFromCYLA", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 280, 740, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "LTCG10Per/" + strITRForm + "IncBFLA/" + strITRForm + "BFlossPrevYrUndSameHeadSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 365, 740, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "LTCG10Per/" + strITRForm + "IncBFLA/" + strITRForm + "BFUnabsorbedDeprSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 430, 740, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "LTCG10Per/" + strITRForm + "IncBFLA/" + strITRForm + "BFAllUs35Cl4Setoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 500, 740, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "LTCG10Per/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrAfterSetOffBFLosses", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 740, 0)

        strTemp = ""
        ' LTCG20Per row at 720. The next row, OthSrcExclRaceHorse, continues the 20-point step
        ' down to 700.
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "LTCG20Per/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrUndHeadFromCYLA", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 280, 720, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "LTCG20Per/" + strITRForm + "IncBFLA/" + strITRForm + "BFlossPrevYrUndSameHeadSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 365, 720, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "LTCG20Per/" + strITRForm + "IncBFLA/" + strITRForm + "BFUnabsorbedDeprSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 430, 720, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "LTCG20Per/" + strITRForm + "IncBFLA/" + strITRForm + "BFAllUs35Cl4Setoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 500, 720, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "LTCG20Per/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrAfterSetOffBFLosses", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 720, 0)

        strTemp = ""
        ' This row has no 365 column; only four values are drawn.
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "OthSrcExclRaceHorse/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrUndHeadFromCYLA", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 280, 700, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "OthSrcExclRaceHorse/" + strITRForm + "IncBFLA/" + strITRForm + "BFUnabsorbedDeprSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 430, 700, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "OthSrcExclRaceHorse/" + strITRForm + "IncBFLA/" + strITRForm + "BFAllUs35Cl4Setoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 500, 700, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "OthSrcExclRaceHorse/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrAfterSetOffBFLosses", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 700, 0)

        strTemp = ""
        ' This row sits 30 points below the previous one rather than 20.
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "ProfitFrmRaceHorse/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrUndHeadFromCYLA", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 280, 670, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "ProfitFrmRaceHorse/" + strITRForm + "IncBFLA/" + strITRForm + "BFlossPrevYrUndSameHeadSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 365, 670, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "ProfitFrmRaceHorse/" + strITRForm + "IncBFLA/" + strITRForm + "BFUnabsorbedDeprSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 430, 670, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "ProfitFrmRaceHorse/" + strITRForm + "IncBFLA/" + strITRForm + "BFAllUs35Cl4Setoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 500, 670, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "ProfitFrmRaceHorse/" + strITRForm + "IncBFLA/" + strITRForm + "IncOfCurYrAfterSetOffBFLosses", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 670, 0)

        strTemp = ""
        ' The totals row at y 650 fills only the three set-off columns. The final income figure
        ' goes on its own line at y 635.
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "TotalBFLossSetOff/" + strITRForm + "TotBFLossSetoff", nsmgr).InnerText
        ' The totals are read from TotalBFLossSetOff rather than from an IncBFLA element, and each
        ' lands under the matching set-off column of the rows above.
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 365, 650, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "TotalBFLossSetOff/" + strITRForm + "TotUnabsorbedDeprSetoff", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 430, 650, 0)
        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "TotalBFLossSetOff/" + strITRForm + "TotAllUs35cl4Setoff", nsmgr).InnerText
        ' TotAllUs35cl4Setoff has a lower-case c, unlike the per-row BFAllUs35Cl4Setoff. XPath
        ' name matching is case-sensitive, so the name has to stay exactly as the XML spells it.
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 500, 650, 0)

        strTemp = ""
        ' IncomeOfCurrYrAftCYLABFLA sits directly under ScheduleBFLA, one level higher than the
        ' per-row values. It is drawn in the 570 column 15 points below the totals row, at 650 -
        ' 15 = 635.
        strTemp = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleBFLA/" + strITRForm + "IncomeOfCurrYrAftCYLABFLA", nsmgr).InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 635, 0)

        ' The carry-forward table uses a larger font. Changing fontSize alone does nothing until
        ' SetFontAndSize is called again.
        fontSize = 8
        pdfTmp.SetFontAndSize(bf, fontSize)
        strTemp = ""
        ' One CarryFwdLossDetail per earlier year, oldest first, each row lower on the page. The
        ' columns are 200 DateOfFiling, 260 HPLossCF, 318 BusLossOthThanSpecLossCF, 360
        ' LossFrmSpecBusCF, 400 LossFrmSpecifiedBusCF, 465 STCGLossCF, 515 LTCGLossCF and 570
        ' OthSrcLossRaceHorseCF. Which columns a row fills is fixed here per year, not taken from
        ' the XML.
        currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCFL/" + strITRForm + "LossCFFromPrev8thYearFromAY/" + strITRForm + "CarryFwdLossDetail", nsmgr)
        ' CDate parses with the current culture, and the result is always written day first as
        ' dd/MM/yyyy. A value CDate cannot read throws, so the date cell stays blank from the
        ' reset above.
        strTemp = Format(CDate(currNode.Item(strITRForm & "DateOfFiling").InnerText), "dd/MM/yyyy")
        ' The 8th-year row fills only five of the eight columns: the date, 260, 318, 465 and 515.
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 200, 510, 0)
        strTemp = ""
        ' Item finds a child by its name as written in the XML, prefix included, and nsmgr plays
        ' no part. strITRForm therefore has to match the prefix the file itself uses. A missing
        ' child makes Item return Nothing, so .InnerText throws and only that cell stays blank.
        strTemp = currNode.Item(strITRForm & "HPLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 260, 510, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "BusLossOthThanSpecLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 318, 510, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "STCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 465, 510, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LTCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 515, 510, 0)

        strTemp = ""
        ' 7th-year row at y 490, 20 points below the 8th-year row, with the same five columns.
        currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCFL/" + strITRForm + "LossCFFromPrev7thYearFromAY/" + strITRForm + "CarryFwdLossDetail", nsmgr)
        strTemp = Format(CDate(currNode.Item(strITRForm & "DateOfFiling").InnerText), "dd/MM/yyyy")
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 200, 490, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "HPLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 260, 490, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "BusLossOthThanSpecLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 318, 490, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "STCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 465, 490, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LTCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 515, 490, 0)

        strTemp = ""
        ' 6th-year row at 475. From here on the gaps between rows shrink to about 15 points.
        currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCFL/" + strITRForm + "LossCFFromPrev6thYearFromAY/" + strITRForm + "CarryFwdLossDetail", nsmgr)
        strTemp = Format(CDate(currNode.Item(strITRForm & "DateOfFiling").InnerText), "dd/MM/yyyy")
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 200, 475, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "HPLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 260, 475, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "BusLossOthThanSpecLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 318, 475, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "STCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 465, 475, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LTCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 515, 475, 0)

        strTemp = ""
        ' 5th-year row at 460, still with the five columns of the earlier years.
        currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCFL/" + strITRForm + "LossCFFromPrev5thYearFromAY/" + strITRForm + "CarryFwdLossDetail", nsmgr)
        strTemp = Format(CDate(currNode.Item(strITRForm & "DateOfFiling").InnerText), "dd/MM/yyyy")
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 200, 460, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "HPLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 260, 460, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "BusLossOthThanSpecLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 318, 460, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "STCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 465, 460, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LTCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 515, 460, 0)

        strTemp = ""
        ' From this year on the row also fills LossFrmSpecBusCF at x 360.
        currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCFL/" + strITRForm + "LossCFFromPrev4thYearFromAY/" + strITRForm + "CarryFwdLossDetail", nsmgr)
        strTemp = Format(CDate(currNode.Item(strITRForm & "DateOfFiling").InnerText), "dd/MM/yyyy")
        ' 4th-year row at 447, 13 points below the previous row. The spacing is uneven from row to
        ' row, so each y is set individually rather than by a fixed step.
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 200, 447, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "HPLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 260, 447, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "BusLossOthThanSpecLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 318, 447, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 360, 447, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "STCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 465, 447, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LTCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 515, 447, 0)

        strTemp = ""
        ' 3rd-year row at 433, with the same six columns as the 4th year.
        currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCFL/" + strITRForm + "LossCFFromPrev3rdYearFromAY/" + strITRForm + "CarryFwdLossDetail", nsmgr)
        strTemp = Format(CDate(currNode.Item(strITRForm & "DateOfFiling").InnerText), "dd/MM/yyyy")
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 200, 433, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "HPLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 260, 433, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "BusLossOthThanSpecLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 318, 433, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 360, 433, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "STCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 465, 433, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LTCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 515, 433, 0)

        strTemp = ""
        ' The two latest years also fill x 400 and x 570.
        currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCFL/" + strITRForm + "LossCFFromPrev2ndYearFromAY/" + strITRForm + "CarryFwdLossDetail", nsmgr)
        ' 2nd-year row at 417, the first row to fill all eight columns.
        strTemp = Format(CDate(currNode.Item(strITRForm & "DateOfFiling").InnerText), "dd/MM/yyyy")
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 200, 417, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "HPLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 260, 417, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "BusLossOthThanSpecLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 318, 417, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 360, 417, 0)
        strTemp = ""
        ' LossFrmSpecifiedBusCF at 400 and LossFrmSpecBusCF at 360 are different child names. Item
        ' matches names exactly, so swapping them would move values between the two columns.
        strTemp = currNode.Item(strITRForm & "LossFrmSpecifiedBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 400, 417, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "STCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 465, 417, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LTCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 515, 417, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "OthSrcLossRaceHorseCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 417, 0)

        strTemp = ""
        ' Previous-year row at 403, filling all eight columns like the 2nd-year row.
        currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCFL/" + strITRForm + "LossCFFromPrevYrToAY/" + strITRForm + "CarryFwdLossDetail", nsmgr)
        strTemp = Format(CDate(currNode.Item(strITRForm & "DateOfFiling").InnerText), "dd/MM/yyyy")
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 200, 403, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "HPLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 260, 403, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "BusLossOthThanSpecLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 318, 403, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 360, 403, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecifiedBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 400, 403, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "STCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 465, 403, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LTCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 515, 403, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "OthSrcLossRaceHorseCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 403, 0)

        strTemp = ""
        ' The summary rows from here on have no filing date, so the 200 column stays empty.
        currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCFL/" + strITRForm + "TotalOfBFLossesEarlierYrs/" + strITRForm + "LossSummaryDetail", nsmgr)
        ' LossSummaryDetail replaces CarryFwdLossDetail here, but the same child names are read,
        ' so the same seven value columns are filled at y 385.
        strTemp = currNode.Item(strITRForm & "HPLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 260, 385, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "BusLossOthThanSpecLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 318, 385, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 360, 385, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecifiedBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 400, 385, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "STCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 465, 385, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LTCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 515, 385, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "OthSrcLossRaceHorseCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 385, 0)

        strTemp = ""
        ' AdjTotBFLossInBFLA row at 370, 15 points under the earlier-years total.
        currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCFL/" + strITRForm + "AdjTotBFLossInBFLA/" + strITRForm + "LossSummaryDetail", nsmgr)
        strTemp = currNode.Item(strITRForm & "HPLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 260, 370, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "BusLossOthThanSpecLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 318, 370, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 360, 370, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecifiedBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 400, 370, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "STCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 465, 370, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LTCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 515, 370, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "OthSrcLossRaceHorseCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 370, 0)

        strTemp = ""
        ' CurrentAYloss row at 340, leaving a 30-point gap below the previous summary row.
        currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCFL/" + strITRForm + "CurrentAYloss/" + strITRForm + "LossSummaryDetail", nsmgr)
        strTemp = currNode.Item(strITRForm & "HPLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 260, 340, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "BusLossOthThanSpecLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 318, 340, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 360, 340, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecifiedBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 400, 340, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "STCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 465, 340, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LTCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 515, 340, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "OthSrcLossRaceHorseCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 340, 0)

        strTemp = ""
        ' TotalLossCFSummary is the last row of this table, at 315.
        currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCFL/" + strITRForm + "TotalLossCFSummary/" + strITRForm + "LossSummaryDetail", nsmgr)
        strTemp = currNode.Item(strITRForm & "HPLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 260, 315, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "BusLossOthThanSpecLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 318, 315, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 360, 315, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LossFrmSpecifiedBusCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 400, 315, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "STCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 465, 315, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "LTCGLossCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 515, 315, 0)
        strTemp = ""
        strTemp = currNode.Item(strITRForm & "OthSrcLossRaceHorseCF").InnerText
        pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 315, 0)

        ' ScheduleUD rows are drawn at size 10.
        fontSize = 10
        pdfTmp.SetFontAndSize(bf, fontSize)
        ' y is the baseline of the current ScheduleUD row. It only moves down after a row has been
        ' fully drawn.
        Dim y As Double
        ' x is set back to 150 at the start of each pass and grows left to right across one row.
        Dim x As Double
        ' The first row is at y 170 and each later row 15 points lower. The third row lands at 170
        ' - 2 × 15 = 140.
        y = 170
        ' With no ScheduleUD nodes the loop body never runs. Neither the rows nor the totals and
        ' current-year balances below are drawn.
        For Each currNode In xmlDoc.SelectNodes("//" & strITRForm & "ITRScheduleUD/" + strITRForm + "ScheduleUD", nsmgr)
            ' Columns step right from 150 by 75, 85, 65, 70, 75 and 55, giving right edges 150,
            ' 225, 310, 375, 445, 520 and 575. The totals row below reuses the last six of these.
            x = 150
            ' The count covers every child of ITRScheduleUD, not only the ScheduleUD rows. For
            ' rows under one parent the test gives the same answer on each pass. Either all rows
            ' are drawn, or the note is written on the first pass and nothing else from this loop
            ' is.
            If currNode.ParentNode.ChildNodes.Count <= 14 Then
                ' Suppose the eight total and balance elements read later in this loop are also
                ' children of ITRScheduleUD. Then at most 14 - 8 = 6 rows reach this branch, and
                ' the sixth is drawn at 170 - 5 × 15 = 95, the y of the totals line. ChildNodes
                ' also counts comments, and any whitespace nodes kept when the XML was loaded.
                strTemp = ""
                ' AssYr is printed exactly as read, right-aligned at x 150, with no date or number
                ' formatting.
                strTemp = currNode.Item(strITRForm & "AssYr").InnerText
                pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, x, y, 0)
                strTemp = ""
                x = x + 75
                ' AmtBFUD ends at 225, the same right edge as the TotBFUDepritAmt total.
                strTemp = currNode.Item(strITRForm & "AmtBFUD").InnerText
                pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, x, y, 0)
                strTemp = ""
                x = x + 85
                ' AmtDeprSOCY ends at 310, matching TotCurYrdepritSetoffInc in the totals line.
                strTemp = currNode.Item(strITRForm & "AmtDeprSOCY").InnerText
                pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, x, y, 0)
                strTemp = ""
                x = x + 65
                ' BalCFNY ends at 375, in line with both TotDepritBalCFNY and CurBalCFNY.
                strTemp = currNode.Item(strITRForm & "BalCFNY").InnerText
                pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, x, y, 0)
                strTemp = ""
                x = x + 70
                strTemp = currNode.Item(strITRForm & "AmtBFUAllow").InnerText
                pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, x, y, 0)
                strTemp = ""
                x = x + 75
                strTemp = currNode.Item(strITRForm & "AmtAllowSOCY").InnerText
                pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, x, y, 0)
                strTemp = ""
                x = x + 55
                ' AllowBalCFNY ends at 575, in line with TotalBalCFNY and CurAllowBalCFNY.
                strTemp = currNode.Item(strITRForm & "AllowBalCFNY").InnerText
                pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, x, y, 0)
                strTemp = ""
                ' Only this branch moves y down, so rows stack from 170 downward. The Else branch
                ' leaves the loop without stepping.
                y = y - 15
            Else
                ' Left-aligned, so x 250 is where the text starts.
                pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Details as Attached", 250, 150, 0)
                ' The note is drawn at size 10, the font size still in force from before the loop.
                Exit For
            End If
            ' Assigning currNode here does not disturb the For Each, which takes the next row from
            ' its own enumerator. This block runs on every pass, drawing the same values at the
            ' same spots once per row.
            currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ITRScheduleUD", nsmgr)
            ' The totals are looked up by child name on the first ITRScheduleUD element. A missing
            ' total makes only its own statement throw, so only that cell stays blank.
            strTemp = currNode.Item(strITRForm & "TotBFUDepritAmt").InnerText
            pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 225, 95, 0)
            strTemp = ""
            strTemp = currNode.Item(strITRForm & "TotCurYrdepritSetoffInc").InnerText
            pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 310, 95, 0)
            strTemp = ""
            strTemp = currNode.Item(strITRForm & "TotDepritBalCFNY").InnerText
            pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 375, 95, 0)
            strTemp = ""
            strTemp = currNode.Item(strITRForm & "TotBFUAllowAmt").InnerText
            pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 445, 95, 0)
            strTemp = ""
            strTemp = currNode.Item(strITRForm & "TotCurYrAllowSetoffInc").InnerText
            pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 520, 95, 0)
            strTemp = ""
            strTemp = currNode.Item(strITRForm & "TotalBalCFNY").InnerText
            pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 575, 95, 0)

            ' y 190 lies above the first row at 170.
            currNode = xmlDoc.SelectSingleNode("//" & strITRForm & "ITRScheduleUD", nsmgr)
            strTemp = ""
            ' CurBalCFNY is drawn at the 375 right edge used by the rows' BalCFNY. CurAllowBalCFNY
            ' at 575 likewise lines up with AllowBalCFNY.
            strTemp = currNode.Item(strITRForm & "CurBalCFNY").InnerText
            pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 375, 190, 0)
            strTemp = ""
            strTemp = currNode.Item(strITRForm & "CurAllowBalCFNY").InnerText
            pdfTmp.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 575, 190, 0)

        Next
        ' From here on errors are no longer skipped. A failure in EndText, or in closing the
        ' document, stream or reader, goes back to the caller.
        On Error GoTo 0
        ' EndText must come before doc.Close so the text block opened by BeginText is closed
        ' inside the page content.
        pdfTmp.EndText()
        ' Closing the document writes out the PDF, so it has to happen before the stream is closed
        ' or the file is left incomplete.
        doc.Close()
        newFileStream.Close()
        ' rdr is closed last, once the writer has finished with the page it imported from it.
        rdr.Close()
    End Sub
End Class
