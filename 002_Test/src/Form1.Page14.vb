' Copies page 14 of a PDF template into a new one-page PDF and fills it with values read from an
' XML document. LoadPage14 places the imported page as a background, then writes text at fixed
' coordinates on top of it. The text covers the third property under ScheduleHP, the ScheduleHP
' totals and the CorpScheduleBP business-income figures. It depends on class-level state that must
' be ready before the call: xmlDoc, nsmgr, the element prefix strITRForm, font bf, image img,
' nodeList, oldFile and the output prefix fileStr. Lookups run under On Error Resume Next, so a
' missing element leaves its field blank and does not stop the page.
Imports System.IO
Imports itextsharp.text
Imports itextsharp.text.pdf
Imports System.Xml
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Writes fileStr + "14.pdf" and replaces any existing file of that name. The output page takes
    ''' the size and rotation of page 1 of the template, not of page 14.
    ''' </summary>
    Public Sub LoadPage14()
        Dim c1 As Integer
        Dim strTempValue As String
        Dim chldNode As XmlNode
        Dim chldNode1 As Object
        Dim directcontent As PdfContentByte
        Dim page As PdfImportedPage
        Dim reader As PdfReader
        Dim fs As FileStream
        Dim rect As iTextSharp.text.Rectangle
        Dim doc As Document
        Dim writer As PdfWriter
        ' Double rather than Integer because the tenant PAN boxes advance by 17.5 points.
        Dim i As Double

        newFile = fileStr + "14.pdf"
        ' fontSize is a class-level field, so this method resets it to 10 and does not inherit a
        ' size left by another page loader.
        fontSize = 10
        reader = New PdfReader(oldFile)
        rect = reader.GetPageSizeWithRotation(1)
        c1 = 0
        doc = New Document(rect)
        ' FileMode.Create truncates an existing file. Errors opening the template or the output
        ' file are raised, because Resume Next is only switched on further down.
        fs = New FileStream(newFile, FileMode.Create, FileAccess.Write)

        Dim Ds As DataSet
        writer = PdfWriter.GetInstance(doc, fs)
        ' The document must be open before DirectContent and GetImportedPage are used.
        doc.Open()

        directcontent = writer.DirectContent

        page = writer.GetImportedPage(reader, 14)
        ' The imported page is drawn unscaled at the origin, so every coordinate below refers to
        ' the template's own layout.
        directcontent.AddTemplate(page, 0, 0)

        directcontent.SetColorFill(BaseColor.BLACK)
        directcontent.SetFontAndSize(bf, fontSize)

        Ds = New DataSet

        ' From here to On Error GoTo 0, any failing statement is skipped and the next one runs.
        ' Each field resets strTempValue to "" before its lookup, so a lookup that throws draws a
        ' blank instead of repeating the previous field's value at the new position.
        On Error Resume Next
        Ds.ReadXml(New XmlNodeReader(nodeList.Item(0)))
        ' All ShowTextAligned calls must sit between this BeginText and the EndText at the end of
        ' the method.
        directcontent.BeginText()
        c1 = 0
        ' Counts PropertyDetails elements and stops at the third. After Exit For, chldNode still
        ' refers to that third element. With only two properties, c1 ends at 2 and the whole
        ' property block below is skipped.
        For Each chldNode In (xmlDoc.SelectNodes("//" + strITRForm + "ScheduleHP/" + strITRForm + "PropertyDetails", nsmgr))
            c1 = c1 + 1
            If c1 = 3 Then
                Exit For
            End If
        Next
        If c1 = 3 Then

            ' The property header fields use 6 points so that names and PANs fit their boxes.
            fontSize = 6
            directcontent.SetFontAndSize(bf, fontSize)

            strTempValue = ""
            strTempValue = chldNode.SelectSingleNode(strITRForm + "AsseseeShareProperty", nsmgr).InnerText
            ' For ShowTextAligned the first argument is the alignment (0 left, 1 centre, 2 right),
            ' x and y are points from the lower-left corner, and the last argument is the
            ' rotation.
            directcontent.ShowTextAligned(0, strTempValue, 275, 800, 0)
            c1 = 0
            ' Only the first two co-owners are drawn, on rows y=770 and y=750. Any further
            ' CoOwners elements are counted but not printed.
            For Each chldNode1 In chldNode.SelectNodes(strITRForm + "CoOwners", nsmgr)
                c1 = c1 + 1
                If c1 = 1 Then
                    strTempValue = ""
                    strTempValue = chldNode1.SelectSingleNode(strITRForm + "NameCoOwner", nsmgr).InnerText
                    directcontent.ShowTextAligned(0, strTempValue, 95, 770, 0)
                    strTempValue = ""
                    strTempValue = chldNode1.SelectSingleNode(strITRForm + "PAN_CoOwner", nsmgr).InnerText
                    directcontent.ShowTextAligned(0, strTempValue, 270, 770, 0)
                    strTempValue = ""
                    strTempValue = chldNode1.SelectSingleNode(strITRForm + "PercentShareProperty", nsmgr).InnerText
                    directcontent.ShowTextAligned(0, strTempValue, 420, 770, 0)
                End If
                If c1 = 2 Then
                    strTempValue = ""
                    strTempValue = chldNode1.SelectSingleNode(strITRForm + "NameCoOwner", nsmgr).InnerText
                    directcontent.ShowTextAligned(0, strTempValue, 95, 750, 0)
                    strTempValue = ""
                    strTempValue = chldNode1.SelectSingleNode(strITRForm + "PAN_CoOwner", nsmgr).InnerText
                    directcontent.ShowTextAligned(0, strTempValue, 270, 750, 0)
                    strTempValue = ""
                    strTempValue = chldNode1.SelectSingleNode(strITRForm + "PercentShareProperty", nsmgr).InnerText
                    directcontent.ShowTextAligned(0, strTempValue, 420, 750, 0)
                End If
            Next
            strTempValue = ""
            strTempValue = chldNode.SelectSingleNode(strITRForm + "ifLetOut", nsmgr).InnerText
            ' Only the exact text "Y" triggers the image. doc.Add draws img at its absolute
            ' position (148,735) on this page.
            If strTempValue = "Y" Then
                img.SetAbsolutePosition(148, 735)
                doc.Add(img)
            End If
            strTempValue = ""
            strTempValue = chldNode.SelectSingleNode(strITRForm + "NameofTenant", nsmgr).InnerText
            ' The tenant name is centred on x=270.
            directcontent.ShowTextAligned(1, strTempValue, 270, 720, 0)
            strTempValue = ""
            i = 410
            strTempValue = chldNode.SelectSingleNode(strITRForm + "PANofTenant", nsmgr).InnerText
            ' Draws the PAN one character per box, each centred: x=410 for the first character,
            ' 427.5 for the second, up to 410+9×17.5=567.5 for the tenth. If the PAN is shorter
            ' than ten characters, Chars throws for the missing positions and the error is
            ' skipped. i still advances, so the remaining boxes stay empty.
            For c1 = 0 To 9
                directcontent.ShowTextAligned(1, strTempValue.Chars(c1), i, 720, 0)
                i = i + 17.5
            Next
            ' Nine points then applies to every later field on the page. When there is no third
            ' property, the later fields keep the 10 points set at the start.
            fontSize = 9
            directcontent.SetFontAndSize(bf, fontSize)

            strTempValue = ""
            ' Rent amounts are right-aligned, with right edges at x=550 and x=440 forming two
            ' columns.
            strTempValue = chldNode.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "AnnualLetableValue", nsmgr).InnerText
            directcontent.ShowTextAligned(2, strTempValue, 550, 700, 0)
            strTempValue = ""
            strTempValue = chldNode.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "RentNotRealized", nsmgr).InnerText
            directcontent.ShowTextAligned(2, strTempValue, 440, 680, 0)
            strTempValue = ""
            strTempValue = chldNode.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "LocalTaxes", nsmgr).InnerText
            directcontent.ShowTextAligned(2, strTempValue, 440, 670, 0)
            strTempValue = ""
            strTempValue = chldNode.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "TotalUnrealizedAndTax", nsmgr).InnerText
            directcontent.ShowTextAligned(2, strTempValue, 440, 655, 0)

            strTempValue = ""
            strTempValue = chldNode.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "BalanceALV", nsmgr).InnerText
            directcontent.ShowTextAligned(2, strTempValue, 550, 645, 0)

            strTempValue = ""
            strTempValue = chldNode.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "AnnualOfPropOwned", nsmgr).InnerText
            directcontent.ShowTextAligned(2, strTempValue, 550, 630, 0)
            strTempValue = ""
            strTempValue = chldNode.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "ThirtyPercentOfBalance", nsmgr).InnerText
            directcontent.ShowTextAligned(2, strTempValue, 440, 620, 0)
            strTempValue = ""
            strTempValue = chldNode.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "IntOnBorwCap", nsmgr).InnerText
            directcontent.ShowTextAligned(2, strTempValue, 440, 610, 0)
            strTempValue = ""
            strTempValue = chldNode.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "TotalDeduct", nsmgr).InnerText
            directcontent.ShowTextAligned(2, strTempValue, 550, 595, 0)
            strTempValue = ""
            strTempValue = chldNode.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "IncomeOfHP", nsmgr).InnerText
            directcontent.ShowTextAligned(2, strTempValue, 550, 582, 0)
            strTempValue = ""

        End If
        ' These ScheduleHP totals are drawn whether or not a third property exists. The "//" path
        ' searches the whole document, and SelectSingleNode returns the first match.
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleHP/" + strITRForm + "RentOfEarlierYrSec25AandAA", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 550, 560, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleHP/" + strITRForm + "RentArearsSec25BAfter30pcDeduct", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 550, 545, 0)

        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleHP/" + strITRForm + "TotalIncomeChargeableUnHP", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 550, 535, 0)

        strTempValue = ""
        ' CorpScheduleBP figures are right-aligned in columns ending at x=550, 450 and 350, moving
        ' down the page from y=480 to y=55.
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "ProfBfrTaxPL", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 550, 480, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "NetPLFromSpecBus", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 465, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "NetProfLossSpecifiedBus", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 445, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "IncRecCredPLOthHeadDtls/" + strITRForm + "HouseProperty", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 425, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "IncRecCredPLOthHeadDtls/" + strITRForm + "CapitalGains", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 410, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "IncRecCredPLOthHeadDtls/" + strITRForm + "OtherSources", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 395, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "PLUs44sChapXIIG", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 375, 0)
        strTempValue = ""
        ' IncCredPL items use the leftmost column, whose right edge is at x=350.
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "IncCredPL/" + strITRForm + "FirmShareInc", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 350, 335, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "IncCredPL/" + strITRForm + "AOPBOISharInc", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 350, 325, 0)
        strTempValue = ""
        strTempValue = ""
        directcontent.ShowTextAligned(2, strTempValue, 350, 290, 0)
        strTempValue = ""
        strTempValue = ""
        directcontent.ShowTextAligned(2, strTempValue, 350, 275, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "IncCredPL/" + strITRForm + "OthExempInc", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 350, 265, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "IncCredPL/" + strITRForm + "TotExempInc", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 250, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "BalancePLOthThanSpecBus", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 550, 240, 0)

        strTempValue = ""
        ' HouseProperty, CapitalGains and OtherSources appear under both IncRecCredPLOthHeadDtls
        ' and ExpDebToPLOthHeadDtls. The parent element in the path decides which of the two is
        ' read.
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "ExpDebToPLOthHeadDtls/" + strITRForm + "HouseProperty", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 225, 0)


        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "ExpDebToPLOthHeadDtls/" + strITRForm + "CapitalGains", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 210, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "ExpDebToPLOthHeadDtls/" + strITRForm + "OtherSources", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 195, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "ExpDebToPLExemptInc", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 180, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "TotExpDebPL", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 160, 0)

        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "AdjustedPLOthThanSpecBus", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 550, 150, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "DepreciationDebPLCosAct", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 550, 140, 0)

        strTempValue = ""
        ' DepreciationAllowUs32_1_ii is drawn above DepreciationAllowUs32_1_i (y=110 against
        ' y=90), following the template's row order rather than the element names.
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "DepreciationAllowITAct32/" + strITRForm + "DepreciationAllowUs32_1_ii", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 110, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "DepreciationAllowITAct32/" + strITRForm + "DepreciationAllowUs32_1_i", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 450, 90, 0)

        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "DepreciationAllowITAct32/" + strITRForm + "TotDeprAllowITAct", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 550, 70, 0)
        strTempValue = ""
        strTempValue = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusinessIncOthThanSpec/" + strITRForm + "AdjustPLAfterDeprOthSpecInc", nsmgr).InnerText
        directcontent.ShowTextAligned(2, strTempValue, 550, 55, 0)
        strTempValue = ""
        ' Restores normal error handling, so a failure in EndText or in closing the document or
        ' files is raised to the caller.
        On Error GoTo 0
        ' The text object must be ended before the document closes. doc.Close then finishes
        ' writing the PDF into fs.
        directcontent.EndText()
        doc.Close()
        ' The stream is closed after the document has flushed to it, and the template reader is
        ' released last.
        fs.Close()
        reader.Close()
    End Sub
End Class
