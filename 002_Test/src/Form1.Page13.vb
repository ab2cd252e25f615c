' Builds page 13 of the filled return as its own PDF. The blank page 13 of the template in oldFile
' is laid down as a background. Values from xmlDoc are then drawn over it at fixed coordinates,
' and the result is written to fileStr followed by "13.pdf". The verification block is drawn
' first, then up to three ScheduleHP PropertyDetails entries, each in its own band lower on the
' page. The routine uses Form-level fields it does not declare (xmlDoc, nsmgr, strITRForm, bf,
' img, nodeList, oldFile, fileStr, newFile, fontSize) and runs under On Error Resume Next, so a
' missing node or a short value is skipped instead of stopping the page.
Imports System.Xml
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Page 13"
    ''' <summary>
    ''' Coordinates are PDF points measured from the bottom-left corner, so a smaller y is lower on
    ''' the page. Every position is hard-coded and has to match the boxes on the template's page 13.
    ''' </summary>
    Sub LoadPage13()
        newFile = fileStr + "13.pdf"
        fontSize = 10
        Dim pdfReader As New PdfReader(oldFile)
        ' The output page takes its size and rotation from page 1 of the template, while the
        ' background imported below is page 13. Both pages need the same dimensions for the
        ' overlay to line up.
        Dim size As Rectangle = pdfReader.GetPageSizeWithRotation(1)
        Dim doc As New Document(size)
        Dim stream As FileStream = New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, stream)
        doc.Open()
        ' Text drawn through DirectContent appears above the imported page, because AddTemplate is
        ' called first on this same content byte.
        Dim cb As PdfContentByte = writer.DirectContent
        Dim strText As String

        cb.SetColorFill(BaseColor.BLACK)
        cb.SetFontAndSize(bf, fontSize)
        Dim dsXml As New DataSet
        On Error Resume Next
        dsXml.ReadXml(New XmlNodeReader(nodeList.Item(0)))
        On Error GoTo 0
        ' GetImportedPage numbers pages from 1, so 13 is the template page this routine fills.
        ' Placing it at 0,0 covers the whole output page.
        Dim page13 As PdfImportedPage = writer.GetImportedPage(pdfReader, 13)
        cb.AddTemplate(page13, 0, 0)
        cb.BeginText()
        ' From here to the On Error GoTo 0 near the end, any statement that raises is skipped. The
        ' usual case is SelectSingleNode returning Nothing, whose InnerText raises. strText then
        ' keeps its previous value, which is why it is reset to an empty string after each draw: a
        ' failed lookup then draws nothing instead of repeating the last field.
        On Error Resume Next

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "Verification/" + strITRForm + "Declaration/" + strITRForm + "AssesseeVerName", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 80, 790, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "Verification/" + strITRForm + "Declaration/" + strITRForm + "FatherName", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 70, 780, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "Verification/" + strITRForm + "Declaration/" + strITRForm + "AssesseeVerPAN", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 430, 780, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "Verification/" + strITRForm + "Declaration/" + strITRForm + "Capacity", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 350, 735, 0)
        strText = ""

        ' Place and Date sit directly under Verification rather than under Declaration, so their
        ' paths are one step shorter.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "Verification/" + strITRForm + "Place", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 80, 710, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "Verification/" + strITRForm + "Date", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 300, 710, 0)
        strText = ""

        Dim count As Integer = 0
        Dim node1 As XmlNode

        ' The loop exits on its first pass, which leaves node1 on the first PropertyDetails
        ' element. This block has no count check. With no such element node1 stays Nothing, every
        ' lookup below raises and is skipped, and only empty text is drawn.
        For Each node1 In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleHP/" + strITRForm + "PropertyDetails", nsmgr)
            count = 1
            If count = 1 Then
                Exit For
            End If
        Next

        ' The address, co-owner and tenant fields use a 6-point font. The rent amounts further
        ' down switch to 9 points.
        fontSize = 6
        cb.SetFontAndSize(bf, fontSize)
        strText = node1.SelectSingleNode(strITRForm + "AddressDetail/" + strITRForm + "AddrDetail", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 90, 660, 0)
        strText = ""
        strText = node1.SelectSingleNode(strITRForm + "AddressDetail/" + strITRForm + "CityOrTownOrDistrict", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 265, 660, 0)
        strText = ""

        Dim d1 As String = node1.SelectSingleNode(strITRForm + "AddressDetail/" + strITRForm + "StateCode", nsmgr).InnerText

        ' DecodeState turns the state code read from the XML into the text printed in the state
        ' box.
        strText = DecodeState(d1)

        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 405, 660, 0)
        strText = ""
        strText = node1.SelectSingleNode(strITRForm + "AddressDetail/" + strITRForm + "PinCode", nsmgr).InnerText
        ' spacepin is declared As Object, so its additions are late-bound. It holds integers here
        ' and becomes a Double once 17.5 is added in the tenant PAN loop. The six PIN characters
        ' are centred in separate boxes 15 points apart, at x = 490, 505, 520, 535, 550 and 565.
        Dim spacepin As Object = 490
        For count = 0 To 5
            ' If the PIN has fewer than six characters, Chars raises for the missing indexes.
            ' Resume Next continues with the increment, so the trailing boxes stay empty and the
            ' earlier characters keep their positions.
            cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, strText.Chars(count), spacepin, 650, 0)
            spacepin = spacepin + 15
        Next
        strText = ""

        strText = node1.SelectSingleNode(strITRForm + "AsseseeShareProperty", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 270, 610, 0)
        strText = ""

        ' Only the exact strings YES and NO place the image, at one of two x positions on the same
        ' row. Any other value leaves both boxes unmarked.
        strText = node1.SelectSingleNode(strITRForm + "PropCoOwnedFlg", nsmgr).InnerText
        If strText = "YES" Then
            img.SetAbsolutePosition(177, 638)
            doc.Add(img)
        End If

        If strText = "NO" Then
            img.SetAbsolutePosition(238, 638)
            doc.Add(img)
        End If

        count = 0
        Dim node3 As XmlNode
        ' Only the first two CoOwners entries are drawn, on rows 575 and 560. Later entries still
        ' pass through the loop but produce no output.
        For Each node3 In node1.SelectNodes(strITRForm + "CoOwners", nsmgr)
            count = count + 1
            If count = 1 Then
                strText = ""
                strText = node3.SelectSingleNode(strITRForm + "NameCoOwner", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 90, 575, 0)
                strText = ""
                strText = node3.SelectSingleNode(strITRForm + "PAN_CoOwner", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 275, 575, 0)
                strText = ""
                strText = node3.SelectSingleNode(strITRForm + "PercentShareProperty", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 420, 575, 0)
            End If
            If count = 2 Then
                strText = ""
                strText = node3.SelectSingleNode(strITRForm + "NameCoOwner", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 90, 560, 0)
                strText = ""
                strText = node3.SelectSingleNode(strITRForm + "PAN_CoOwner", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 275, 560, 0)
                strText = ""
                strText = node3.SelectSingleNode(strITRForm + "PercentShareProperty", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 420, 560, 0)
            End If

        Next
        strText = ""

        ' Only the value Y places the let-out image; any other value leaves that box empty.
        strText = node1.SelectSingleNode(strITRForm + "ifLetOut", nsmgr).InnerText
        If strText = "Y" Then
            img.SetAbsolutePosition(150, 545)
            doc.Add(img)
        End If
        strText = ""
        strText = node1.SelectSingleNode(strITRForm + "NameofTenant", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, strText, 275, 530, 0)
        strText = ""

        ' The tenant PAN characters are centred in ten boxes 17.5 points apart, running from x =
        ' 410 to 410 + 9 × 17.5 = 567.5. As with the PIN, missing characters leave their boxes
        ' blank.
        spacepin = 410

        strText = node1.SelectSingleNode(strITRForm + "PANofTenant", nsmgr).InnerText

        For count = 0 To 9
            cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, strText.Chars(count), spacepin, 530, 0)
            spacepin = spacepin + 17.5
        Next


        ' Amounts are right-aligned so that the last digit meets a column edge: x = 440 for the
        ' inner column and 550 for the outer totals column.
        fontSize = 9
        cb.SetFontAndSize(bf, fontSize)
        strText = ""
        strText = node1.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "AnnualLetableValue", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 510, 0)
        strText = ""

        strText = node1.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "RentNotRealized", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 495, 0)
        strText = ""

        strText = node1.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "LocalTaxes", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 480, 0)
        strText = ""

        strText = node1.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "TotalUnrealizedAndTax", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 470, 0)
        strText = ""

        strText = node1.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "BalanceALV", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 455, 0)
        strText = ""

        strText = node1.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "AnnualOfPropOwned", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 445, 0)
        strText = ""


        strText = node1.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "ThirtyPercentOfBalance", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 432, 0)
        strText = ""

        strText = node1.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "IntOnBorwCap", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 420, 0)
        strText = ""

        strText = node1.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "TotalDeduct", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 405, 0)
        strText = ""

        strText = node1.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "IncomeOfHP", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 395, 0)
        strText = ""


        count = 0
        Dim node6 As XmlNode

        ' This walks the same PropertyDetails list again and stops on the second element. count
        ' reaches 2 only when that element exists, so the second band is drawn only when there are
        ' at least two properties, and node6 then holds the second one.
        For Each node6 In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleHP/" + strITRForm + "PropertyDetails", nsmgr)
            count = count + 1
            If count = 2 Then
                Exit For
            End If
        Next

        If count = 2 Then

            ' The second property repeats the first property's layout about 290 points lower (the
            ' address row at 660 becomes 370), with a few x positions shifted by a point or more.
            fontSize = 6
            cb.SetFontAndSize(bf, fontSize)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "AddressDetail/" + strITRForm + "AddrDetail", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 90, 370, 0)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "AddressDetail/" + strITRForm + "CityOrTownOrDistrict", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 265, 370, 0)

            d1 = node6.SelectSingleNode(strITRForm + "AddressDetail/" + strITRForm + "StateCode", nsmgr).InnerText

            strText = DecodeState(d1)

            cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 405, 370, 0)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "AddressDetail/" + strITRForm + "PinCode", nsmgr).InnerText
            spacepin = 490
            For count = 0 To 5
                cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, strText.Chars(count), spacepin, 370, 0)
                spacepin = spacepin + 15
            Next
            strText = ""

            strText = node6.SelectSingleNode(strITRForm + "PropCoOwnedFlg", nsmgr).InnerText
            If strText = "YES" Then
                img.SetAbsolutePosition(178, 350)
                doc.Add(img)
            End If

            If strText = "NO" Then
                img.SetAbsolutePosition(237, 350)
                doc.Add(img)
            End If
            strText = ""

            strText = node6.SelectSingleNode(strITRForm + "AsseseeShareProperty", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 275, 320, 0)

            ' The co-owner counter restarts for this property. Its first two CoOwners go on rows
            ' 290 and 270.
            count = 0
            Dim node8 As XmlNode

            For Each node8 In node6.SelectNodes(strITRForm + "CoOwners", nsmgr)
                count = count + 1
                If count = 1 Then
                    strText = ""
                    strText = node8.SelectSingleNode(strITRForm + "NameCoOwner", nsmgr).InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 90, 290, 0)
                    strText = ""
                    strText = node8.SelectSingleNode(strITRForm + "PAN_CoOwner", nsmgr).InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 270, 290, 0)
                    strText = ""
                    strText = node8.SelectSingleNode(strITRForm + "PercentShareProperty", nsmgr).InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 420, 290, 0)
                End If
                If count = 2 Then
                    strText = ""
                    strText = node8.SelectSingleNode(strITRForm + "NameCoOwner", nsmgr).InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 90, 270, 0)
                    strText = ""
                    strText = node8.SelectSingleNode(strITRForm + "PAN_CoOwner", nsmgr).InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 270, 270, 0)
                    strText = ""
                    strText = node8.SelectSingleNode(strITRForm + "PercentShareProperty", nsmgr).InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 420, 270, 0)
                End If
            Next
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "ifLetOut", nsmgr).InnerText
            If strText = "Y" Then
                img.SetAbsolutePosition(150, 258)
                doc.Add(img)
            End If
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "NameofTenant", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, strText, 270, 240, 0)
            strText = ""

            ' The tenant PAN for the second property uses the same ten 17.5-point boxes, on row
            ' 240.
            spacepin = 410

            strText = node6.SelectSingleNode(strITRForm + "PANofTenant", nsmgr).InnerText

            For count = 0 To 9
                cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, strText.Chars(count), spacepin, 240, 0)
                spacepin = spacepin + 17.5
            Next

            ' The rent amounts for the second property use the same 440 and 550 column edges as
            ' the first, between y = 220 and 105.
            fontSize = 9
            cb.SetFontAndSize(bf, fontSize)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "AnnualLetableValue", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 220, 0)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "RentNotRealized", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 205, 0)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "LocalTaxes", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 190, 0)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "TotalUnrealizedAndTax", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 180, 0)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "BalanceALV", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 170, 0)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "AnnualOfPropOwned", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 155, 0)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "ThirtyPercentOfBalance", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 145, 0)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "IntOnBorwCap", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 130, 0)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "TotalDeduct", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 120, 0)
            strText = ""
            strText = node6.SelectSingleNode(strITRForm + "Rentdetails/" + strITRForm + "IncomeOfHP", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 105, 0)
            strText = ""
        End If


        count = 0
        Dim node9 As XmlNode
        ' The same counting pattern is used to pick out a third property. Only its address, PIN
        ' and co-owned flag are drawn, in the bottom band at y = 85 and 63. None of its other
        ' fields are placed on this page.
        For Each node9 In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleHP/" + strITRForm + "PropertyDetails", nsmgr)
            count = count + 1
            If count = 3 Then
                Exit For
            End If
        Next
        If count = 3 Then

            fontSize = 6
            cb.SetFontAndSize(bf, fontSize)

            strText = ""

            strText = node9.SelectSingleNode(strITRForm + "AddressDetail/" + strITRForm + "AddrDetail", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 90, 85, 0)
            strText = ""
            strText = node9.SelectSingleNode(strITRForm + "AddressDetail/" + strITRForm + "CityOrTownOrDistrict", nsmgr).InnerText
            cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 265, 85, 0)

            d1 = node9.SelectSingleNode(strITRForm + "AddressDetail/" + strITRForm + "StateCode", nsmgr).InnerText

            strText = DecodeState(d1)

            cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, strText, 405, 85, 0)
            strText = ""

            strText = node9.SelectSingleNode(strITRForm + "AddressDetail/" + strITRForm + "PinCode", nsmgr).InnerText
            spacepin = 490
            For count = 0 To 5
                cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, strText.Chars(count), spacepin, 85, 0)
                spacepin = spacepin + 15
            Next

            strText = ""
            strText = node9.SelectSingleNode(strITRForm + "PropCoOwnedFlg", nsmgr).InnerText
            If strText = "YES" Then
                img.SetAbsolutePosition(178, 63)
                doc.Add(img)
            End If

            If strText = "NO" Then
                img.SetAbsolutePosition(237, 63)
                doc.Add(img)
            End If
        End If

        ' Error trapping is restored before closing, so a failure in EndText or while closing the
        ' document, stream or reader reaches the caller instead of being skipped.
        On Error GoTo 0
        ' EndText closes the text block opened by BeginText. doc.Close then finishes the PDF
        ' through the writer, and only after that are the output stream and the template reader
        ' closed.
        cb.EndText()
        doc.Close()
        stream.Close()
        pdfReader.Close()


    End Sub

#End Region
End Class
