Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports iTextSharp.text.html
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the filled page 12 by copying page 12 of the template in oldFile as a background and
    ''' writing values from xmlDoc on top of it. Text values are right-aligned in two amount
    ''' columns, while the bank account number and IFSC code are spread one character per box. The
    ''' account-type and asset flags are shown as check images. It relies on form fields that must
    ''' already be set: fileStr, oldFile, bf, img, xmlDoc, nsmgr, strITRForm and nodeList.
    ''' </summary>
    Public Sub LoadPage12()
        ' The page number is appended straight to fileStr, so fileStr "Report" gives
        ' "Report12.pdf". newFile is shared with the other page methods and holds this name until
        ' the next one runs.
        newFile = fileStr + "12.pdf"
        ' fontSize only takes effect when it is passed to SetFontAndSize below. Other page methods
        ' change it, so each page sets its own value.
        fontSize = 10
        ' oldFile must point to the blank template. Each call reads it again instead of modifying
        ' it.
        Dim reader As New PdfReader(oldFile)
        ' The output page uses the rotated size of template page 1, not page 12. Page 12 is laid
        ' down at the origin at its own size.
        Dim size As iTextSharp.text.Rectangle = reader.GetPageSizeWithRotation(1)
        ' Margins have no effect here, because every value and image is placed at absolute
        ' coordinates.
        Dim doc As New Document(size)
        ' FileMode.Create overwrites any earlier output for this page.
        Dim newFileStream As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        ' The writer must be attached to doc before doc.Open, so that opening the document writes
        ' to newFileStream.
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, newFileStream)
        ' DirectContent and GetImportedPage are only used after the document is open.
        doc.Open()
        ' All text and the asset check marks are written to this one content layer, in template
        ' page coordinates.
        Dim cb As PdfContentByte = writer.DirectContent
        ' The fill colour is the text colour for every ShowTextAligned call until EndText.
        cb.SetColorFill(BaseColor.BLACK)
        ' Every value on this page uses this one font and size. bf must be set before this method
        ' is called.
        cb.SetFontAndSize(bf, fontSize)


        '==============================================

        Dim dst As New DataSet
        ' A failure in ReadXml is ignored here, for example when nodeList has no first item.
        On Error Resume Next
        dst.ReadXml(New XmlNodeReader(nodeList(0)))  'nodelist.item(0) Specifies which topic to inset first
        ' Normal error handling is back on from here. A failure while importing or placing the
        ' template page is raised to the caller until On Error Resume Next is set again.
        On Error GoTo 0

        '=====================================================================
        Dim p1 As PdfImportedPage = writer.GetImportedPage(reader, 12)
        ' Page 12 of the template is drawn at the origin, so all coordinates below are template
        ' page coordinates in points. If the template has fewer pages, the import fails and only
        ' the values are drawn.
        cb.AddTemplate(p1, 0, 0)

        ' Every ShowTextAligned call up to EndText goes inside this one text object.
        cb.BeginText()
        ' Any failed step is skipped and the next one runs. A missing XML node makes InnerText
        ' throw, so that field's assignment is skipped and textToAdd keeps the empty string set
        ' just before it.
        On Error Resume Next
        ' The variable starts as Nothing, not an empty string. If the first lookup fails, Nothing
        ' is what the 800 row receives.
        Dim textToAdd As String

        '=========================================================================================
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "DeductionsUndSchVIADtl/" & strITRForm & "PartCchapterVIA", nsmgr).InnerText
        ' strITRForm is prepended to every path step. It must be a prefix registered in nsmgr,
        ' including its colon, or empty when the elements have no namespace.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 800, 0)

        ' The reset before each lookup matters: without it, a missing node would reprint the
        ' previous value in this row's box.
        textToAdd = ""
        ' This total sits under the same DeductionsUndSchVIADtl parent as the first field.
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "DeductionsUndSchVIADtl/" & strITRForm & "TotDeductUndSchVIA", nsmgr).InnerText
        ' Rows in this block step down 15 points, 800, 785, 770 and so on to 695, all ending at x
        ' = 550.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 785, 0)

        textToAdd = ""
        ' This section is spelled "PartB-TI" with a hyphen, while the later sections use
        ' "PartB_TTI". Each must match the XML element name exactly.
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "TotalIncome", nsmgr).InnerText
        ' TotalIncome is a direct child of the section, with no middle element in the path.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 770, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "IncChargeableTaxSplRates", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 755, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "NetAgricultureIncomeOrOtherIncomeForRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 740, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "AggregateIncome", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 725, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "LossesOfCurrentYearCarriedFwd", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 710, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "DeemedTotIncSec115JC", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 695, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxPayableOnDeemedTI/" & strITRForm & "TaxDeemedTISec115JC", nsmgr).InnerText
        ' The next row is at 650, 45 points below 695. This leaves a gap between the income block
        ' and the tax block of the template.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 650, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxPayableOnDeemedTI/" & strITRForm & "Surcharge", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 635, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxPayableOnDeemedTI/" & strITRForm & "EducationCess", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 620, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxPayableOnDeemedTI/" & strITRForm & "TotalTax", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 605, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxPayableOnTI/" & strITRForm & "TaxAtNormalRates", nsmgr).InnerText
        ' x = 435 is the right edge of the sub-item column. Sub-items such as these two rates and
        ' the rebate end there, while their total returns to 550.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 435, 575, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxPayableOnTI/" & strITRForm & "TaxAtSpecialRates", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 435, 560, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxPayableOnTI/" & strITRForm & "RebateOnAgriInc", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 435, 545, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxPayableOnTI/" & strITRForm & "TaxPayableOnTotInc", nsmgr).InnerText
        ' This total returns to the x = 550 column, 20 points below the last sub-item at 545.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 525, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxPayableOnTI/" & strITRForm & "SurchargeOnTaxPayable", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 510, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxPayableOnTI/" & strITRForm & "EducationCess", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 495, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxPayableOnTI/" & strITRForm & "GrossTaxLiability", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 480, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "GrossTaxPayable", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 465, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "CreditUS115JD", nsmgr).InnerText
        ' Rows are not evenly spaced from here on: 450, then 430, then 400. Each y value must
        ' match its box on the template.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 450, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxPaidUnderCredit", nsmgr).InnerText
        ' This row sits 20 points below the previous one, not 15.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 430, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxRelief/" & strITRForm & "Section90", nsmgr).InnerText
        ' The two relief sections are sub-items at 435. Their total TotTaxRelief follows at 550,
        ' only 10 points lower.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 435, 400, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxRelief/" & strITRForm & "Section91", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 435, 385, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "TaxRelief/" & strITRForm & "TotTaxRelief", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 375, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "NetTaxLiability", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 360, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "IntrstPay/" & strITRForm & "IntrstPayUs234A", nsmgr).InnerText
        ' The three interest amounts are sub-items at x = 435, 15 points apart. TotalIntrstPay
        ' sums them in the 550 column.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 435, 330, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "IntrstPay/" & strITRForm & "IntrstPayUs234B", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 435, 315, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "IntrstPay/" & strITRForm & "IntrstPayUs234C", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 435, 300, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "IntrstPay/" & strITRForm & "TotalIntrstPay", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 285, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "ComputationOfTaxLiability/" & strITRForm & "AggregateTaxInterestLiability", nsmgr).InnerText
        ' This total is read from ComputationOfTaxLiability, not from the IntrstPay child used
        ' just above.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 270, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "TaxPaid/" & strITRForm & "TaxesPaid/" & strITRForm & "AdvanceTax", nsmgr).InnerText
        ' Advance tax, TDS, TCS and self-assessment tax are sub-items at 435 on rows 245 to 200.
        ' Their total is at 550 on row 185.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 435, 245, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "TaxPaid/" & strITRForm & "TaxesPaid/" & strITRForm & "TDS", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 435, 230, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "TaxPaid/" & strITRForm & "TaxesPaid/" & strITRForm & "TCS", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 435, 215, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "TaxPaid/" & strITRForm & "TaxesPaid/" & strITRForm & "SelfAssessmentTax", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 435, 200, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "TaxPaid/" & strITRForm & "TaxesPaid/" & strITRForm & "TotalTaxesPaid", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 185, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "TaxPaid/" & strITRForm & "BalTaxPayable", nsmgr).InnerText
        ' BalTaxPayable is a direct child of TaxPaid, not of TaxesPaid.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 170, 0)

        textToAdd = ""
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "Refund/" & strITRForm & "RefundDue", nsmgr).InnerText
        ' The refund amount is the last value in the 550 column. The bank details below are
        ' printed in boxes instead.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, textToAdd, 550, 155, 0)

        '----------------------------------------------------------------------------------------------------
        textToAdd = ""
        ' The whole account number is kept as one string. Each box gets textToAdd(i), a single
        ' Char, which VB converts to a one-letter String for ShowTextAligned.
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "Refund/" & strITRForm & "BankAccountNumber", nsmgr).InnerText
        ' A Double is used so the 16.6-point step keeps its fraction as it adds up across all 18
        ' boxes.
        Dim bankACnum As Double = 292.0
        ' Prints one character per box, with centres at 292.0, 308.6, ... up to 292 + 17 * 16.6 =
        ' 574.2. A number shorter than 18 characters throws on textToAdd(i), and the following
        ' boxes stay blank. Only the first 18 characters are ever printed.
        For i = 0 To 17
            ' Each character is centred on its box, so narrow and wide digits sit in the middle of
            ' the box.
            cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, textToAdd(i), bankACnum, 140, 0)
            ' After i = 0 the position is 308.6, and after i = 1 it is 325.2, and so on.
            bankACnum += 16.6
        Next
        '----------------------------------------------------------------------------------------------------
        textToAdd = ""
        ' The IFSC code is printed one character per box on row 115. That row also holds the
        ' account-type boxes.
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "Refund/" & strITRForm & "DepositToBankAccount/" & strITRForm & "IFSCCode", nsmgr).InnerText
        ' The start is 110.0, and the step of 15.5 is narrower than the 16.6 used for the account
        ' number.
        Dim ifscCode As Double = 110.0
        ' Prints 11 boxes 15.5 points apart, centred from 110.0 to 110 + 10 * 15.5 = 265.0. A
        ' shorter code leaves the trailing boxes blank.
        For i = 0 To 10
            ' A failed textToAdd(i) skips only that call, so ifscCode still advances for the
            ' following steps.
            cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, textToAdd(i), ifscCode, 115, 0)
            ' The third box is centred at 141.0 (110.0 + 2 × 15.5).
            ifscCode += 15.5
        Next
        '----------------------------------------------------------------------------------------------------
        'Account type (Saving or Current)
        If xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "Refund/" & strITRForm & "DepositToBankAccount/" & strITRForm & "BankAccountType", nsmgr)?.InnerText = "CUR" Then
            ' img is one shared Image, so its position is set right before each Add. It must be
            ' loaded and scaled before this method runs.
            img.SetAbsolutePosition(475, 115)
            ' The image is added through doc, not cb, so it is placed by its absolute position
            ' even though a text object is open.
            doc.Add(img)
        End If

        ' The node is looked up again. If it is missing, ?. gives Nothing, which compares equal
        ' only to an empty string, so neither box is marked and no error is raised.
        If xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "Refund/" & strITRForm & "DepositToBankAccount/" & strITRForm & "BankAccountType", nsmgr)?.InnerText = "SAV" Then
            ' The SAV box is 52 points right of the CUR box, on the same row, 115.
            img.SetAbsolutePosition(527, 115)
            doc.Add(img)
        End If
        '----------------------------------------------------------------------------------------------------
        cb.EndText()

        ' This flag is read after EndText because its mark is drawn with cb.AddImage, which writes
        ' image operators into the same content stream as the text.
        textToAdd = ""
        ' If this node is missing, textToAdd stays "", so neither YES nor NO matches and no mark
        ' is drawn.
        textToAdd = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB_TTI/" & strITRForm & "AssetOutsideIndiaFlg", nsmgr).InnerText
        ' Matching is exact and case-sensitive. A value other than "NO" or "YES" leaves both boxes
        ' unmarked.
        If textToAdd = "NO" Then
            ' The image goes onto the same content layer, cb, at the absolute position set on img.
            img.SetAbsolutePosition(497, 87)
            'Place this image into the specified location
            cb.AddImage(img)

        End If

        ' The YES box is at x = 438, 59 points left of the NO box at 497, on the same row, 87.
        If textToAdd = "YES" Then
            img.SetAbsolutePosition(438, 87)
            cb.AddImage(img)
        End If

        ' From here on, errors are raised again, so a failure while closing the document or the
        ' files reaches the caller.
        On Error GoTo 0
        '=====================================================================
        doc.Close()
        ' The stream is closed after doc.Close, so the finished PDF has been written to newFile
        ' first.
        newFileStream.Close()
        ' The reader is closed last. The imported page 12 is read from it while the writer
        ' finishes the document.
        reader.Close()
    End Sub
End Class
