' Fills pages 29 and 30 of the template PDF in oldFile with values read from xmlDoc, and joins a
' list of PDF files into one. Each LoadPage method imports one template page as the background of
' a new file named fileStr plus the page number. It then draws text at fixed coordinates from
' XPath queries whose element names carry the strITRForm prefix and are resolved through nsmgr.
' Both methods rely on shared state set elsewhere (oldFile, fileStr, xmlDoc, nsmgr, strITRForm,
' and for page 29 also bf and countryTotal1 to countryTotal4), and they overwrite the shared
' newFile and fontSize. CombineMultiplePDFs reads each name in fileName from the startup folder
' and appends all of its pages to one output file.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports System.Xml
Imports System.Math
Imports System.Drawing.Printing

Partial Public Class Form1
    Inherits Form

    Sub LoadPage29()
        ' newFile is shared, so after this call it names the page 29 output.
        newFile = fileStr + "29.pdf"

        fontSize = 8
        Dim reader As PdfReader = New PdfReader(oldFile)
        ' The output size comes from the template's first page, not page 29; page 29 is then drawn
        ' at the origin of a page that size.
        Dim psize = reader.GetPageSizeWithRotation(1)
        Dim document As Document = New Document(psize)
        Dim fs = New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As PdfWriter = PdfWriter.GetInstance(document, fs)
        Dim page As PdfImportedPage
        Dim cb As PdfContentByte
        ' The document must be open before DirectContent is used and before any page is imported.
        document.Open()
        cb = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        ' This uses the shared bf, while LoadPage30 builds its own Helvetica font.
        cb.SetFontAndSize(bf, fontSize)
        page = writer.GetImportedPage(reader, 29)
        ' The template is drawn first, so all text drawn afterwards lands on top of it.
        cb.AddTemplate(page, 0, 0)

        cb.BeginText()
        ' From here on, any failing statement is skipped and execution moves to the next one. For
        ' example, XmlNode.Item returns Nothing for a missing child element, so reading its
        ' InnerText fails. A missing field therefore leaves a gap instead of aborting the page.
        On Error Resume Next
        Dim strText As String = ""
        strText = countryTotal1
        ' Alignment 2 is right-aligned, so each total ends at its x. Alignment 0, used elsewhere,
        ' starts text at x.
        cb.ShowTextAligned(2, strText, 315, 800, 0)
        strText = countryTotal2
        cb.ShowTextAligned(2, strText, 375, 800, 0)
        strText = countryTotal3
        cb.ShowTextAligned(2, strText, 435, 800, 0)
        strText = countryTotal4
        cb.ShowTextAligned(2, strText, 500, 800, 0)

        Dim x As Double
        Dim y As Double
        Dim node_j As XmlNode

        y = 680
        x = 60
        ' Each element name in the path gets the strITRForm prefix, which nsmgr must be able to
        ' resolve.
        For Each node_j In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleTR1/" + strITRForm + "ScheduleTR", nsmgr)
            x = 80

            ' The count is of every child of the shared ScheduleTR1 parent, not just the rows, so
            ' it is the same on each pass. Either every row is printed, or only the placeholder is
            ' printed before the loop exits.
            If node_j.ParentNode.ChildNodes.Count < 11 Then


                strText = ""
                strText = node_j.Item(strITRForm + "CountryCode").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                ' Clearing strText after each draw means that if the next read fails and is
                ' skipped, an empty string is drawn instead of the previous field.
                strText = ""

                ' Column positions per row are 80 and 150 left-aligned, 350 and 480 right-aligned,
                ' then 510 left-aligned.
                x = x + 70
                strText = node_j.Item(strITRForm + "TaxIdentificationNo").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                x = x + 200
                strText = node_j.Item(strITRForm + "TaxPaidOutsideIndia").InnerText
                cb.ShowTextAligned(2, strText, x, y, 0)
                strText = ""

                x = x + 130
                strText = node_j.Item(strITRForm + "TaxReliefOutsideIndia").InnerText
                cb.ShowTextAligned(2, strText, x, y, 0)
                strText = ""

                x = x + 30
                strText = node_j.Item(strITRForm + "ReliefClaimedUsSection").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""
                ' Rows are 15 points apart: 680, 665, 650 and so on. Nothing here limits how far
                ' down rows can run.
                y = y - 15
            Else
                ' The placeholder sits at a fixed y of 650, inside the row area.
                cb.ShowTextAligned(0, "Details as Attached", 250, 650, 0)
                Exit For
            End If
        Next

        ' The totals below are read straight from ScheduleTR1 and are drawn whether or not any
        ' rows were printed.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleTR1/" + strITRForm + "TaxReliefOutsideIndiaDTAA", nsmgr).InnerText
        cb.ShowTextAligned(2, strText, 550, 600, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleTR1/" + strITRForm + "TaxReliefOutsideIndiaNotDTAA", nsmgr).InnerText
        cb.ShowTextAligned(2, strText, 550, 580, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleTR1/" + strITRForm + "AmtTaxRefunded", nsmgr).InnerText
        cb.ShowTextAligned(2, strText, 260, 540, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleTR1/" + strITRForm + "AssmtYrTaxRelief", nsmgr).InnerText
        cb.ShowTextAligned(2, strText, 550, 540, 0)
        strText = ""

        ' "Yes" draws the mark at x 520 and "No" at 540. Any other value, including different
        ' letter case or a missing element, draws nothing.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleTR1/" + strITRForm + "TaxPaidOutsideIndFlg", nsmgr).InnerText
        If strText = "Yes" Then
            cb.ShowTextAligned(2, "---", 520, 550, 0)
        End If
        If strText = "No" Then
            cb.ShowTextAligned(2, "---", 540, 550, 0)
        End If

        ' The four ScheduleFA tables below each start at their own fixed y: 420, 300, 220 and 130.
        y = 420

        ' The element name is matched exactly as written, so it must match the XML's spelling.
        For Each node_j In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleFA/" + strITRForm + "DetailsForiegnBank", nsmgr)
            x = 70
            ' The parent is ScheduleFA, so this counts every child of ScheduleFA of all detail
            ' kinds together. Rows print only when ScheduleFA has at most two children in total.
            ' The same test guards every ScheduleFA loop on both pages.
            If node_j.ParentNode.ChildNodes.Count <= 2 Then


                strText = node_j.Item(strITRForm + "CountryName").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                x = x + 70
                strText = node_j.Item(strITRForm + "CountryCode").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                x = x + 70
                strText = node_j.Item(strITRForm + "Bankname").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                ' The bank address goes one line below the bank name at the same x (210). y is
                ' restored afterwards so later columns stay on the row's baseline.
                y = y - 20
                strText = node_j.Item(strITRForm + "AddressOfBank").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""
                y = y + 20

                ' The remaining columns fall at x 310 and 390 left-aligned, and at 560
                ' right-aligned.
                x = x + 100
                strText = node_j.Item(strITRForm + "NameAsInAccount").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                x = x + 80
                strText = node_j.Item(strITRForm + "ForeignAccountNumber").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                x = x + 170
                strText = node_j.Item(strITRForm + "PeakBalanceDuringYear").InnerText
                cb.ShowTextAligned(2, strText, x, y, 0)
                strText = ""

                ' A 40-point step leaves room for the address line. For example, the first row is
                ' at 420, its address at 400, and the next row at 380.
                y = y - 40
            Else
                cb.ShowTextAligned(0, "Details as Attached", 250, 420, 0)
                Exit For
            End If
        Next

        y = 300

        For Each node_j In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleFA/" + strITRForm + "DetailsFinancialInterest", nsmgr)
            x = 70
            If node_j.ParentNode.ChildNodes.Count <= 2 Then


                strText = node_j.Item(strITRForm + "CountryName").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                x = x + 70
                strText = node_j.Item(strITRForm + "CountryCode").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                ' Columns are at 70, 140, 260 and 390, with the investment right-aligned at 560.
                x = x + 120
                strText = node_j.Item(strITRForm + "NatureOfEntity").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                x = x + 130
                strText = node_j.Item(strITRForm + "NameOfEntity").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                ' The address drops 5 points, and the +7 then puts the investment 2 points above
                ' the row. For example, from y 300 the address is at 295 and the investment at
                ' 302. After the -20 step the next row is at 282, a net step of 18.
                y = y - 5
                strText = node_j.Item(strITRForm + "AddressOfEntity").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""
                y = y + 7

                x = x + 170
                strText = node_j.Item(strITRForm + "TotalInvestment").InnerText
                cb.ShowTextAligned(2, strText, x, y, 0)
                strText = ""

                y = y - 20

            Else
                cb.ShowTextAligned(0, "Details as Attached", 250, 300, 0)
                Exit For
            End If
        Next

        y = 220

        For Each node_j In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleFA/" + strITRForm + "DetailsImmovableProperty", nsmgr)
            x = 70
            If node_j.ParentNode.ChildNodes.Count <= 2 Then


                strText = node_j.Item(strITRForm + "CountryName").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                x = x + 70
                strText = node_j.Item(strITRForm + "CountryCode").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                ' Property columns are at 70, 140 and 250, with the investment right-aligned at
                ' 250 + 310 = 560.
                x = x + 110
                strText = node_j.Item(strITRForm + "AddressOfProperty").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                x = x + 310
                strText = node_j.Item(strITRForm + "TotalInvestment").InnerText
                cb.ShowTextAligned(2, strText, x, y, 0)
                strText = ""

                ' Rows step 22 points, from 220 to 198 and so on.
                y = y - 22

            Else
                cb.ShowTextAligned(0, "Details as Attached", 250, 220, 0)
                Exit For
            End If
        Next

        y = 130

        For Each node_j In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleFA/" + strITRForm + "DetailsOthAssets", nsmgr)
            x = 70
            If node_j.ParentNode.ChildNodes.Count <= 2 Then


                strText = node_j.Item(strITRForm + "CountryName").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                x = x + 70
                strText = node_j.Item(strITRForm + "CountryCode").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                ' Same layout as the property table: 70, 140, 250, and 560 right-aligned.
                x = x + 110
                strText = node_j.Item(strITRForm + "NatureOfAsset").InnerText
                cb.ShowTextAligned(0, strText, x, y, 0)
                strText = ""

                x = x + 310
                strText = node_j.Item(strITRForm + "TotalInvestment").InnerText
                cb.ShowTextAligned(2, strText, x, y, 0)
                strText = ""

                y = y - 15

            Else
                ' This placeholder is drawn at y 120, 10 points below where the first row would
                ' start (130).
                cb.ShowTextAligned(0, "Details as Attached", 250, 120, 0)
                Exit For
            End If
        Next

        ' The skip-on-error mode is turned off so that failures while closing are raised.
        On Error GoTo 0
        cb.EndText()
        ' The reader stays open until after the document closes, because the imported page's
        ' content comes from it when the output is written.
        document.Close()
        fs.Close()
        reader.Close()
    End Sub

    Sub LoadPage30()
        ' Same steps as LoadPage29, against template page 30 and written to fileStr plus "30.pdf".
        newFile = fileStr + "30.pdf"

        fontSize = 8
        Dim reader As PdfReader = New PdfReader(oldFile)
        Dim psize = reader.GetPageSizeWithRotation(1)
        Dim document As Document = New Document(psize)
        Dim fs = New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As PdfWriter = PdfWriter.GetInstance(document, fs)
        Dim page As PdfImportedPage
        Dim cb As PdfContentByte
        document.Open()
        ' This local font hides any shared bf inside this method: Helvetica, Cp1252 encoding, not
        ' embedded.
        Dim bf = BaseFont.CreateFont("Helvetica", "Cp1252", False)
        cb = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        cb.SetFontAndSize(bf, fontSize)
        page = writer.GetImportedPage(reader, 30)
        cb.AddTemplate(page, 0, 0)

        cb.BeginText()
        On Error Resume Next
        Dim x As Double
        Dim y As Double
        Dim node_j As XmlNode

        ' The signing-authority table starts at y 800, with rows 15 points apart.
        y = 800

        For Each node_j In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleFA/" + strITRForm + "DetailsOfAccntsHvngSigningAuth", nsmgr)
            x = 70
            If node_j.ParentNode.ChildNodes.Count <= 2 Then

                ' Columns are at 70, 210, 310 and 390 left-aligned, with the balance right-aligned
                ' at 550.
                text = node_j.Item(strITRForm + "NameOfInstitution").InnerText
                cb.ShowTextAligned(0, text, x, y, 0)
                ' text is cleared after each draw so a skipped, failing read draws an empty string
                ' instead of repeating the previous field.
                text = ""

                x = x + 140
                text = node_j.Item(strITRForm + "AddressOfInstitution").InnerText
                cb.ShowTextAligned(0, text, x, y, 0)
                text = ""

                x = x + 100
                text = node_j.Item(strITRForm + "NameMentionedInAccnt").InnerText
                cb.ShowTextAligned(0, text, x, y, 0)
                text = ""

                x = x + 80
                text = node_j.Item(strITRForm + "InstitutionAccountNumber").InnerText
                cb.ShowTextAligned(0, text, x, y, 0)
                text = ""

                x = x + 160
                text = node_j.Item(strITRForm + "PeakBalanceOrInvestment").InnerText
                cb.ShowTextAligned(2, text, x, y, 0)
                text = ""

                y = y - 15

            Else
                cb.ShowTextAligned(0, "Details as Attached", 250, 800, 0)
                Exit For
            End If
        Next

        ' The trustee table starts at y 720. Its six columns are at 70, 140, 210, 305, 385 and
        ' 470, all left-aligned.
        y = 720

        For Each node_j In xmlDoc.SelectNodes("//" + strITRForm + "ScheduleFA/" + strITRForm + "DetailsOfTrustOutIndiaTrustee", nsmgr)
            x = 70
            ' The same ScheduleFA-wide child count as on page 29 decides between rows and the
            ' placeholder.
            If node_j.ParentNode.ChildNodes.Count <= 2 Then

                text = node_j.Item(strITRForm + "CountryName").InnerText
                cb.ShowTextAligned(0, text, x, y, 0)
                text = ""

                x = x + 70
                text = node_j.Item(strITRForm + "CountryCode").InnerText
                cb.ShowTextAligned(0, text, x, y, 0)
                text = ""

                x = x + 70
                text = node_j.Item(strITRForm + "NameOfTrust").InnerText
                cb.ShowTextAligned(0, text, x, y, 0)
                text = ""

                x = x + 95
                text = node_j.Item(strITRForm + "NameOfOtherTrustees").InnerText
                cb.ShowTextAligned(0, text, x, y, 0)
                text = ""

                x = x + 80
                text = node_j.Item(strITRForm + "NameOfSettlor").InnerText
                cb.ShowTextAligned(0, text, x, y, 0)
                text = ""

                x = x + 85
                text = node_j.Item(strITRForm + "NameOfBeneficiaries").InnerText
                cb.ShowTextAligned(0, text, x, y, 0)
                text = ""

                y = y - 15

            Else
                cb.ShowTextAligned(0, "Details as Attached", 250, 720, 0)
                Exit For
            End If
        Next

        On Error GoTo 0
        cb.EndText()
        document.Close()
        fs.Close()
        reader.Close()
    End Sub

    ''' <summary>
    ''' Concatenates the PDFs named in fileName, in list order, into outFile, which is created or
    ''' overwritten.
    ''' </summary>
    Public Sub CombineMultiplePDFs(ByVal outFile As String)
        ' step 1: creation of a document-object
        Dim document As New iTextSharp.text.Document()
        ' step 2: we create a writer that listens to the document
        Dim writer As New PdfCopy(document, New FileStream(outFile, FileMode.Create))
        If writer Is Nothing Then
            Exit Sub
        End If
        ' step 3: we open the document
        document.Open()
        ' Each name is joined to Application.StartupPath with a backslash, so names must be
        ' relative to the application folder.
        For Each fName As String In fileName

            ' step 4: we create a reader for a certain document
            Dim reader As New iTextSharp.text.pdf.PdfReader(Application.StartupPath + "\" + fName)
            ' Named destinations are turned into direct page references before any pages are
            ' imported.
            reader.ConsolidateNamedDestinations()
            ' step 5: we add the document to the writer
            For i As Integer = 1 To reader.NumberOfPages
                Dim page As PdfImportedPage = writer.GetImportedPage(reader, i)
                writer.AddPage(page)
            Next i

            ' Capturing form from input pdf and adding it to output pdf...
            Dim form As PRAcroForm = reader.AcroForm

            ' CopyAcroForm runs only when the source has an AcroForm.
            If Not form Is Nothing Then
                writer.CopyAcroForm(reader)
            End If

            reader.Close()
        Next
        ' step 6: we close the document
        writer.Close()
        document.Close()
    End Sub

End Class
