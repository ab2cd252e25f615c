' Builds a one-page PDF that overlays values from the loaded XML return onto page 26 of an
' existing PDF. It opens the source at oldFile, creates fileStr + "26.pdf", stamps source page 26
' as the background, then draws each XML value right-aligned at fixed coordinates. The method
' relies on class state set elsewhere: oldFile, fileStr, bf, xmlDoc, nsmgr and strITRForm must be
' ready before it is called. Lookups run under On Error Resume Next, so a missing node leaves its
' slot empty instead of aborting the page.
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Xml
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Sub LoadPage26()
        Dim strrslt As String

        ' The page number is added to the shared prefix, so fileStr "Out_" gives "Out_26.pdf";
        ' newFile is a class field and holds this path after the call.
        newFile = fileStr + "26.pdf"
        fontSize = 10

        Dim cb As PdfContentByte
        Dim doc As Document
        Dim reader As New PdfReader(oldFile)
        Dim size As Rectangle
        ' The output page takes the size and rotation of source page 1, not page 26, so both pages
        ' are assumed to share dimensions.
        size = reader.GetPageSizeWithRotation(1)
        doc = New Document(size)
        ' FileMode.Create replaces any earlier file of the same name.
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer As PdfWriter
        ' The writer must be bound to the document and stream before doc.Open, or nothing is
        ' written to fs.
        writer = PdfWriter.GetInstance(doc, fs)
        doc.Open()

        ' DirectContent draws on the raw page layer, where absolute coordinates in points from the
        ' bottom-left corner can be used.
        cb = writer.DirectContent

        cb.SetColorFill(BaseColor.BLACK)
        cb.SetFontAndSize(bf, 10)
        Dim page1 As PdfImportedPage

        page1 = writer.GetImportedPage(reader, 26)
        ' Placing the imported page unscaled at the origin keeps the form's printed boxes aligned
        ' with the fixed coordinates used below.
        cb.AddTemplate(page1, 0, 0)
        ' ShowTextAligned is only valid between BeginText and EndText, so every value is drawn
        ' inside this one text block.
        cb.BeginText()
        ' From here any failure, such as SelectSingleNode returning Nothing and InnerText then
        ' throwing, skips to the next statement instead of stopping the page.
        On Error Resume Next

        '*****************Schedule VIA************************************
        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IB/" & strITRForm & "DeductHospAnyAreaUs80IB_11C_Und/" & strITRForm & "Sch80DeductAmtDtls/" & strITRForm & "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 480, 780, 0)
        ' Clearing after each draw matters with Resume Next: if the next lookup fails, strrslt is
        ' still "" and an empty string is drawn, instead of repeating this value in the wrong box.
        strrslt = ""

        ' Every XPath step is prefixed with strITRForm, so a prefix "ITR:" yields
        ' "//ITR:Schedule80_IB/ITR:TotSchedule80_IB", resolved through the namespace manager
        ' nsmgr; the leading "//" matches the first such node anywhere in the document.
        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IB/" & strITRForm & "TotSchedule80_IB", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 570, 745, 0)
        strrslt = ""


        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IC/" & strITRForm & "DeductInSikkim_Und/" & strITRForm & "Sch80DeductAmtDtls/" & strITRForm & "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 570, 700, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IC/" & strITRForm & "DeductInHimachalP_Und/" & strITRForm & "Sch80DeductAmtDtls/" & strITRForm & "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 570, 660, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IC/" & strITRForm & "DeductInUttaranchal_Und/" & strITRForm & "Sch80DeductAmtDtls/" & strITRForm & "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 570, 620, 0)
        strrslt = ""

        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 570, 600, 0)
        strrslt = ""

        ' The North East state amounts share one column at x=370, stepping down the page by y;
        ' ALIGN_RIGHT makes x the right edge, so "12500" ends exactly at 370 whatever its width.
        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IC/" & strITRForm & "DeductInNorthEast/" & strITRForm & "Assam_Und/" & strITRForm & "Sch80DeductAmtDtls/" & strITRForm & "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 370, 565, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IC/" & strITRForm & "DeductInNorthEast/" & strITRForm & "ArunachalPradesh_Und/" & strITRForm & "Sch80DeductAmtDtls/" & strITRForm & "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 370, 540, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IC/" & strITRForm & "DeductInNorthEast/" & strITRForm & "Manipur_Und/" & strITRForm & "Sch80DeductAmtDtls/" & strITRForm & "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 370, 515, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IC/" & strITRForm & "DeductInNorthEast/" & strITRForm & "Mizoram_Und/" & strITRForm & "Sch80DeductAmtDtls/" & strITRForm & "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 370, 490, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IC/" & strITRForm & "DeductInNorthEast/" & strITRForm & "Meghalaya_Und/" & strITRForm & "Sch80DeductAmtDtls/" & strITRForm & "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 370, 470, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IC/" & strITRForm & "DeductInNorthEast/" & strITRForm & "Nagaland_Und/" & strITRForm & "Sch80DeductAmtDtls/" & strITRForm & "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 370, 445, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IC/" & strITRForm & "DeductInNorthEast/" & strITRForm & "Tripura_Und/" & strITRForm & "Sch80DeductAmtDtls/" & strITRForm & "DeductAmountSec80", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 370, 420, 0)
        strrslt = ""

        ' Totals sit further right at x=550 so they line up under the form's total column rather
        ' than the per-state column.
        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IC/" & strITRForm & "DeductInNorthEast/" & strITRForm & "TotDeductInNorthEast", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 550, 395, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "Schedule80_IC/" & strITRForm & "TotSchedule80_IC", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 550, 375, 0)
        strrslt = ""

        ' Chapter VIA deductions are laid out in two columns, x=230 on the left and x=450 on the
        ' right, with rows sharing y values such as 310 and 250.
        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "Section80G", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 230, 310, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "Section80GGC", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 450, 310, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "Section80IA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 230, 250, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "Section80IB", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 230, 230, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "Section80ID", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 230, 210, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "Section80LA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 230, 190, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "Section80IAB", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 450, 250, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "Section80IC", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 450, 230, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "Section80JJA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 450, 210, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "Section80P", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 450, 190, 0)
        strrslt = ""

        ' Part totals go in a third column at x=560; their y values lie between and below the
        ' detail rows they sum.
        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "TotPartCchapterVIA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 560, 290, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "TotPartCAandDchapterVIA", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 560, 165, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleVIA/" & strITRForm & "UsrDeductUndChapVIA/" & strITRForm & "TotalChapVIADeductions", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 560, 145, 0)
        strrslt = ""

        ' The AMT schedule figures are printed on this same page below the Chapter VIA block.
        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ITRScheduleAMT/" & strITRForm & "TotalIncItem11", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 550, 100, 0)
        strrslt = ""

        strrslt = xmlDoc.SelectSingleNode("//" & strITRForm & "ITRScheduleAMT/" & strITRForm & "AdjustmentSec115JC/" & strITRForm & "DeductClaimSec6A", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strrslt, 440, 70, 0)
        strrslt = ""
        ' Normal error handling is restored so that failures while closing the text block or files
        ' are raised.
        On Error GoTo 0
        ' The text block must be ended before the document is closed, or the page content stream
        ' is left unbalanced.
        cb.EndText()
        ' Closing the document finishes the page and writes the PDF to fs, so it must come before
        ' the stream is closed.
        doc.Close()
        fs.Close()
        ' The reader is closed last because the imported page is read from it while the document
        ' is being written out.
        reader.Close()
    End Sub

End Class
