' Fills page 1 of a return-form PDF. It reads organisation, address, filing-status and audit
' fields from xmlDoc and draws them as text at fixed page coordinates. It also stamps the shared
' img mark at fixed checkbox positions, chosen by code values or Y/N flags. The first page of
' oldFile is then laid under the drawn content, and the result is written to fileStr plus "1.pdf".
' LoadPage1 relies on form-level state (xmlDoc, nsmgr, strITRForm, bf, img, oldFile, fileStr)
' being ready before the call, and it sets newFile and fontSize as side effects. Errors from
' missing nodes or unparsable dates are suppressed while the page is filled, so absent data leaves
' blanks rather than stopping the page.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one output PDF per call and overwrites any existing file at newFile, because
    ''' FileMode.Create truncates it.
    ''' </summary>
    Public Sub LoadPage1()
        ' For example, fileStr "out\ret" gives "out\ret1.pdf". newFile is a form field, so it
        ' still names this page's file after the call returns.
        newFile = fileStr + "1.pdf"
        Dim pdfReader As PdfReader = New PdfReader(oldFile)
        ' The output page takes page 1's size including rotation, so the imported template placed
        ' at origin 0,0 at the end lines up with the drawn values.
        Dim size As Rectangle = pdfReader.GetPageSizeWithRotation(1)
        Dim doc As Document = New Document(size)
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, fs)
        doc.Open()
        ' DirectContent is drawn above DirectContentUnder, where the blank form goes at the end,
        ' so the filled-in values stay visible on top of it.
        Dim cb As PdfContentByte = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        fontSize = 8
        ' Size 8 applies to every ShowTextAligned call below, while the wrapped address paragraphs
        ' set size 9 on their own fonts.
        cb.SetFontAndSize(bf, fontSize)
        cb.BeginText()
        ' From here a failing statement is skipped and the next one runs. A missing node makes
        ' .InnerText throw, so the assignment is skipped and str keeps the "" set just before it;
        ' that is why each read is preceded by str = "".
        On Error Resume Next
        Dim str As String
        ' Each query starts with "//", so it takes the first matching element anywhere in the
        ' document. strITRForm is prepended to every step and the query is resolved through nsmgr.
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "AssesseeName/" & strITRForm & "SurNameOrOrgName", nsmgr).InnerText
        ' Alignment 0 left-aligns text at the point, and 1 (used for the digit boxes) centres each
        ' character on it. Coordinates are PDF points measured from the page's bottom-left corner.
        cb.ShowTextAligned(0, str, 80, 695, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "PAN", nsmgr).InnerText
        Dim i As Integer = 0
        Dim wm As Integer = 442
        ' The ten PAN characters are centred one per box, 13 points apart, at x 442, 455 … 559. If
        ' the PAN is shorter, str(i) throws for the missing positions and those draws are skipped
        ' while the loop still advances.
        While i <= 9
            cb.ShowTextAligned(1, str(i), wm, 695, 0)
            wm = wm + 13
            i = i + 1
        End While

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "AssesseeName/" & strITRForm & "OrgOldName", nsmgr).InnerText
        cb.ShowTextAligned(0, str, 100, 665, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "Address/" & strITRForm & "ResidenceNo", nsmgr).InnerText
        cb.ShowTextAligned(0, str, 60, 615, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "Address/" & strITRForm & "ResidenceName", nsmgr).InnerText
        cb.ShowTextAligned(0, str, 200, 615, 0)
        str = ""
        ' CDate parses with the current culture. If it fails, str stays "" and every character
        ' draw in the loop below is skipped, leaving the boxes empty.
        str = Format(CDate(xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "DateOFFormOrIncorp", nsmgr).InnerText), "ddMMyyyy")
        wm = 442
        i = 0
        ' The eight ddMMyyyy digits are placed at 17-point steps, from x 442 to 561.
        While i <= 7
            cb.ShowTextAligned(1, str(i), wm, 610, 0)
            wm = wm + 17
            i = i + 1
        End While

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "StatusOrCompanyType", nsmgr).InnerText
        cb.ShowTextAligned(0, str, 555, 590, 0)
        str = ""
        ' ColumnText wraps a long address part inside a box at 9 points with leading 10. Nothing
        ' is laid out until Go is called near the end of the method.
        Dim col1 As New ColumnText(cb)
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "Address/" & strITRForm & "RoadOrStreet", nsmgr).InnerText
        para = New Paragraph(str)
        para.Font.Size = 9
        col1.SetSimpleColumn(para, 50, 595, 175, 250, 10, Element.ALIGN_LEFT)
        str = ""
        Dim col2 As New ColumnText(cb)
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "Address/" & strITRForm & "LocalityOrArea", nsmgr).InnerText
        para = New Paragraph(str)
        para.Font.Size = 9
        col2.SetSimpleColumn(para, 400, 595, 175, 200, 10, Element.ALIGN_LEFT)
        str = ""
        Dim col3 As New ColumnText(cb)
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "Address/" & strITRForm & "CityOrTownOrDistrict", nsmgr).InnerText
        para = New Paragraph(str)
        para.Font.Size = 9
        col3.SetSimpleColumn(para, 50, 535, 175, 200, 10, Element.ALIGN_LEFT)


        str = ""
        ' DecodeState turns the state code from the XML into the text that is printed.
        str = DecodeState(xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "Address/" & strITRForm & "StateCode", nsmgr).InnerText)
        cb.ShowTextAligned(0, str, 210, 535, 0)
        str = ""
        ' The country is fixed text and is not read from the XML.
        str = "INDIA"
        cb.ShowTextAligned(0, str, 230, 515, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "Address/" & strITRForm & "PinCode", nsmgr).InnerText
        i = 0
        wm = 330
        ' The six PIN digits are placed at 20-point steps, from x 330 to 430.
        While i <= 5
            cb.ShowTextAligned(1, str(i), wm, 515, 0)
            wm = wm + 20
            i = i + 1
        End While

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "DesigTaxOfficeInfo/" & strITRForm & "DesigOfficerWardorCircle", nsmgr).InnerText
        cb.ShowTextAligned(0, str, 460, 515, 0)

        str = ""
        Dim str1 As String = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "Address/" & strITRForm & "Phone/" & strITRForm & "STDcode", nsmgr).InnerText
        ' The STD code and the number are joined into one digit string before spacing. For
        ' example, "011" + "12345678" fills 11 boxes.
        str = str1 + xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "Address/" & strITRForm & "Phone/" & strITRForm & "PhoneNo", nsmgr).InnerText
        Dim wd As Double = 55
        i = 0
        ' Up to 16 characters are placed at 17.5-point steps from x 55. The length check exits
        ' early, so short numbers never index past the end. wd is a Double so the half-point step
        ' is kept.
        While i <= 15
            If i < str.Length Then
                cb.ShowTextAligned(1, str(i), wd, 480, 0)
                wd = wd + 17.5
            Else
                Exit While
            End If
            i = i + 1
        End While

        wd = 340
        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "Address/" & strITRForm & "MobileNo", nsmgr).InnerText
        i = 0
        ' Up to 10 mobile digits are placed at 23-point steps from x 340, with the same early exit
        ' for shorter values.
        While i <= 9
            If i < str.Length Then
                cb.ShowTextAligned(1, str(i), wd, 480, 0)
                wd = wd + 23
            Else
                Exit While
            End If
            i = i + 1
        End While

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "OrgFirmInfo/" & strITRForm & "Address/" & strITRForm & "EmailAddress", nsmgr).InnerText
        cb.ShowTextAligned(0, str, 150, 460, 0)
        str = ""
        ' Draws an empty string, so nothing visible appears at this position.
        cb.ShowTextAligned(1, str, 150, 440, 0)
        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "ReturnFileSec/" & strITRForm & "IncomeTaxSec", nsmgr).InnerText
        ' The section code picks which checkbox receives the img mark. Each doc.Add places img at
        ' the absolute position just set. A value that matches none of the codes below marks
        ' nothing.
        If str = "11" Then
            img.SetAbsolutePosition(227, 427)
            doc.Add(img)
        End If

        If str = "12" Then
            img.SetAbsolutePosition(352, 427)
            doc.Add(img)
        End If

        If str = "13" Then
            img.SetAbsolutePosition(362, 417)
            doc.Add(img)
        End If

        If str = "14" Then
            img.SetAbsolutePosition(412, 417)
            doc.Add(img)
        End If

        If str = "15" Then
            img.SetAbsolutePosition(460, 417)
            doc.Add(img)
        End If

        If str = "16" Then
            img.SetAbsolutePosition(505, 417)
            doc.Add(img)
        End If

        If str = "17" Then
            img.SetAbsolutePosition(450, 427)
            doc.Add(img)
        End If

        ' Besides its checkbox, code "18" prints a notice number and the notice date, split into
        ' day, month and year at x 500, 515 and 540 on row y 395.
        If str = "18" Then
            img.SetAbsolutePosition(273, 417)
            doc.Add(img)
            str = ""
            str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "ReturnFileSec/" & strITRForm & "NoticeNo", nsmgr).InnerText
            wd = 260
            i = 0
            ' Fifteen notice-number characters are placed 15 points apart from x 260. There is no
            ' length check here, so for a shorter number the draws past its end are skipped by the
            ' error handler.
            While i <= 14
                cb.ShowTextAligned(1, str(i), wd, 395, 0)
                wd = wd + 15
                i = i + 1
            End While
            str = ""
            str = Format(CDate(xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "ReturnFileSec/" & strITRForm & "NoticeDate", nsmgr).InnerText), "dd")
            cb.ShowTextAligned(1, str, 500, 395, 0)
            str = ""
            str = Format(CDate(xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "ReturnFileSec/" & strITRForm & "NoticeDate", nsmgr).InnerText), "MM")
            cb.ShowTextAligned(1, str, 515, 395, 0)
            str = ""
            str = Format(CDate(xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "ReturnFileSec/" & strITRForm & "NoticeDate", nsmgr).InnerText), "yyyy")
            cb.ShowTextAligned(1, str, 540, 395, 0)
        End If
        If str = "19" Then
            img.SetAbsolutePosition(67, 417)
            doc.Add(img)
        End If

        ' When str holds one of these codes, the notice date is printed as day, month and year at
        ' the same x positions, one row higher at y 410.
        If str = "18" Or str = "13" Or str = "14" Or str = "15" Or str = "16" Then
            str = ""
            str = Format(CDate(xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "ReturnFileSec/" & strITRForm & "NoticeDate", nsmgr).InnerText), "dd")
            cb.ShowTextAligned(1, str, 500, 410, 0)
            str = ""
            str = Format(CDate(xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "ReturnFileSec/" & strITRForm & "NoticeDate", nsmgr).InnerText), "MM")
            cb.ShowTextAligned(1, str, 515, 410, 0)

            str = ""
            str = Format(CDate(xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "ReturnFileSec/" & strITRForm & "NoticeDate", nsmgr).InnerText), "yyyy")
            cb.ShowTextAligned(1, str, 540, 410, 0)
        End If

        str = ""
        ' Any value other than "RES" marks the second box; a missing status marks neither.
        If xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "ResidentialStatus", nsmgr)?.InnerText = "RES" Then
            img.SetAbsolutePosition(183, 352)
            doc.Add(img)
        ElseIf xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "ResidentialStatus", nsmgr) IsNot Nothing Then
            img.SetAbsolutePosition(270, 352)
            doc.Add(img)
        End If

        str = ""
        ' ?. yields Nothing for a missing element, and Nothing compares unequal to both "Y" and
        ' "N", so a missing flag marks neither box and raises no error. In each pair below, Y
        ' marks the left box and N the right one.
        If xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "NotifiedUs94AFlg", nsmgr)?.InnerText = "Y" Then
            img.SetAbsolutePosition(482, 332)
            doc.Add(img)
        ElseIf xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "NotifiedUs94AFlg", nsmgr)?.InnerText = "N" Then
            img.SetAbsolutePosition(517, 332)
            doc.Add(img)
        End If

        str = ""
        If xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "NRI_PE", nsmgr)?.InnerText = "Y" Then
            img.SetAbsolutePosition(406, 313)
            doc.Add(img)
        ElseIf xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "NRI_PE", nsmgr)?.InnerText = "N" Then
            img.SetAbsolutePosition(512, 313)
            doc.Add(img)
        End If

        str = ""
        ' When a representative is flagged, the representative's name, address and PAN are printed
        ' left-aligned on the rows beneath.
        If xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "AsseseeRepFlg", nsmgr)?.InnerText = "Y" Then
            img.SetAbsolutePosition(356, 298)
            doc.Add(img)
            str = ""
            str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "AssesseeRep/" & strITRForm & "RepName", nsmgr).InnerText
            cb.ShowTextAligned(0, str, 220, 270, 0)
            str = ""
            str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "AssesseeRep/" & strITRForm & "RepAddress", nsmgr).InnerText
            cb.ShowTextAligned(0, str, 230, 245, 0)
            str = ""
            str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "AssesseeRep/" & strITRForm & "RepPAN", nsmgr).InnerText
            cb.ShowTextAligned(0, str, 330, 225, 0)
        ElseIf xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN1/" & strITRForm & "FilingStatus/" & strITRForm & "AsseseeRepFlg", nsmgr)?.InnerText = "N" Then
            img.SetAbsolutePosition(460, 298)
            doc.Add(img)
        End If

        str = ""
        ' These flags are read from PartA_GEN2 rather than PartA_GEN1.
        If xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "LiableSec44AAflg", nsmgr)?.InnerText = "Y" Then
            img.SetAbsolutePosition(350, 195)
            doc.Add(img)
        ElseIf xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "LiableSec44AAflg", nsmgr)?.InnerText = "N" Then
            img.SetAbsolutePosition(415, 195)
            doc.Add(img)
        End If

        str = ""
        If xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "LiableSec44ABflg", nsmgr)?.InnerText = "Y" Then
            img.SetAbsolutePosition(310, 178)
            doc.Add(img)
        ElseIf xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "LiableSec44ABflg", nsmgr)?.InnerText = "N" Then
            img.SetAbsolutePosition(370, 178)
            doc.Add(img)
        End If

        str = ""
        ' A Y also prints the audit report furnishing date into day, month and year boxes at x
        ' 330, 352 and 385 on row y 130. The auditor's name and membership number, and the audit
        ' firm's name and PAN, follow on lower rows.
        If xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "AuditedByAccountantFlg", nsmgr)?.InnerText = "Y" Then
            img.SetAbsolutePosition(393, 158)
            doc.Add(img)

            str = Format(CDate(xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "AuditInfo/" & strITRForm & "AuditReportFurnishDate", nsmgr).InnerText), "dd")
            cb.ShowTextAligned(1, str, 330, 130, 0)

            str = ""
            str = Format(CDate(xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "AuditInfo/" & strITRForm & "AuditReportFurnishDate", nsmgr).InnerText), "MM")
            cb.ShowTextAligned(1, str, 352, 130, 0)

            str = ""
            str = Format(CDate(xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "AuditInfo/" & strITRForm & "AuditReportFurnishDate", nsmgr).InnerText), "yyyy")
            cb.ShowTextAligned(1, str, 385, 130, 0)

            str = ""
            str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "AuditInfo/" & strITRForm & "AuditorName", nsmgr).InnerText
            cb.ShowTextAligned(0, str, 320, 110, 0)
            str = ""
            str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "AuditInfo/" & strITRForm & "AuditorMemNo", nsmgr).InnerText
            cb.ShowTextAligned(0, str, 270, 95, 0)

            str = ""
            str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "AuditInfo/" & strITRForm & "AudFrmName", nsmgr).InnerText
            cb.ShowTextAligned(0, str, 295, 75, 0)

            str = ""
            str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "AuditInfo/" & strITRForm & "AudFrmPAN", nsmgr).InnerText
            cb.ShowTextAligned(0, str, 430, 55, 0)
        ElseIf xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "AuditedByAccountantFlg", nsmgr)?.InnerText = "N" Then
            img.SetAbsolutePosition(452, 158)
            doc.Add(img)
        End If

        ' The three columns are laid out only here, after all other text has been drawn, using the
        ' rectangles given to SetSimpleColumn.
        col1.Go()
        col2.Go()
        col3.Go()
        ' Restores normal error handling, so any failure from here on propagates to the caller.
        On Error GoTo 0
        cb.EndText()

        ' Page 1 of the blank form is added under the content as a template at the origin, so
        ' the output page carries both the form and the filled-in values on top of it.
        Dim importedPage As PdfImportedPage = writer.GetImportedPage(pdfReader, 1)
        writer.DirectContentUnder.AddTemplate(importedPage, 0, 0)
        ' doc.Close finishes writing the PDF into fs, including the imported page's content taken
        ' from pdfReader, so the reader is closed only after the document.
        doc.Close()
        fs.Close()
        pdfReader.Close()
    End Sub

End Class
