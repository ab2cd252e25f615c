' Produces a one-page PDF that reproduces page 19 of the source PDF and prints capital-gains
' figures from the loaded XML return over it. LoadPage19 opens a reader on oldFile and creates a
' document sized from that file's first page. It stamps page 19 as a background template, then
' looks up each ScheduleCG node and draws its text right-aligned at a fixed point. It relies on
' form state set elsewhere: fileStr, oldFile, the font bf, xmlDoc, the namespace manager nsmgr and
' the prefix strITRForm. It leaves newFile and fontSize holding this page's values.
Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Security.Permissions
Imports System.Runtime.CompilerServices

Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.Xml
Imports System.Xml.XPath


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Sub LoadPage19()
        ' The output path is fileStr with "19.pdf" appended. newFile and fontSize are form fields,
        ' so after this call they keep this page's values for any code that reads them next.
        newFile = fileStr + "19.pdf"
        fontSize = 10
        Dim reader As New PdfReader(oldFile)
        ' Size and rotation are taken from page 1 of the source, and page 19 is later drawn onto a
        ' page of that size.
        Dim size As iTextSharp.text.Rectangle = reader.GetPageSizeWithRotation(1)
        Dim pdfDoc = New Document(size)
        ' FileMode.Create replaces any existing file of the same name, so running the method again
        ' rewrites the page instead of failing.
        Dim fs = New FileStream(newFile, FileMode.Create, FileAccess.Write)

        ' GetInstance ties the writer to both the document and the stream.
        Dim writer As PdfWriter = PdfWriter.GetInstance(pdfDoc, fs)
        ' Open must come before anything is drawn through DirectContent, because it starts the
        ' first page.
        pdfDoc.Open()

        ' All later drawing goes through this one content byte, so the colour and font set here
        ' stay in effect for every figure on the page.
        Dim cb As PdfContentByte = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        cb.SetFontAndSize(bf, fontSize)

        ' Page numbers are 1-based, so 19 selects the nineteenth page of oldFile. Its content
        ' stays linked to reader until the document is closed.
        Dim page As PdfImportedPage = writer.GetImportedPage(reader, 19)
        ' Placing the template at (0, 0) with no scaling keeps the source layout at its own
        ' coordinates, so the fixed x and y positions below line up with that page.
        cb.AddTemplate(page, 0, 0)
        Dim xfaVal As String
        ' Every ShowTextAligned call below must sit between BeginText and EndText.
        cb.BeginText()
        ' Until EndText any failing statement is skipped and the next one runs. A node missing from
        ' the XML makes .InnerText fail on Nothing, and only that one figure is skipped.
        On Error Resume Next

        '========================================================================================
        'For Short Term

        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SaleofLandBuild/" + strITRForm + "ExemptionOrDednUs54/" + strITRForm + "ExemptionGrandTotal", nsmgr).InnerText
        ' Each lookup starts with "//", so the path can match anywhere in the XML, and each step
        ' carries the strITRForm prefix that nsmgr resolves. Text is right-aligned, so x is where
        ' the figure ends: 460 for amounts inside a block and 575 for the block result. y falls
        ' from 800 near the top toward 50 at the bottom.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 800, 0)
        ' Clearing xfaVal before each lookup matters under Resume Next. If the node is missing,
        ' the failed assignment leaves the empty string, so the next ShowTextAligned draws nothing
        ' rather than repeating the figure above. For example, without an ImproveCost node the
        ' line at y 680 stays blank instead of showing the AquisitCost amount.
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SaleofLandBuild/" + strITRForm + "CapgainonAssets", nsmgr).InnerText
        ' CapgainonAssets closes each block in the right-hand column at x 575. Here it sits ten
        ' points below the block's last inner line (800 to 790).
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 575, 790, 0)

        xfaVal = ""
        ' The slump-sale block has no DeductSec48 entries, so only consideration, net worth and
        ' the result are drawn.
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SlumpSaleInStcg/" + strITRForm + "FullConsideration", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 765, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SlumpSaleInStcg/" + strITRForm + "NetWorthOfDivision", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 750, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SlumpSaleInStcg/" + strITRForm + "CapgainonAssets", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 575, 740, 0)

        xfaVal = ""
        ' EquityMFonSTTDtls is looked up afresh for each field, and SelectSingleNode returns the
        ' first match in document order. If the XML holds several such entries, only the first
        ' one's values appear.
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "EquityMFonSTT/" + strITRForm + "EquityMFonSTTDtls/" + strITRForm + "FullConsideration", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 715, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "EquityMFonSTT/" + strITRForm + "EquityMFonSTTDtls/" + strITRForm + "DeductSec48/" + strITRForm + "AquisitCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 690, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "EquityMFonSTT/" + strITRForm + "EquityMFonSTTDtls/" + strITRForm + "DeductSec48/" + strITRForm + "ImproveCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 680, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "EquityMFonSTT/" + strITRForm + "EquityMFonSTTDtls/" + strITRForm + "DeductSec48/" + strITRForm + "ExpOnTrans", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 665, 0)
        xfaVal = ""
        ' TotalDedn is not computed here from the three costs above. The page prints the value
        ' stored in the XML.
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "EquityMFonSTT/" + strITRForm + "EquityMFonSTTDtls/" + strITRForm + "DeductSec48/" + strITRForm + "TotalDedn", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 652, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "EquityMFonSTT/" + strITRForm + "EquityMFonSTTDtls/" + strITRForm + "BalanceCG", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 640, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "EquityMFonSTT/" + strITRForm + "EquityMFonSTTDtls/" + strITRForm + "LossSec94of7Or94of8", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 620, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "EquityMFonSTT/" + strITRForm + "EquityMFonSTTDtls/" + strITRForm + "CapgainonAssets", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 575, 585, 0)

        xfaVal = ""
        ' The two NRI amounts have no inner-column figures and go straight to x 575, 15 points
        ' apart.
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "NRITransacSec48Dtl/" + strITRForm + "NRItaxSTTPaid", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 575, 550, 0)

        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "NRITransacSec48Dtl/" + strITRForm + "NRItaxSTTNotPaid", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 575, 535, 0)

        '============================================================================================

        xfaVal = ""
        ' NRISecur115AD uses the same fields as the equity block, including DeductSec48, placed
        ' lower on the page. Only the y values differ.
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "FullConsideration", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 505, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "DeductSec48/" + strITRForm + "AquisitCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 480, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "DeductSec48/" + strITRForm + "ImproveCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 465, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "DeductSec48/" + strITRForm + "ExpOnTrans", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 455, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "DeductSec48/" + strITRForm + "TotalDedn", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 445, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "BalanceCG", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 430, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "LossSec94of7Or94of8", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 400, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "CapgainonAssets", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 575, 375, 0)

        '============================================================================================

        xfaVal = ""
        ' SaleOnOtherAssets adds an ExemptionOrDednUs54 total at y 220, between its loss line and
        ' its result.
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "FullConsideration", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 345, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "DeductSec48/" + strITRForm + "AquisitCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 320, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "DeductSec48/" + strITRForm + "ImproveCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 310, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "DeductSec48/" + strITRForm + "ExpOnTrans", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 297, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "DeductSec48/" + strITRForm + "TotalDedn", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 285, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "BalanceCG", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 270, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "LossSec94of7Or94of8", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 250, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "ExemptionOrDednUs54/" + strITRForm + "ExemptionGrandTotal", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 220, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "CapgainonAssets", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 575, 205, 0)

        '============================================================================================

        xfaVal = ""
        ' This exemption total goes in the result column at 575, unlike the land-and-building
        ' exemption at the top of the page, which is drawn at 460.
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "AmtDeemedCGSec54Dtls/" + strITRForm + "ExemptionOrDednUs54/" + strITRForm + "ExemptionGrandTotal", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 575, 190, 0)

        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "DeemedSTCGDeprAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 575, 175, 0)

        '============================================================================================

        xfaVal = ""
        ' TotalSTCG is printed as stored, as the last short-term line at y 160.
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "ShortTermCapGain/" + strITRForm + "TotalSTCG", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 575, 160, 0)

        '============================================================================================
        'For Long Term

        xfaVal = ""
        ' Long-term figures start at y 125 and go only as far as ImproveCost at y 50, the lowest
        ' point drawn on this page.
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofLandBuild/" + strITRForm + "FullConsideration", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 125, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofLandBuild/" + strITRForm + "PropertyValuation", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 110, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofLandBuild/" + strITRForm + "FullConsideration50C", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 95, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofLandBuild/" + strITRForm + "DeductSec48/" + strITRForm + "AquisitCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 65, 0)
        xfaVal = ""
        xfaVal = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofLandBuild/" + strITRForm + "DeductSec48/" + strITRForm + "ImproveCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, xfaVal, 460, 50, 0)
        ' On Error GoTo 0 turns the skip-on-error handling off, so a failure in EndText or the
        ' closes that follow is raised to the caller instead of ignored.
        On Error GoTo 0
        ' EndText must come before the document is closed so the text block is finished before the
        ' page content is written out.
        cb.EndText()
        ' Closing the document finishes the page and writes the imported page 19, which still
        ' reads from reader. That is why reader is closed only after this call.
        pdfDoc.Close()
        ' The stream is closed after the document so everything the writer produced has already
        ' been handed to it.
        fs.Close()
        reader.Close()
    End Sub
End Class
