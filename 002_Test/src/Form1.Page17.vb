' Builds one output PDF by drawing page 17 of the source PDF at oldFile as a background and
' printing depreciation figures from the loaded XML document over it at fixed coordinates.
' LoadPage17 is the only method, and it reads form fields that must be set before it runs: fileStr
' and oldFile for the paths, bf for the font, and xmlDoc, nsmgr and strITRForm for the XPath
' lookups. Each value goes from one XPath query into the shared strText variable and straight onto
' the page's direct content, one grid cell at a time. Six column blocks of fifteen
' DepreciationDetail elements under ScheduleDOA are printed at 7 points, then ScheduleDEP summary
' totals at 10 points. A complete run leaves the fontSize field at 10 and newFile naming the file
' it wrote.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The page is built from two sources in order: the source page drawn first, then the XML
    ''' values printed over it. Only failures inside the trapped region further down are absorbed;
    ''' the file-opening and page-import steps before it are not trapped, so their errors reach the
    ''' caller.
    ''' </summary>
    Public Sub LoadPage17()
        ' The output name is fileStr with "17.pdf" appended directly, with no separator added, so
        ' a fileStr of Ret_ yields Ret_17.pdf.
        newFile = fileStr + "17.pdf"
        ' fontSize is a form field, not a local; 7 points fits the dense six-column grid, and the
        ' same field is raised to 10 before the summary section.
        fontSize = 7
        ' The reader has to stay open until the end, because the imported page is still read from
        ' it when the document is closed.
        Dim reader As PdfReader = New PdfReader(oldFile)
        ' The new page takes the size and rotation of page 1 of the source, not of page 17; page
        ' 17 is drawn unscaled at the origin, so the two sizes must match for the background to
        ' fill the page.
        Dim pageSize As Rectangle = reader.GetPageSizeWithRotation(1)
        ' Margins play no part here, since everything is drawn on the direct content at absolute
        ' coordinates.
        Dim doc As Document = New Document(pageSize)

        ' FileMode.Create replaces any existing file of that name, so running the method again
        ' overwrites the previous page 17 output.
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        ' The writer must be bound to the document and stream before doc.Open; everything drawn on
        ' its direct content ends up in fs.
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, fs)


        ' Opening the document starts its first page, which is the page DirectContent draws on.
        doc.Open()
        Dim cb As PdfContentByte
        ' DirectContent is written in call order, so because the imported page is added first,
        ' every later text operation paints over it.
        cb = writer.DirectContent
        ' Text is filled with the current fill colour, so this sets the colour of every figure
        ' printed below.
        cb.SetColorFill(BaseColor.BLACK)
        ' bf must already hold a base font; setting it before any text means the first
        ' ShowTextAligned already has a font and size.
        cb.SetFontAndSize(bf, fontSize)
        ' PdfReader page numbers are one-based, so 17 is the seventeenth page of oldFile and the
        ' source must have at least that many pages.
        Dim page1 As PdfImportedPage = writer.GetImportedPage(reader, 17)
        ' Offsets 0, 0 put the source page's lower-left corner on the new page's origin with no
        ' scaling, so every coordinate below is in the source page's own point grid.
        cb.AddTemplate(page1, 0, 0)
        ' All ShowTextAligned calls sit inside this one text object; EndText near the end closes
        ' it.
        cb.BeginText()
        ' From here to EndText a failing statement is skipped and the next one runs. When an XML element is missing, SelectSingleNode returns Nothing and the
        ' .InnerText access throws, so the assignment to strText never happens. Clearing strText
        ' to "" after each value is what leaves that slot blank instead of printing the previous
        ' figure again.
        On Error Resume Next

        ' strText is reused for every cell. It starts as Nothing, so the first lookup is the only
        ' one that can put Nothing rather than an empty string in front of ShowTextAligned, and
        ' any error that call raises is skipped like the rest.
        Dim strText As String

        ' First column block, Building at Rate5, right edge x = 272. Each query starts with //, so
        ' it selects the first matching element anywhere in the document in document order, and
        ' every step name carries the strITRForm prefix that nsmgr must be able to resolve. All
        ' six blocks read the same fifteen element names in the same order at the same y
        ' positions.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        ' ALIGN_RIGHT makes 272 the right edge of the text, so figures of any length line up on
        ' their last character; PDF y grows upward, so 725 is the top row and later rows use
        ' smaller y values. The final 0 is the rotation angle.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 725, 0)
        strText = ""

        ' Only three parts of the path change from cell to cell: the asset step, the rate step and
        ' the last element name, giving //ScheduleDOA/asset/rate/DepreciationDetail/element with
        ' every step prefixed.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 705, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 685, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 665, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        ' The gap between the fourth and fifth rows is 35 points (665 to 630), where most rows are
        ' 20 apart; every column repeats it, so a row moved in one block must move in all six to
        ' stay level.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 630, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 610, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 590, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        ' Row spacing is not a fixed pitch: 590 to 565 is 25, 565 down to 505 goes in 15-point
        ' steps, 505 to 485 is 20, then 485 to 460 and 460 to 435 are 25 each.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 565, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 550, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 535, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 520, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        ' TotalDepreciation is printed exactly as the XML holds it; nothing here adds up the rows
        ' above, so a mismatch in the source shows unchanged on the page.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 505, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 485, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 460, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate5/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText
        ' WDVLastDay at y = 435 is the last of the fifteen rows; the next block starts again at
        ' 725 with a new x.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 272, 435, 0)
        strText = ""


        ' Second block, the same fifteen elements under Building/Rate10, with right edge x = 330,
        ' 58 points right of the first column. For example, AdditionsGrThan180Days here ends at x
        ' = 330, y = 705, level with the Rate5 value that ends at 272.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 725, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 705, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 685, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 665, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 630, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 610, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 590, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 565, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 550, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 535, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 520, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 505, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 485, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 460, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 330, 435, 0)
        strText = ""


        ' Third block, Building/Rate100, at x = 390. The gaps between the six right edges are
        ' uneven (58, 60, 65, 65 and 50 points), so each x is a fixed figure rather than a
        ' computed step.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 725, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 705, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 685, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 665, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 630, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 610, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 590, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 565, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 550, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 535, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 520, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 505, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 485, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 460, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Building/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 390, 435, 0)
        strText = ""


        ' Fourth block switches the asset step to FurnitureFittings with Rate10 at x = 455; Rate10
        ' also appears under Building, so only the asset step keeps these two columns apart.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 725, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 705, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 685, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 665, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 630, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 610, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 590, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 565, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 550, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 535, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 520, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 505, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 485, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 460, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "FurnitureFittings/" + strITRForm + "Rate10/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 455, 435, 0)
        strText = ""


        ' Fifth block, IntangibleAssets/Rate25, at x = 520.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 725, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 705, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 685, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 665, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 630, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 610, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 590, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 565, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 550, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 535, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 520, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 505, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 485, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 460, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "IntangibleAssets/" + strITRForm + "Rate25/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 520, 435, 0)
        strText = ""


        ' Sixth block, Ships/Rate20, at x = 570, the rightmost column; with right alignment a long
        ' figure grows leftward from this edge toward the 520 column.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 725, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 705, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 685, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 665, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 630, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 610, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 590, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 565, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 550, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 535, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 520, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 505, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 485, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 460, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDOA/" + strITRForm + "Ships/" + strITRForm + "Rate20/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 570, 435, 0)
        strText = ""

        ' The summary section uses 10-point text. The new size applies to every ShowTextAligned
        ' after it, and because error trapping is still on, a failure in this call would leave the
        ' rest of the page at 7 points.
        fontSize = 10
        cb.SetFontAndSize(bf, fontSize)

        ' The seven PlantMachinerySummary percentage blocks print in one column with right edge x
        ' = 440, from y = 350 down to 225 in 20-point steps, except for a 25-point step from 270
        ' to 245.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "PlantMachinerySummary/" + strITRForm + "DeprBlockTot15Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 350, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "PlantMachinerySummary/" + strITRForm + "DeprBlockTot30Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 330, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "PlantMachinerySummary/" + strITRForm + "DeprBlockTot40Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 310, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "PlantMachinerySummary/" + strITRForm + "DeprBlockTot50Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 290, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "PlantMachinerySummary/" + strITRForm + "DeprBlockTot60Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 270, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "PlantMachinerySummary/" + strITRForm + "DeprBlockTot80Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 245, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "PlantMachinerySummary/" + strITRForm + "DeprBlockTot100Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 225, 0)
        strText = ""

        ' TotPlntMach goes in a second column with right edge 550, 20 points below the last block
        ' figure at 225, which keeps the total apart from its parts.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "PlantMachinerySummary/" + strITRForm + "TotPlntMach", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 205, 0)
        strText = ""

        ' BuildingSummary follows the same pattern: three blocks at x = 440 (y = 170, 150, 130)
        ' and the total TotBuildng at x = 550, y = 115, a 15-point step below.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "BuildingSummary/" + strITRForm + "DeprBlockTot5Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 170, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "BuildingSummary/" + strITRForm + "DeprBlockTot10Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 150, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "BuildingSummary/" + strITRForm + "DeprBlockTot100Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 440, 130, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "BuildingSummary/" + strITRForm + "TotBuildng", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 115, 0)
        strText = ""

        ' FurnitureSummary, IntangibleAssetSummary and ShipsSummary are queried as whole nodes.
        ' InnerText joins the text of all descendant nodes with no separator, so if a node holds
        ' child elements their values print as one run at x = 550.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "FurnitureSummary", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 95, 0)
        strText = ""

        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "IntangibleAssetSummary", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 75, 0)
        strText = ""

        ' ShipsSummary at y = 55 is the lowest value on the page; the three whole-node rows are 20
        ' points apart.
        strText = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDEP/" + strITRForm + "SummaryFromDeprSch/" + strITRForm + "ShipsSummary", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strText, 550, 55, 0)
        strText = ""

        ' Error trapping ends before cleanup, so a failure in EndText or in closing the document,
        ' stream or reader is raised to the caller instead of being skipped.
        On Error GoTo 0
        ' EndText closes the text object opened by BeginText and has to come before doc.Close so
        ' that the page's content is complete when the page is finished.
        cb.EndText()
        ' Closing the document finishes the page and writes the rest of the PDF, including the
        ' imported page read from reader; until this runs the file on disk is incomplete.
        doc.Close()
        ' The output file handle is released only after the document has finished writing through
        ' it.
        fs.Close()
        ' The reader is closed last because doc.Close still reads the imported page from it.
        reader.Close()
    End Sub

End Class
