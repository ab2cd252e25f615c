' Builds a one-page PDF by drawing values from the loaded XML over page 11 of the template in
' oldFile, and writes it to fileStr plus "11.pdf". Page 11 is imported as a fixed background, and
' each value is drawn as right-aligned text at fixed coordinates in the shared font bf. The first
' two blocks add up per-item quantities under the RawMaterial and FinishrByProd sections. The rest
' copy single PartB-TI values as their raw text. All lookups use the class-level xmlDoc, nsmgr and
' strITRForm, so these must be loaded before LoadPage11 is called.
Imports System.Xml
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO

Partial Public Class Form1
    Inherits Form


#Region "Page 11"

    Sub LoadPage11()
        ' newFile is a class field, so after this call it names the page 11 output;
        ' FileMode.Create below overwrites any earlier file of that name.
        newFile = fileStr + "11.pdf"
        fontSize = 10


        Dim ds As Dataset
        Dim StocklessProd As Double
        Dim PurchaseQty As Double
        Dim PritYrConsum As Double
        Dim SaleQty As Double
        Dim ClgStock As Double
        Dim PrevyrManfact As Double
        Dim yldFinisProd As Double
        Dim PercentYld As Double
        Dim AnyShortExces As Double
        'Declare a PDF Reader object
        Dim objPDFReader As New PdfReader(oldFile)
        'Declare a Document object and page size
        Dim rect As Rectangle = objPDFReader.GetPageSizeWithRotation(1)

        fontSize = 10
        ' The output page takes page 1's size and rotation, while page 11 is stamped at 0,0, so
        ' the overlay lines up only when page 11 has the same size.
        Dim doc As New Document(rect)
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)

        'Add a text wherever you want
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, fs)
        ' The document must be opened before the writer's direct content can be drawn on.
        doc.Open()

        ' DirectContent draws above the imported template; coordinates are PDF points from the
        ' bottom-left corner, so a larger y is higher on the page.
        Dim cb As PdfContentByte = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        cb.SetFontAndSize(bf, fontSize)
        Dim strText As String
        StocklessProd = PurchaseQty = SaleQty = ClgStock = AnyShortExces = PritYrConsum = yldFinisProd = PercentYld = PrevyrManfact = 0

        ' Imported page numbers are 1-based, so this is the eleventh page of the template.
        Dim page11 As PdfImportedPage = writer.GetImportedPage(objPDFReader, 11)
        cb.AddTemplate(page11, 0, 0)
        cb.BeginText()
        ' From here a statement that throws is skipped. If a lookup fails, for example because
        ' SelectSingleNode finds nothing and InnerText is read on Nothing, strText keeps the empty
        ' string set after the previous draw, and that field prints blank.
        On Error Resume Next

        ds = New DataSet()
        ds.ReadXml(New XmlNodeReader(nodeList(0)))

        ' For Each over the single RawMaterial node walks its child nodes; each child is one item,
        ' and its own children are fields summed by name. Node.Name includes the prefix, so
        ' strITRForm must match the prefix used in the XML. Two items with PurchaseQty 100 and 250
        ' print 350.
        For Each node11 As System.Xml.XmlNode In xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_QD/" & strITRForm & "ManfactrConcern/" & strITRForm & "RawMaterial", nsmgr)
            For Each node11c1 As System.Xml.XmlNode In node11
                If node11c1.Name = strITRForm & "PurchaseQty" Then
                    ' Val reads the leading number of the text and gives 0 for empty or
                    ' non-numeric text, so "12.5" adds 12.5 and "abc" adds nothing.
                    PurchaseQty = PurchaseQty + Val(node11c1.InnerText)
                End If
                If node11c1.Name = strITRForm & "PrevYrConsum" Then
                    PritYrConsum = PritYrConsum + Val(node11c1.InnerText)
                End If
                If node11c1.Name = strITRForm & "SaleQty" Then
                    SaleQty = SaleQty + Val(node11c1.InnerText)
                End If
                If node11c1.Name = strITRForm & "ClgStock" Then
                    ClgStock = ClgStock + Val(node11c1.InnerText)
                End If
                If node11c1.Name = strITRForm & "yldFinisProd" Then
                    yldFinisProd = yldFinisProd + Val(node11c1.InnerText)
                End If
                If node11c1.Name = strITRForm & "PercentYld" Then
                    ' Percentages are added like quantities, so two items with PercentYld 40 and
                    ' 60 print 100.
                    PercentYld = PercentYld + Val(node11c1.InnerText)
                End If
                If node11c1.Name = strITRForm & "AnyShortExces" Then
                    AnyShortExces = AnyShortExces + Val(node11c1.InnerText)
                End If
            Next
        Next


        'col5.2
        strText = PurchaseQty
        ' Assigning the Double converts it to text with no fixed decimals. The right edge sits at
        ' x=550, and rows step down 15 points from y=800, except that the yield row is only 10
        ' below the one above it.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 800, 0)
        ' Clearing after each draw means a later failed lookup prints blank instead of repeating
        ' this value.
        strText = ""

        'col7.2
        strText = PritYrConsum
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 785, 0)
        strText = ""

        'Col9.2
        strText = SaleQty
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 770, 0)
        strText = ""


        'col11.2
        strText = ClgStock
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 755, 0)
        strText = ""

        strText = yldFinisProd
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 745, 0)
        strText = ""


        strText = PercentYld
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 730, 0)
        strText = ""

        strText = AnyShortExces
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 715, 0)
        strText = ""
        ' The finished-product block reuses the same accumulators, so without this reset its
        ' totals would include the raw-material sums.
        StocklessProd = 0 : PurchaseQty = 0 : SaleQty = 0 : ClgStock = 0 : AnyShortExces = 0 : PritYrConsum = 0 : yldFinisProd = 0 : PercentYld = 0 : PrevyrManfact = 0

        ' Same record walk as above, but over FinishrByProd; OpeningStock is summed into
        ' StocklessProd, PrevyrManfact is read only here, and no yield fields are summed.
        For Each node11 As System.Xml.XmlNode In xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_QD/" & strITRForm & "ManfactrConcern/" & strITRForm & "FinishrByProd", nsmgr)
            For Each node11c1 As System.Xml.XmlNode In node11
                If node11c1.Name = strITRForm & "OpeningStock" Then
                    StocklessProd = StocklessProd + Val(node11c1.InnerText)
                End If
                If node11c1.Name = strITRForm & "PurchaseQty" Then
                    PurchaseQty = PurchaseQty + Val(node11c1.InnerText)
                End If
                If node11c1.Name = strITRForm & "PrevyrManfact" Then
                    PrevyrManfact = PrevyrManfact + Val(node11c1.InnerText)
                End If
                If node11c1.Name = strITRForm & "SaleQty" Then
                    SaleQty = SaleQty + Val(node11c1.InnerText)
                End If
                If node11c1.Name = strITRForm & "ClgStock" Then
                    ClgStock = ClgStock + Val(node11c1.InnerText)
                End If

                If node11c1.Name = strITRForm & "AnyShortExces" Then
                    AnyShortExces = AnyShortExces + Val(node11c1.InnerText)
                End If
            Next
        Next


        strText = StocklessProd
        ' The finished-product rows run from y=685 down to y=610, 15 points apart.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 685, 0)
        strText = ""


        strText = PurchaseQty
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 670, 0)
        strText = ""

        strText = PrevyrManfact
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 655, 0)
        strText = ""


        strText = SaleQty
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 640, 0)
        strText = ""

        strText = ClgStock
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 625, 0)
        strText = ""

        strText = AnyShortExces
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 610, 0)
        strText = ""

        'Partb-TI:::::Over ICDS incme from house property

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "IncomeFromHP", nsmgr).InnerText

        ' From here values are printed exactly as their InnerText, with no numeric parsing or
        ' formatting, so the XML text appears as written.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 570, 0)
        strText = ""


        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "ProfBusGain/" & strITRForm & "ProfGainNoSpecBus", nsmgr).InnerText

        ' Component amounts are right-aligned at x=435 and section totals at x=550, giving two
        ' columns on the page.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 540, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "ProfBusGain/" & strITRForm & "ProfGainSpecBus", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 505, 0)
        strText = ""


        'col 4:22
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "ProfBusGain/" & strITRForm & "ProfGainSpecifiedBus", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 485, 0)
        strText = ""


        'Col5:22
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "ProfBusGain/" & strITRForm & "TotProfBusGain", nsmgr).InnerText
        ' The business income total goes in the right-hand column, below the three component rows
        ' at x=435.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 465, 0)
        strText = ""

        'Col4:23(i)
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "CapGain/" & strITRForm & "ShortTerm/" & strITRForm & "ShortTerm15Per", nsmgr).InnerText
        ' Short-term gain parts run from y=420 down to y=370, and their total uses the same x=435
        ' column as the parts.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 420, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "CapGain/" & strITRForm & "ShortTerm/" & strITRForm & "ShortTerm30Per", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 405, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "CapGain/" & strITRForm & "ShortTerm/" & strITRForm & "ShortTermAppRate", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 390, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "CapGain/" & strITRForm & "ShortTerm/" & strITRForm & "TotalShortTerm", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 370, 0)
        strText = ""

        'col4:23(ii)
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "CapGain/" & strITRForm & "LongTerm/" & strITRForm & "LongTerm10Per", nsmgr).InnerText

        ' Long-term gain parts follow the same layout as the short-term ones, from y=340 down to
        ' y=310.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 340, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "CapGain/" & strITRForm & "LongTerm/" & strITRForm & "LongTerm20Per", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 325, 0)
        strText = ""


        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "CapGain/" & strITRForm & "LongTerm/" & strITRForm & "TotalLongTerm", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 310, 0)
        strText = ""


        'col5:24

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "CapGain/" & strITRForm & "TotalCapGains", nsmgr).InnerText

        ' The overall capital gains total returns to the right-hand column at x=550.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 295, 0)
        strText = ""


        'col4:25
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "IncFromOS/" & strITRForm & "OtherSrcThanOwnRaceHorse", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 265, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "IncFromOS/" & strITRForm & "IncChargblSplRate", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 235, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "IncFromOS/" & strITRForm & "FromOwnRaceHorse", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 435, 220, 0)
        strText = ""

        'col5:25

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "IncFromOS/" & strITRForm & "TotIncFromOS", nsmgr).InnerText

        ' The other-sources total is right-aligned at x=550, after its three parts at x=435.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 200, 0)
        strText = ""

        'col5:26
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "TotalTI", nsmgr).InnerText

        ' From here to the end every value is a single total in the x=550 column, stepping down 15
        ' points per row except for the final 30-point gap.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 185, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "CurrentYearLoss", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 170, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "BalanceAfterSetoffLosses", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 155, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "BroughtFwdLossesSetoff", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 140, 0)
        strText = ""

        'col5:29

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "GrossTotalIncome", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 125, 0)
        strText = ""


        'Col5:30
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "IncChargeTaxSplRate111A112", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 110, 0)
        strText = ""


        'Col5:31
        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "DeductionsUnder10Aor10AA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 95, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" & strITRForm & "PartB-TI/" & strITRForm & "DeductionsUndSchVIADtl/" & strITRForm & "PartBchapterVIA", nsmgr).InnerText
        ' No reset follows, because this is the last value drawn.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 65, 0)

        ' Normal error handling is restored before closing, so a failure while ending text or
        ' closing files raises instead of being skipped.
        On Error GoTo 0
        ' EndText closes the text block opened by BeginText and must run before the document is
        ' closed.
        cb.EndText()
        ' Closing the document writes the page, including the copied template content, then the
        ' output stream and the reader are released.
        doc.Close()
        fs.Close()
        ' The reader is closed last because the imported page's content is read from it while the
        ' document is written.
        objPDFReader.Close()

    End Sub

#End Region

End Class
