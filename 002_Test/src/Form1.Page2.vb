' Builds the second page of a filled PDF form from return data held in XML. It draws page 2 of the
' template file oldFile as the background of a new PDF named fileStr + "2.pdf". It then writes
' values from xmlDoc over that background at fixed coordinates, and stamps img as a tick mark for
' yes/no boxes. The method depends on shared Form1 state (oldFile, fileStr, bf, fontSize, xmlDoc,
' nsmgr, strITRForm, img), which must be set before it is called. It overwrites newFile and
' changes fontSize, which is left at 10 when it returns.
Imports System.IO
Imports System.Xml
Imports System.Data.OleDb
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Partial Public Class Form1
    Inherits Form

    Public Sub LoadPage2()


        ' Replaces the shared newFile value, so any caller reading newFile afterwards gets this
        ' page's path.
        newFile = fileStr + "2.pdf"

        Dim reader As New iTextSharp.text.pdf.PdfReader(oldFile)
        ' The output page takes its size from page 1 of the template, even though page 2 is the
        ' page that gets drawn.
        Dim rec As iTextSharp.text.Rectangle = reader.GetPageSizeWithRotation(1)

        Dim document As New iTextSharp.text.Document(rec)
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As iTextSharp.text.pdf.PdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance(document, fs)
        document.Open()

        Dim cb As PdfContentByte = writer.DirectContent
        cb.SetColorFill(iTextSharp.text.BaseColor.BLACK)
        cb.SetFontAndSize(bf, fontSize)
        ' Page 2 of the template is imported and drawn at the origin as the background that every
        ' value below is placed on.
        Dim page1 As PdfImportedPage = writer.GetImportedPage(reader, 2)

        cb.AddTemplate(page1, 0, 0)

        cb.BeginText()
        ' From here until error handling is switched off again, any failing statement is skipped.
        ' A missing node then leaves its field blank instead of stopping the page; the str = ""
        ' resets before each read keep an earlier value from printing in its place.
        On Error Resume Next

        Dim str As String
        ' CDate parses the XML date with the current culture before it is reformatted as
        ' day/month/year.
        str = Format(CDate(xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "AuditInfo/" & strITRForm & "AuditDate", nsmgr).InnerText), "dd/MM/yyyy")
        cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, str, 220, 795, 0)

        fontSize = 10
        cb.SetFontAndSize(bf, fontSize)

        Dim xPos As Double
        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "AuditDetails/" & strITRForm & "AuditedSection", nsmgr).InnerText
        ' The audited section decides where the date boxes start: 92E starts them at 120 and 115JC
        ' at 270. Any other section is printed as text at 390, and its boxes start at 420.
        If str = "92E" Then
            xPos = 120
        ElseIf str = "115JC" Then
            xPos = 270
        Else
            cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, str, 390, 760, 0)
            xPos = 420
        End If

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "AuditDetails/" & strITRForm & "DateOfAudit", nsmgr).InnerText
        ' The date becomes six digits drawn one per box, 15 points apart; for example, with
        ' section 92E the digits land at x = 120, 135, 150 and so on.
        str = Format(CDate(str), "ddMMyy")

        Dim count As Integer = 0

        While count <= 6
            cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, str.Chars(count), xPos, 755, 0)
            xPos += 15
            count += 1
        End While

        ' The partner table starts at y = 605. Each partner takes two 15-point rows, so the second
        ' partner starts at 575.
        Dim height As Double = 605
        Dim recNum As Integer = 0
        str = ""

        For Each node As XmlNode In xmlDoc.SelectNodes("//" & strITRForm & "PartA_GEN2/" & strITRForm & "PartnerOrMemberInfo", nsmgr)

            ' If there are more than ten partners, the list stops and "Details as Attached" is
            ' printed instead.
            If node.ParentNode.SelectNodes(strITRForm & "PartnerOrMemberInfo", nsmgr).Count <= 10 Then
                ' The column positions come from cumulative offsets: number at 80, name and city
                ' at 100, share at 240, PAN at 313 and status at 488.
                xPos = 80
                recNum = recNum + 1
                cb.ShowTextAligned(PdfContentByte.ALIGN_CENTER, recNum.ToString, xPos, height, 0)

                fontSize = 6
                cb.SetFontAndSize(bf, fontSize)
                str = ""
                str = node(strITRForm & "PartnerOrMemberName").InnerText
                xPos = xPos + 20
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, str, xPos, height, 0)
                str = ""

                fontSize = 4
                cb.SetFontAndSize(bf, fontSize)
                height = height - 15

                str = node.SelectSingleNode(strITRForm & "AddressDetail/" & strITRForm & "CityOrTownOrDistrict", nsmgr).InnerText
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, str, xPos, height, 0)

                fontSize = 10
                cb.SetFontAndSize(bf, fontSize)

                str = ""
                ' Val turns the share text into a number before it is printed, so text with no
                ' leading number prints as 0.
                str = Val(node(strITRForm & "SharePercentage").InnerText)
                xPos = xPos + 140
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, str, xPos, height, 0)
                str = ""

                str = node(strITRForm & "PAN").InnerText
                xPos = xPos + 73
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, str, xPos, height, 0)

                fontSize = 6
                cb.SetFontAndSize(bf, fontSize)

                str = ""
                str = node(strITRForm & "Status").InnerText
                xPos = xPos + 175
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, str, xPos, height, 0)

                fontSize = 10
                cb.SetFontAndSize(bf, fontSize)
                height = height - 15
            Else
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Details as Attached", 250, 550, 0)
                Exit For
            End If
        Next

        ' The nature-of-business rows start at x = 150, y = 400 and move down 40 points per
        ' business.
        xPos = 150
        height = 400

        For Each node As XmlNode In xmlDoc.SelectNodes("//" & strITRForm & "PartA_GEN2/" & strITRForm & "NatOfBus/" & strITRForm & "Business", nsmgr)
            ' If NatOfBus has more than three children, only the placeholder text is printed and
            ' the loop stops at the first business.
            If node.ParentNode.ChildNodes.Count <= 3 Then
                xPos = 150
                For Each node1 As XmlNode In node
                    str = ""
                    ' Element names are compared with the literal prefix "ITRForm:", not with
                    ' strITRForm, so these fields print only when the XML uses that prefix.
                    If node1.Name = "ITRForm:Code" Then
                        str = node1.InnerText
                        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, str, xPos, height, 0)
                        xPos = xPos + 120
                    End If
                    If node1.Name = "ITRForm:Trade" Then
                        str = ""
                        ' The trade text is split at its first hyphen. The part before the hyphen
                        ' goes on the row, and the rest, hyphen included, goes 15 points lower;
                        ' "A-B" prints "A" and "-B". With no hyphen both Substring calls fail and
                        ' are skipped.
                        str = node1.InnerText.Substring(0, node1.InnerText.IndexOf("-"))
                        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, str, xPos, height, 0)
                        str = ""
                        str = node1.InnerText.Substring(node1.InnerText.IndexOf("-"))
                        cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, str, xPos, height - 15, 0)
                    End If
                Next
                height = height - 40
            Else
                cb.ShowTextAligned(PdfContentByte.ALIGN_LEFT, "Details as Attached", 250, 380, 0)
                Exit For
            End If
        Next

        str = ""
        ' Balance-sheet values are printed right-aligned as they appear in the XML. Totals end at
        ' x = 560 and the reserve breakdown ends at 440.
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "PartnerOrMemberFund/" & strITRForm & "PartnerOrMemberCap", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 560, 225, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "PartnerOrMemberFund/" & strITRForm & "ResrNSurp/" & strITRForm & "RevResr", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 200, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "PartnerOrMemberFund/" & strITRForm & "ResrNSurp/" & strITRForm & "CapResr", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 185, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "PartnerOrMemberFund/" & strITRForm & "ResrNSurp/" & strITRForm & "StatResr", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 170, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "PartnerOrMemberFund/" & strITRForm & "ResrNSurp/" & strITRForm & "OthResr", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 155, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "PartnerOrMemberFund/" & strITRForm & "ResrNSurp/" & strITRForm & "CreditBalOfPLAccount", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 140, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "PartnerOrMemberFund/" & strITRForm & "ResrNSurp/" & strITRForm & "TotResrNSurp", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 560, 125, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "PartnerOrMemberFund/" & strITRForm & "TotPartnerOrMemberFund", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 560, 110, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_BS/" & strITRForm & "FundSrc/" & strITRForm & "LoanFunds/" & strITRForm & "SecrLoan/" & strITRForm & "ForeignCurrLoan", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 65, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "PrevYrMemPartChange", nsmgr).InnerText
        ' The shared img serves as the tick mark, placed through the document at an absolute
        ' position: "Y" ticks the box at 510 and "N" the box at 536. Any other value ticks neither
        ' box.
        If str = "Y" Then
            img.SetAbsolutePosition(510, 742)
            document.Add(img)
        End If
        If str = "N" Then
            img.SetAbsolutePosition(536, 742)
            document.Add(img)
        End If


        str = ""

        ' Reads the flag from the first partner entry that has one; any value other than "YES"
        ' ticks the second box, and no flag ticks neither.
        If xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "PartnerOrMemberInfo/" & strITRForm & "PartnerForeignCompFlg", nsmgr)?.InnerText = "YES" Then
            img.SetAbsolutePosition(322, 715)
            document.Add(img)
        ElseIf xmlDoc.SelectSingleNode("//" & strITRForm & "PartA_GEN2/" & strITRForm & "PartnerOrMemberInfo/" & strITRForm & "PartnerForeignCompFlg", nsmgr) IsNot Nothing Then
            img.SetAbsolutePosition(368, 715)
            document.Add(img)
        End If
        ' Normal error handling is restored here, so failures while ending the text or closing the
        ' files are raised to the caller.
        On Error GoTo 0
        cb.EndText()
        ' The document is closed before the file stream so that the written page is finished
        ' before the stream is released; the template reader is closed last.
        document.Close()
        fs.Close()
        reader.Close()
    End Sub

End Class
