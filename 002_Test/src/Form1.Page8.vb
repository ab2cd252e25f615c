' Fills in page 8 of a return form as a PDF. It copies page 8 of the template `oldFile` into a new
' file named `fileStr` plus "8.pdf", then writes values from the loaded `xmlDoc` on top at fixed
' page positions. It relies on members of the form being set before the call: `xmlDoc`, `nsmgr`,
' `strITRForm`, the font `bf` and the tick image `img`. Text amounts are drawn right-aligned
' through the content byte `cb`. Yes/No and method choices are shown by placing `img` over one of
' two boxes.
Imports System.Xml
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html

Partial Public Class Form1
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Builds a one-page file, so the result holds only the page-8 overlay and not the rest of the
    ''' template. `FileMode.Create` overwrites any earlier output of the same name.
    ''' </summary>
    Sub LoadPage8()
        newFile = fileStr + "8.pdf"
        fontSize = 10
        Dim reader As New PdfReader(oldFile)
        ' The page size, rotation included, is read from page 1 of the template and used for the
        ' new page, so page 8 is assumed to share that size.
        Dim size As Rectangle = reader.GetPageSizeWithRotation(1)
        Dim document As New Document(size)
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As PdfWriter = PdfWriter.GetInstance(document, fs)
        ' The document must be open before `writer.DirectContent` is drawn on; drawing on a closed
        ' document would fail.
        document.Open()
        Dim cb As PdfContentByte = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        ' Fill colour and font are set on `cb` before `BeginText`. Every `ShowTextAligned` in this
        ' method uses these settings, at 10 points from `fontSize`.
        cb.SetFontAndSize(bf, fontSize)
        Dim page As PdfImportedPage = writer.GetImportedPage(reader, 8)
        ' The imported page is drawn first at the origin as the background, so every value written
        ' afterwards appears on top of the printed form.
        cb.AddTemplate(page, 0, 0)
        Dim strText As String
        cb.BeginText()
        ' Any statement that fails is skipped and the run goes on. A missing XML element makes its
        ' lookup return Nothing, so .InnerText throws and that field stays blank instead of ending
        ' the page. A failure to open the template or the output file reaches the caller.
        On Error Resume Next

        '2(a)Debits in profit and loss account (i) Interest, if any, paid outside India on which tax is not deductible at source under the Act
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & strITRForm & "InterestExpdrtDtls/" & strITRForm & "NonResOtherCompany", nsmgr).InnerText
        ' Each XPath starts with "//", so the element is found at any depth. Every step carries
        ' the `strITRForm` prefix, resolved through `nsmgr`. With `ALIGN_RIGHT`, x = 440 is where
        ' the text ends, and y = 785 is measured up from the bottom of the page. The 440 column
        ' holds sub-items and the 550 column holds line totals.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 785, 0)
        ' Clearing `strText` after each draw matters under `On Error Resume Next`. If the next
        ' lookup throws, its assignment is skipped, and the draw then writes an empty string
        ' instead of repeating the previous amount in the wrong box.
        strText = ""
        '2(a)Debits in profit and loss account (i) Interest, if any, paid outside India on which tax is not deductible at source under the Act
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & strITRForm & "InterestExpdrtDtls/" & strITRForm & "Others", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 765, 0)
        strText = ""
        '2(a)Debits in profit and loss account (i) Interest, if any, paid outside India on which tax is not deductible at source under the Act
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & strITRForm & "InterestExpdrtDtls/" & strITRForm & "InterestExpdr", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 750, 0)
        strText = ""
        '2(a)Debits in profit and loss account 
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & strITRForm & "DepreciationAmort", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 735, 0)
        strText = ""
        '2(a)Debits in profit and loss account 
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "DebitsToPL/" & strITRForm & "DebitPlAcnt/" & strITRForm & "PBT", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 720, 0)
        strText = ""
        '3
        '3
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "DebitsToPL/" & strITRForm & "TaxProvAppr/" & strITRForm & "ProvForCurrTax", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 705, 0)
        strText = ""
        '5
        '5
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "DebitsToPL/" & strITRForm & "TaxProvAppr/" & strITRForm & "ProvDefTax", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 690, 0)
        strText = ""
        '6
        '6
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "DebitsToPL/" & strITRForm & "TaxProvAppr/" & strITRForm & "ProfitAfterTax", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 675, 0)
        strText = ""
        '7
        '7
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "DebitsToPL/" & strITRForm & "TaxProvAppr/" & strITRForm & "BalBFPrevYr", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 660, 0)
        strText = ""
        '8
        '8
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "DebitsToPL/" & strITRForm & "TaxProvAppr/" & strITRForm & "AmtAvlAppr", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 645, 0)
        strText = ""
        '9
        '9
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "DebitsToPL/" & strITRForm & "TaxProvAppr/" & strITRForm & "Appropriations/" & strITRForm & "TrfToReserves", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 630, 0)
        strText = ""
        '10
        '10
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "DebitsToPL/" & strITRForm & "TaxProvAppr/" & strITRForm & "PartnerAccBalTrf", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 615, 0)
        strText = ""
        '19
        '19
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "NoBooksOfAccPL/" & strITRForm & "GrossReceipt", nsmgr).InnerText
        ' Items 19 to 22 come from the `NoBooksOfAccPL` group rather than `DebitsToPL`. They are
        ' drawn in the same 550 column, continuing 15 points apart from y = 580.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 580, 0)
        strText = ""
        '20
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "NoBooksOfAccPL/" & strITRForm & "GrossProfit", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 565, 0)
        strText = ""
        '21
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "NoBooksOfAccPL/" & strITRForm & "Expenses", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 550, 0)
        strText = ""
        '22
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_PL/" & strITRForm & "NoBooksOfAccPL/" & strITRForm & "NetProfit", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 535, 0)
        strText = ""
        '24
        '24
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "ProfDeviatDueAcctMeth", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 455, 0)
        strText = ""
        ' The text block is closed here and a new one opened before the tick marks are placed. The
        ' images go through `document.Add` rather than through `cb`'s text commands.
        cb.EndText()
        cb.BeginText()
        '25
        '25
        Dim strValue = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "MethodOfAcct", nsmgr).InnerText
        ' Only the exact value "MERC" puts the tick at x = 330. Every other value, including an
        ' empty one, puts it at x = 435 on the same row, y = 493.
        If strValue = "MERC" Then
            ' The single `img` object is reused for every tick. `SetAbsolutePosition` must come
            ' before each `Add`, because `Add` places the image at whatever position it currently
            ' holds.
            img.SetAbsolutePosition(330, 493)
            document.Add(img)
        Else
            img.SetAbsolutePosition(435, 493)
            document.Add(img)
        End If
        strText = ""
        '26
        Dim strValue1 = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "ChangeInAcctMethFlg", nsmgr).InnerText
        ' Two separate tests are used instead of If/Else, so a value other than "Y" or "N" places
        ' no tick on row 478 at all.
        If strValue1 = "Y" Then
            img.SetAbsolutePosition(330, 478)
            document.Add(img)
        End If
        If strValue1 = "N" Then
            img.SetAbsolutePosition(435, 478)
            document.Add(img)
        End If
        strText = ""
        '27
        '27
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "MethodOfValClgStk/" & strITRForm & "ValRawMaterial", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 557, 422, 0)
        strText = ""
        '28
        '28
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "MethodOfValClgStk/" & strITRForm & "ValFinishedGoods", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 557, 408, 0)
        strText = ""
        '29
        '29
        Dim strValue2 = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "MethodOfValClgStk/" & strITRForm & "ChngStockValMetFlg", nsmgr).InnerText
        ' Here the Yes and No boxes sit at x = 315 and x = 381, not 330 and 435 as on the rows
        ' above, because this row's boxes are laid out differently.
        If strValue2 = "Y" Then
            img.SetAbsolutePosition(315, 393)
            document.Add(img)
        End If
        If strValue2 = "N" Then
            img.SetAbsolutePosition(381, 393)
            document.Add(img)
        End If
        ' No reset comes before this lookup. `strText` was last cleared after item 28, so a failed
        ' lookup still draws an empty string.
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "MethodOfValClgStk/" & strITRForm & "EffectOnPL", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 380, 0)
        strText = ""
        '30(a)
        '30(a)
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "NoCredToPLAmt/" & strITRForm & "Section28Items", nsmgr).InnerText
        ' The five parts of item 30 are drawn in the 435 column. Their total is drawn below in the
        ' 550 column at y = 240.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 340, 0)
        strText = ""
        '30(Other than stated )
        '30(b)
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "NoCredToPLAmt/" & strITRForm & "ProformaCreditsDue", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 320, 0)
        strText = ""
        '30(c)
        '30(c)
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "NoCredToPLAmt/" & strITRForm & "PrevYrEscalClaim", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 285, 0)
        strText = ""
        '30(d)
        '30(d)
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "NoCredToPLAmt/" & strITRForm & "OthItemInc", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 270, 0)
        strText = ""
        '30(e)
        '30(e)
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "NoCredToPLAmt/" & strITRForm & "CapReceipt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 255, 0)
        strText = ""
        '30
        '30
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "NoCredToPLAmt/" & strITRForm & "TotNoCredToPLAmt", nsmgr).InnerText
        ' The total is taken as stored in the XML and is not recomputed from the five parts drawn
        ' above, so the page shows whatever the file holds.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 240, 0)
        strText = ""
        'Amounts debited to profit and loss account, to the extent disallowable under section 36” 
        '31 (i) 
        '31 (i) 
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "StkInsurPrem", nsmgr).InnerText
        ' The item 31 parts are all drawn at x = 435, with uneven vertical gaps between them, from
        ' y = 205 down to y = 75.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 205, 0)
        strText = ""
        '31 (ii) 
        '31 (ii) 
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "EmpHealthInsurPrem", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 185, 0)
        strText = ""
        '31 (iii) 
        '31 (iii) 
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "EmpBonusCommSum", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 155, 0)
        strText = ""
        '31 (iv) 
        '31 (iv) 
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "IntOnBorrCap", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 125, 0)
        strText = ""
        '31 (v) 
        '31 (v) 
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "ZeroCoupBondDisc", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 110, 0)
        strText = ""
        '31 (vi) 
        '31 (vi) 
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "RecogPFContribAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 95, 0)
        strText = ""
        '31 (vii) 
        '31 (vii) 
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "AppSuperAnnFundAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 75, 0)
        strText = ""
        ' Normal error handling is restored, so a failure while ending the text or closing the
        ' document, stream or reader reaches the caller.
        On Error GoTo 0
        cb.EndText()
        ' `document.Close` completes the PDF through the writer, so it must come before
        ' `fs.Close`. The reader is closed last because the imported page refers to it until the
        ' document is finished.
        document.Close()
        fs.Close()
        reader.Close()

    End Sub

End Class
