Imports System.IO
Imports System.Xml
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies page 16 of the blank return in oldFile into its own one-page PDF, fileStr + "16.pdf",
    ''' and writes the business income, loss set-off and plant and machinery depreciation figures
    ''' over it. It reads the parsed return through xmlDoc, nsmgr, strITRForm and nodeList(0), which
    ''' must be loaded before this is called.
    ''' </summary>
    Public Sub LoadPage16()
        ' FileMode.Create below replaces any earlier file of this name, so running this again
        ' overwrites the previous page 16 output.
        newFile = fileStr + "16.pdf"
        ' fontSize is a field of the form, not a local. Size 10 is used for the business income
        ' and set-off block. It is changed to 8 for the depreciation table and stays 8 after this
        ' method returns.
        fontSize = 10
        ' Declared without a value and assigned after document.Open, so the font settings, the
        ' imported template and every text call that use it all come after the document has been
        ' opened.
        Dim over As PdfContentByte
        ' Its margins play no part in the output, because the template and every figure are placed
        ' at absolute coordinates through the direct content rather than added to the document as
        ' elements.
        Dim document As Document
        ' Filled from nodeList(0) only after error trapping is switched on, so a failure while
        ' loading it does not stop the page from being drawn.
        Dim ds As DataSet
        ' The output stream for newFile. It is created before the writer and closed only after
        ' document.Close, so it stays open for as long as the writer is in use.
        Dim fs As FileStream
        ' Holds page 16 of oldFile as a template belonging to the writer. It is drawn once,
        ' underneath all the text on the page.
        Dim importedPage As PdfImportedPage
        ' oldFile is the full blank form. Only its page 16 is copied, but the size comes from its
        ' page 1.
        Dim reader As New PdfReader(oldFile)
        ' The output page takes page 1's size, including rotation. Page 16 must have the same
        ' size, or the template placed at 0,0 will not line up with the page.
        Dim pageSize As iTextSharp.text.Rectangle = reader.GetPageSizeWithRotation(1)
        ' The Document takes only the page size here. No page exists until document.Open, and
        ' nothing in this method calls NewPage, so the output file has a single page.
        document = New Document(pageSize)
        ' The stream is opened before the writer is created because PdfWriter.GetInstance binds
        ' the document to this stream. Nothing is written to the file until document.Open.
        fs = New FileStream(newFile, FileMode.Create, FileAccess.Write)
        ' Holds the text of one field at a time. Each read overwrites it and the next draw uses
        ' it, which is why it is reset between fields.
        Dim strTemp As String
        ' GetInstance ties the writer to both the document and fs. From here on, what the document
        ' does when it is opened and closed is written into the file through this writer.
        Dim writer As PdfWriter = PdfWriter.GetInstance(document, fs)
        ' Open starts the first page, and it is the only page this method draws on. The imported
        ' template and all the text calls below land on it.
        document.Open()
        ' DirectContent draws over anything the document adds. All drawing on this page goes
        ' through it.
        over = writer.DirectContent

        '-------------- For updating the by creating overcontent the values in the pdf -----------------------------------
        over.SetColorFill(BaseColor.BLACK)
        ' bf is not declared in this method and must already hold a base font, because this call
        ' and the later switch to size 8 both use it. Setting the font here, outside the text
        ' object, carries into the BeginText block below.
        over.SetFontAndSize(bf, fontSize)
        ' Page numbers in PdfReader start at 1, so 16 is the sixteenth page of oldFile. The form
        ' must have at least that many pages.
        importedPage = writer.GetImportedPage(reader, 16)
        ' The imported page is drawn first, at the origin and unscaled. Text drawn afterwards
        ' lands on top of the form. If the order were reversed, the form would paint over the
        ' figures.
        over.AddTemplate(importedPage, 0, 0)

        ' Every ShowTextAligned call below must stay between this BeginText and the EndText at the
        ' end.
        over.BeginText()
        ' Any failing statement is skipped and the next one runs. A missing XML element makes
        ' SelectSingleNode return Nothing, so reading InnerText fails and that one field is left
        ' blank while the rest of the page is still written. The same applies to a missing
        ' nodeList(0). A failed file open or write reaches the caller.
        On Error Resume Next

        ' A new DataSet is made on each call, so nothing loaded on an earlier run carries over
        ' into this one.
        ds = New DataSet()

        ' Reads the first node of nodeList into a DataSet. If nodeList is empty this line fails
        ' and is skipped.
        ds.ReadXml(New XmlNodeReader(nodeList(0)))
        ' Each step of the path carries the strITRForm prefix, which nsmgr must resolve. The
        ' leading "//" searches the whole document, and SelectSingleNode returns only the first
        ' match.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "SpecBusinessInc/" + strITRForm + "DeductUs28to44DA", nsmgr).InnerText
        ' All positions are PDF points, measured from the bottom-left corner of the page. With
        ' ALIGN_RIGHT, x is where the text ends, so numbers of any length share a right edge at
        ' 560. No reset comes before this first read, so if it fails strTemp is still Nothing when
        ' passed here.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 560, 800, 0)

        ' strTemp is cleared before each read. If the read fails and is skipped, an empty string
        ' is printed rather than the value of the previous field. Keep this reset if fields are
        ' added or reordered.
        strTemp = ""
        ' This read and the one above differ only in their last path step. If the schema moves
        ' SpecBusinessInc, both paths must be changed together.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "SpecBusinessInc/" + strITRForm + "AdjustedPLFrmSpecuBus", nsmgr).InnerText
        ' InnerText is drawn exactly as stored, with no number formatting. A value of 125000 in
        ' the XML appears as 125000, with no separators and no currency sign.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 560, 785, 0)

        strTemp = ""
        ' NetPLFrmSpecifiedBus and the fields that follow come from IncSpecifiedBusiness, not
        ' SpecBusinessInc. They are drawn down the same right edge as the fields above, with about
        ' 15 to 25 points between rows.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "IncSpecifiedBusiness/" + strITRForm + "NetPLFrmSpecifiedBus", nsmgr).InnerText
        ' The step above this row is 25 points, from 785 down to 760, against 15 between the first
        ' two rows. The rows follow the form's own spacing rather than one fixed pitch.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 560, 760, 0)

        strTemp = ""
        ' AddSec28to44DA and the five reads after it all name CorpScheduleBP and
        ' IncSpecifiedBusiness in their paths. An element of the same name under some other parent
        ' is not matched.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "IncSpecifiedBusiness/" + strITRForm + "AddSec28to44DA", nsmgr).InnerText
        ' This row is 15 points below NetPLFrmSpecifiedBus. At size 10, 15 points is the tightest
        ' step in this block, so a much larger font would let neighbouring rows overlap.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 560, 745, 0)

        strTemp = ""
        ' DedSec28to44DAOTDedSec35AD is a separate element from DedSec35AD, which is read two
        ' fields later. The two paths differ only in their last step.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "IncSpecifiedBusiness/" + strITRForm + "DedSec28to44DAOTDedSec35AD", nsmgr).InnerText
        ' The 20-point step from 745 to 725 is the last uneven gap in this column. The rows after
        ' it go down in even 15-point steps to 665.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 560, 725, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "IncSpecifiedBusiness/" + strITRForm + "ProfitLossSpecifiedBusiness", nsmgr).InnerText
        ' With ALIGN_RIGHT and rotation 0, the text runs left from x 560. For example, a figure 45
        ' points wide at size 10 spans x 515 to 560 on this row.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 560, 710, 0)

        strTemp = ""
        ' DedSec35AD is read from the same IncSpecifiedBusiness group as the rows above. If that
        ' element is missing, only this row is left blank, because the reset above leaves strTemp
        ' empty.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "IncSpecifiedBusiness/" + strITRForm + "DedSec35AD", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 560, 695, 0)

        strTemp = ""
        ' SelectSingleNode returns the first match in document order. If a second
        ' IncSpecifiedBusiness group existed under CorpScheduleBP, its values would not appear for
        ' this field or the others in the group.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "IncSpecifiedBusiness/" + strITRForm + "ProfitLossSpecifiedBusFinal", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 560, 680, 0)

        strTemp = ""
        ' IncChrgUnHdProftGain sits directly under CorpScheduleBP rather than inside one of the
        ' two business groups.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "IncChrgUnHdProftGain", nsmgr).InnerText
        ' This is the last figure drawn at x 560. The set-off table below starts 90 points lower,
        ' at y 575, and uses different right edges.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 560, 665, 0)

        strTemp = ""
        ' From here the set-off table uses three right edges, at x 330, 440 and 550. Rows 575 and
        ' 555 are shared by several columns, so each x and y pair must stay unique or two figures
        ' will print over each other.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusSetoffCurrYr/" + strITRForm + "LossSetOffOnBusLoss", nsmgr).InnerText
        ' LossSetOffOnBus is read directly from BusSetoffCurrYr rather than from its
        ' SpeculativeInc or SpecifiedInc children. It is the first figure in the 330 column.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 330, 575, 0)

        strTemp = ""
        ' SpeculativeInc and SpecifiedInc both contain IncOfCurYrUnderThatHead, BusLossSetoff and
        ' IncOfCurYrAfterSetOff. Only the parent step in the path tells them apart.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusSetoffCurrYr/" + strITRForm + "SpeculativeInc/" + strITRForm + "IncOfCurYrUnderThatHead", nsmgr).InnerText
        ' The speculative IncOfCurYrUnderThatHead is drawn in the 330 column. The
        ' specified-business field of the same name goes to the 440 column at the same y of 555.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 330, 555, 0)

        strTemp = ""
        ' This is BusLossSetoff under SpeculativeInc. Its namesake under SpecifiedInc is read
        ' further down and drawn at y 535.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusSetoffCurrYr/" + strITRForm + "SpeculativeInc/" + strITRForm + "BusLossSetoff", nsmgr).InnerText
        ' This speculative-income column starts higher, at y 590, than the 330 column's first row
        ' at 575.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 440, 590, 0)

        strTemp = ""
        ' The speculative IncOfCurYrAfterSetOff shares y 575 with the figures at x 330 and x 550,
        ' so those three values make up one printed row.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusSetoffCurrYr/" + strITRForm + "SpeculativeInc/" + strITRForm + "IncOfCurYrAfterSetOff", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 440, 575, 0)

        strTemp = ""
        ' From here the 440 column carries the SpecifiedInc figures. They step down by 20 points
        ' and then 15 points, to 535 and 520.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusSetoffCurrYr/" + strITRForm + "SpecifiedInc/" + strITRForm + "IncOfCurYrUnderThatHead", nsmgr).InnerText
        ' y 555 is also used by the 330 and 550 columns, so this row holds three figures. A value
        ' here wider than 110 points would reach past x 330 into the figure on its left.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 440, 555, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusSetoffCurrYr/" + strITRForm + "SpecifiedInc/" + strITRForm + "BusLossSetoff", nsmgr).InnerText
        ' Rows 535 and 520 are used only by the 440 column, so they are the lowest figures in the
        ' set-off table.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 440, 535, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusSetoffCurrYr/" + strITRForm + "SpecifiedInc/" + strITRForm + "IncOfCurYrAfterSetOff", nsmgr).InnerText
        ' This is the last of the five figures in the 440 column. The column spans 70 points, from
        ' y 590 down to 520.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 440, 520, 0)

        strTemp = ""
        ' TotLossSetOffOnBus and LossRemainSetOffOnBus both sit directly under BusSetoffCurrYr,
        ' not under either income group, and together they fill the 550 column.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusSetoffCurrYr/" + strITRForm + "TotLossSetOffOnBus", nsmgr).InnerText
        ' The 550 edge is 110 points right of the 440 column and 10 points left of the 560 edge
        ' used for the income rows, so these totals do not line up with the income figures above.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 550, 575, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "CorpScheduleBP/" + strITRForm + "BusSetoffCurrYr/" + strITRForm + "LossRemainSetOffOnBus", nsmgr).InnerText
        ' This is the last figure drawn at size 10. The bottom of the set-off table, y 520, is
        ' still 105 points above the first depreciation row at 415.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 550, 555, 0)

        strTemp = ""

        ' The depreciation table has seven narrow rate columns, so text is drawn smaller here.
        ' SetFontAndSize must be called again, because changing the fontSize field alone does not
        ' affect the content already being drawn.
        fontSize = 8
        ' This call is made inside the open text object, so the new size applies to every
        ' ShowTextAligned after it, including all seven rate blocks.
        over.SetFontAndSize(bf, fontSize)
        ' Rate15 column, right edge x 272. Every rate block uses the same fifteen rows, from y 415
        ' down to 120, in the same order: WDVFirstDay, additions over 180 days, realization,
        ' full-rate amount, additions under 180 days, realization during the year, half-rate
        ' amount, both depreciation figures, both additional depreciation figures, total, transfer
        ' expenditure, CapGainUs50 and WDVLastDay. A row changed in one block must be changed in
        ' all seven.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        ' The path has five steps, each with the strITRForm prefix: ScheduleDPM, PlantMachinery,
        ' the rate group, DepreciationDetail and the field. Only the rate group and the field
        ' change from one read to the next.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 415, 0)

        strTemp = ""
        ' AdditionsGrThan180Days and AdditionsLessThan180Days, at y 320, differ only in the last
        ' path step. A misspelt name leaves that row blank without raising an error, because
        ' failures are skipped.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 400, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        ' This row is 20 points below the one above. The rows from 415 down to 120 cover 295
        ' points in fourteen uneven steps, so no single row pitch could replace these y values.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 380, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        ' The rows are not evenly spaced. The gap is 30 points here and before the next row,
        ' because the form leaves taller cells at these rows.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 350, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 320, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        ' RealizationPeriodDuringYear is a different element from RealizationTotalPeriod at y 380.
        ' Both are read from the same DepreciationDetail node of the rate group.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 305, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        ' HalfRateDeprAmt pairs with FullRateDeprAmt at 350. The step from 305 down to 280 is 25
        ' points, and so is the step after it, down to 255.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 280, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        ' The two depreciation rows are 15 points apart, at 255 and 240. The two additional
        ' depreciation rows below them are also 15 points apart, at 220 and 205.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 255, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 240, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 220, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        ' AddlnDeprDuringYearAdditions at 205 comes after AddlnDeprOnGT180DayAdditions at 220, and
        ' these two rows are in the same order in every block.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 205, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        ' TotalDepreciation is drawn as read from the XML. The code does not add up the rows above
        ' it, so a total that disagrees with those rows is printed as it stands.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 190, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        ' The four rows from 220 down to 175 are evenly spaced at 15 points. This transfer
        ' expenditure row closes that run.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 175, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        ' CapGainUs50 is 25 points below the transfer expenditure row. WDVLastDay is 30 points
        ' below it at 120, which is the lowest y used anywhere on the page.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 150, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate15/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText
        ' This completes the Rate15 column. The next block repeats the same fifteen reads with
        ' Rate30 in place of Rate15.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 272, 120, 0)

        '--------------------------------Rate30----------------
        strTemp = ""
        ' Rate30 column, right edge x 322, which is 50 points right of the Rate15 column. Rows
        ' match the Rate15 block exactly.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        ' Rate30 values end at x 322. One wider than 50 points at size 8 therefore extends past x
        ' 272 into the Rate15 figure on the same row.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 415, 0)

        strTemp = ""
        ' If the Rate30 group is absent, every read in this block fails and is skipped. The whole
        ' column is left blank, while the other rate columns still print.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 400, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 380, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 350, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 320, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 305, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 280, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 255, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 240, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 220, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 205, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        ' Each block reads TotalDepreciation from its own rate group. Totals are not combined
        ' across rates anywhere in this method.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 190, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 175, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 150, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate30/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 322, 120, 0)

        '----------------------------Rate40-----------------------------
        strTemp = ""
        ' Rate40 column, right edge x 372, 50 points past Rate30. Same fifteen rows.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        ' All text is in one text object and is painted in drawing order. Where columns overlap,
        ' the figure drawn later, such as Rate40 here over Rate30, lies on top.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 415, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 400, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 380, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        ' FullRateDeprAmt at 350 and DepreciationAtFullRate at 255 are separate elements 95 points
        ' apart. Their names differ only in word order, so check which one a row needs before
        ' editing it.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 350, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        ' AdditionsLessThan180Days keeps y 320 in every block. It starts the second group of rows,
        ' after the two 30-point steps.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 320, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 305, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 280, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 255, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 240, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 220, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 205, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 190, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 175, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 150, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate40/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 372, 120, 0)


        '---------------------------------Rate50------------------------
        strTemp = ""
        ' Rate50 column, right edge x 425, 53 points past Rate40. Same fifteen rows.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        ' In each block, the x value passed to ShowTextAligned is the only thing that places the
        ' column. All fifteen calls in a block must share it, or one row will sit out of line.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 415, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 400, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 380, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 350, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 320, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 305, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 280, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 255, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 240, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 220, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 205, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 190, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 175, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 150, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate50/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 425, 120, 0)


        '-----------------------------------Rate60-----------------------------------
        strTemp = ""
        ' Rate60 column, right edge x 480, 55 points past Rate50. Same fifteen rows.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        ' Rate60 differs from the other blocks only in its group step, and the DepreciationDetail
        ' and field names are the same throughout. Copying a block and changing only the rate step
        ' and the x value reproduces this layout.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 415, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 400, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 380, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 350, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 320, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 305, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 280, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 255, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 240, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 220, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 205, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 190, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 175, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 150, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate60/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 480, 120, 0)


        '-------------------------Rate80-------------------------
        strTemp = ""
        ' Rate80 column, right edge x 535, 55 points past Rate60. Same fifteen rows.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        ' x 535 is 25 points left of the 560 edge used at the top of the page. This column
        ' therefore lines up with neither the business income figures nor the 550 set-off column.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 415, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 400, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 380, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 350, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 320, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 305, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 280, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 255, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 240, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 220, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 205, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 190, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 175, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 150, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate80/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 535, 120, 0)


        '----------------------------Rate100-----------------------------
        strTemp = ""
        ' Rate100 column, right edge x 570. It is only 35 points past Rate80, so at size 8 any
        ' value wider than about 35 points runs left into the Rate80 figure on the same row.
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVFirstDay", nsmgr).InnerText
        ' x 570 is the furthest right that any figure is drawn on this page, 10 points past the
        ' 560 edge of the income rows.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 415, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsGrThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 400, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationTotalPeriod", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 380, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "FullRateDeprAmt", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 350, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "AdditionsLessThan180Days", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 320, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "RealizationPeriodDuringYear", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 305, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "HalfRateDeprAmt", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 280, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtFullRate", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 255, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "DepreciationAtHalfRate", nsmgr).InnerText
        ' Rate100's half-rate depreciation shares y 240 with the other six columns. Each row of
        ' the table prints seven figures side by side, from x 272 to 570.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 240, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprOnGT180DayAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 220, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "AddlnDeprDuringYearAdditions", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 205, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "TotalDepreciation", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 190, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "ExpdrOnTrforSaleAsset", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 175, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "CapGainUs50", nsmgr).InnerText
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 150, 0)

        strTemp = ""
        strTemp = xmlDoc.SelectSingleNode("//" + strITRForm + "ScheduleDPM/" + strITRForm + "PlantMachinery/" + strITRForm + "Rate100/" + strITRForm + "DepreciationDetail/" + strITRForm + "WDVLastDay", nsmgr).InnerText
        ' This is the last field. The page now holds every figure, and nothing more is drawn
        ' before the text object is closed.
        over.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, strTemp, 570, 120, 0)

        strTemp = ""

        ' From here, errors are no longer skipped. A failure in EndText or while closing the
        ' document, the stream or the reader is raised to the caller.
        On Error GoTo 0
        ' Closes the text object opened before the first field. It must come before
        ' document.Close, so that the page content is complete when the page is written out.
        over.EndText()
        '---------------------------------------------------------------------------------------------

        document.Close()
        ' document.Close writes the page and the PDF trailer through the writer into fs, so it
        ' must run before the stream is closed. Closing fs first would leave a truncated file.
        fs.Close()
        ' The reader is closed last because the writer takes page 16's content from it while
        ' writing out the page during document.Close. Closing it earlier would leave that content
        ' unavailable.
        reader.Close()

    End Sub
End Class
