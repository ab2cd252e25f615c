' Fills in one page of a PDF form by copying page 20 of the source PDF into a new file and
' printing values from the loaded XML over it. LoadPage20 relies on form-level state set elsewhere
' in Form1: the output base name fileStr, the source path oldFile, the font bf, the XML document
' xmlDoc with its namespace manager nsmgr, and strITRForm, which is joined to every element name
' in each path. Each value is found by an XPath under ScheduleCG/LongTermCapGain and drawn
' right-aligned at fixed page coordinates, so the layout only lines up with that template page.
' Lookups run under On Error Resume Next, so a missing element leaves its slot blank instead of
' stopping the page.
Imports System
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Windows.Forms
Imports iTextSharp.text
Imports iTextSharp.text.pdf


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the finished page straight to disk and returns nothing. Nothing here checks that
    ''' xmlDoc, nsmgr, strITRForm, bf, oldFile and fileStr are set, so the caller must set them
    ''' first.
    ''' </summary>
    Sub LoadPage20()
        ' The output name is fileStr with "20.pdf" appended, so a fileStr of "out" gives
        ' "out20.pdf". FileMode.Create below overwrites any existing file with that name.
        newFile = fileStr + "20.pdf"
        ' fontSize is a shared field, not a local, so it stays at 10 after this method returns.
        fontSize = 10
        Dim text As String
        Dim rdr As New pdf.PdfReader(oldFile)
        ' The output page takes its size, including rotation, from page 1 of the source, even
        ' though the content imported below comes from page 20.
        Dim rct As iTextSharp.text.Rectangle = rdr.GetPageSizeWithRotation(1)
        Dim doc As New iTextSharp.text.Document(rct)
        Dim file As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        ' GetInstance ties the writer to both the document and the stream. doc.Open must come
        ' before the direct content is drawn on.
        Dim writer As PdfWriter = PdfWriter.GetInstance(doc, file)
        doc.Open()
        ' Everything on the page is drawn on DirectContent, the writer's own content layer, rather
        ' than added through doc.
        Dim cb As PdfContentByte = writer.DirectContent
        cb.SetColorFill(iTextSharp.text.BaseColor.BLACK)
        ' The font has to be set before any text is shown. bf is the shared BaseFont, and the size
        ' is the 10 set above.
        cb.SetFontAndSize(bf, fontSize)
        ' The page number is 1-based, so this copies the twentieth page of oldFile as a reusable
        ' template.
        Dim page1 As PdfImportedPage = writer.GetImportedPage(rdr, 20)
        ' The template is placed at the origin with no scaling, so the absolute coordinates used
        ' below land on the matching printed boxes.
        cb.AddTemplate(page1, 0, 0)
        ' BeginText opens a text object. Every ShowTextAligned call must come between this and
        ' EndText.
        cb.BeginText()
        ' From here on, a failing statement is skipped and execution carries on with the next one.
        ' Errors in the setup above still reach the caller.
        On Error Resume Next

        ' When the element is absent, SelectSingleNode returns Nothing and reading InnerText
        ' raises an error. Resume Next then skips the whole assignment, so text keeps its previous
        ' value. For this first lookup, text has not been assigned yet.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofLandBuild/" + strITRForm + "DeductSec48/" + strITRForm + "ExpOnTrans", nsmgr).InnerText
        ' ALIGN_RIGHT makes the string end at x = 460, so amounts of any length line up on their
        ' right edge. The y value of 800 is measured up from the bottom edge, so rows with smaller
        ' y sit lower. A rotation of 0 keeps the text horizontal.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 800, 0)
        ' Clearing text before each lookup stops a missing element from reprinting the previous
        ' value. For example, if TotalDedn is absent, its assignment is skipped and an empty
        ' string is drawn at (460, 785), not the ExpOnTrans amount.
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofLandBuild/" + strITRForm + "DeductSec48/" + strITRForm + "TotalDedn", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 785, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofLandBuild/" + strITRForm + "BalanceCG", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 772, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofLandBuild/" + strITRForm + "ExemptionOrDednUs54/" + strITRForm + "ExemptionGrandTotal", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 755, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofLandBuild/" + strITRForm + "CapgainonAssets", nsmgr).InnerText
        ' x moves to 575 for CapgainonAssets. Each block's resulting figure goes in a second
        ' column to the right of the 460 column that holds the working amounts.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 575, 740, 0)
        text = ""
        ' The slump-sale block starts here with the same pattern of lookup and draw. Its rows keep
        ' stepping down the page from y = 710.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SlumpSaleInLtcg/" + strITRForm + "FullConsideration", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 710, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SlumpSaleInLtcg/" + strITRForm + "NetWorthOfDivision", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 700, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SlumpSaleInLtcg/" + strITRForm + "SlumpBalance", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 685, 0)
        text = ""
        ' Because the path names SlumpSaleInLtcg, this picks that block's ExemptionGrandTotal and
        ' not the one under SaleofLandBuild. Each block reuses the same child element names.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SlumpSaleInLtcg/" + strITRForm + "ExemptionOrDednUs54/" + strITRForm + "ExemptionGrandTotal", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 675, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SlumpSaleInLtcg/" + strITRForm + "CapgainonAssets", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 575, 660, 0)

        text = ""
        ' The bonds and debentures block adds separate acquisition and improvement cost rows
        ' before the transfer expenses and total.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofBondsDebntr/" + strITRForm + "FullConsideration", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 635, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofBondsDebntr/" + strITRForm + "DeductSec48/" + strITRForm + "AquisitCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 610, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofBondsDebntr/" + strITRForm + "DeductSec48/" + strITRForm + "ImproveCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 595, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofBondsDebntr/" + strITRForm + "DeductSec48/" + strITRForm + "ExpOnTrans", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 583, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofBondsDebntr/" + strITRForm + "DeductSec48/" + strITRForm + "TotalDedn", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 572, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofBondsDebntr/" + strITRForm + "BalanceCG", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 560, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofBondsDebntr/" + strITRForm + "ExemptionOrDednUs54/" + strITRForm + "ExemptionGrandTotal", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 545, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleofBondsDebntr/" + strITRForm + "CapgainonAssets", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 575, 535, 0)

        text = ""
        ' This block has an extra Proviso112Applicabledtls level. If several such elements exist,
        ' SelectSingleNode returns only the first in document order, so only that one is printed.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "Proviso112Applicable/" + strITRForm + "Proviso112Applicabledtls/" + strITRForm + "FullConsideration", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 500, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "Proviso112Applicable/" + strITRForm + "Proviso112Applicabledtls/" + strITRForm + "DeductSec48/" + strITRForm + "AquisitCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 475, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "Proviso112Applicable/" + strITRForm + "Proviso112Applicabledtls/" + strITRForm + "DeductSec48/" + strITRForm + "ImproveCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 465, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "Proviso112Applicable/" + strITRForm + "Proviso112Applicabledtls/" + strITRForm + "DeductSec48/" + strITRForm + "ExpOnTrans", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 452, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "Proviso112Applicable/" + strITRForm + "Proviso112Applicabledtls/" + strITRForm + "DeductSec48/" + strITRForm + "TotalDedn", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 440, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "Proviso112Applicable/" + strITRForm + "Proviso112Applicabledtls/" + strITRForm + "BalanceCG", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 430, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "Proviso112Applicable/" + strITRForm + "Proviso112Applicabledtls/" + strITRForm + "ExemptionOrDednUs54/" + strITRForm + "ExemptionGrandTotal", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 415, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "Proviso112Applicable/" + strITRForm + "Proviso112Applicabledtls/" + strITRForm + "CapgainonAssets", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 575, 405, 0)
        text = ""

        ' The NRIProvisoSec48 block has no consideration or Sec 48 deduction rows. It starts with
        ' LTCGWithoutBenefit and ends with two figures in the right-hand column.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRIProvisoSec48/" + strITRForm + "LTCGWithoutBenefit", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 370, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRIProvisoSec48/" + strITRForm + "ExemptionOrDednUs54/" + strITRForm + "ExemptionGrandTotal", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 355, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRIProvisoSec48/" + strITRForm + "BalanceCG", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 340, 0)

        text = ""
        ' The listed and unlisted security figures both go in the 575 column, 10 points apart (y =
        ' 330 and 320).
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRIProvisoSec48/" + strITRForm + "LTCGOnListedSecurity", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 575, 330, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRIProvisoSec48/" + strITRForm + "LTCGOnUnlistedSecurity", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 575, 320, 0)

        text = ""
        ' The NRISecur115AD block follows the full pattern: consideration, then the four
        ' DeductSec48 rows, then BalanceCG.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "FullConsideration", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 275, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "DeductSec48/" + strITRForm + "AquisitCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 250, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "DeductSec48/" + strITRForm + "ImproveCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 240, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "DeductSec48/" + strITRForm + "ExpOnTrans", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 225, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "DeductSec48/" + strITRForm + "TotalDedn", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 215, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "BalanceCG", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 200, 0)
        text = ""
        ' LossSec94of7Or94of8 is read only in this block and in SaleOnOtherAssets. It is drawn
        ' between BalanceCG and the final CapgainonAssets row.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "LossSec94of7Or94of8", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 190, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "NRISecur115AD/" + strITRForm + "CapgainonAssets", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 575, 175, 0)
        text = ""
        ' The last block, SaleOnOtherAssets, repeats the NRISecur115AD layout lower on the page,
        ' from y = 150 down.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "FullConsideration", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 150, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "DeductSec48/" + strITRForm + "AquisitCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 125, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "DeductSec48/" + strITRForm + "ImproveCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 110, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "DeductSec48/" + strITRForm + "ExpOnTrans", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 100, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "DeductSec48/" + strITRForm + "TotalDedn", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 85, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "BalanceCG", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 75, 0)
        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "LossSec94of7Or94of8", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 460, 65, 0)
        text = ""
        ' At y = 50, this is the lowest row drawn on the page.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleCG/" + strITRForm + "LongTermCapGain/" + strITRForm + "SaleOnOtherAssets/" + strITRForm + "CapgainonAssets", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 575, 50, 0)
        text = ""
        ' This turns off Resume Next, so errors from closing the text object, the document or the
        ' streams reach the caller instead of being skipped.
        On Error GoTo 0
        ' EndText closes the text object opened by BeginText, and it must run before the document
        ' is closed.
        cb.EndText()
        ' Closing the document writes the imported page and the overlay to the file stream. The
        ' imported page's content is copied from the reader at this point, which is why the reader
        ' is closed only afterwards.
        doc.Close()
        file.Close()
        ' Closing the reader releases oldFile. It comes last because the writer needed the reader
        ' until the document was closed.
        rdr.Close()

    End Sub

End Class
