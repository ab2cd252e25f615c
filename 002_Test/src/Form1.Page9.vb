' Fills in page 9 of a PDF form. It copies the ninth page of the PDF at oldFile into a new
' one-page file named fileStr plus "9.pdf", then prints values from xmlDoc over it at fixed
' positions. The method relies on Form1 fields that must already be set when LoadPage9 runs:
' fileStr, oldFile, bf, xmlDoc, nsmgr, strITRForm and nodeList. Each value is found by an XPath
' built by putting strITRForm before every element name and resolving it through nsmgr.
Imports System.Windows.Forms
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System
Imports System.Data
Imports System.Xml
Imports System.IO
Imports System.Drawing.Printing
Imports System.Security.Cryptography.X509Certificates

Imports System.Net.Mail

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    Public Sub LoadPage9()
        ' FileMode.Create below truncates any existing file of this name, so running the method
        ' again replaces the earlier output rather than appending to it.
        newFile = fileStr + "9.pdf"
        ' This sets the shared fontSize field, not a local, so the field is still 10 after this
        ' method returns.
        fontSize = 10

        'create a new reader
        Dim pdfReader As New PdfReader(oldFile)

        'get the page size of the first page
        Dim size As Rectangle = pdfReader.GetPageSizeWithRotation(1)
        'create a new document with the size of the first page
        Dim pdfDocument As New Document(size)

        'create a new writer
        Dim fs As FileStream = New FileStream(newFile, System.IO.FileMode.Create, System.IO.FileAccess.Write)
        ' GetInstance ties the writer to both the document and the stream, so whatever is added to
        ' pdfDocument ends up in newFile.
        Dim writer As PdfWriter = PdfWriter.GetInstance(pdfDocument, fs)

        ' The document has to be open before the imported page and the text below can be written
        ' to it.
        pdfDocument.Open()

        ' Get access to the PDF's "direct content"
        Dim cb As PdfContentByte = writer.DirectContent
        ' The fill colour and font are set once here, before BeginText, and every field drawn
        ' later uses them, so bf must already hold a font.
        cb.SetColorFill(BaseColor.BLACK)
        cb.SetFontAndSize(bf, fontSize)

        ' Page numbers are 1-based, so 9 means the ninth page. Error skipping is not switched on
        ' yet, so if the source has too few pages the failure reaches the caller.
        Dim page As PdfImportedPage = writer.GetImportedPage(pdfReader, 9)
        ' Drawing the imported page at the origin first makes it the background, and the values
        ' drawn after it appear on top.
        cb.AddTemplate(page, 0, 0)
        ' Every ShowTextAligned call below must fall between this BeginText and the EndText
        ' further down.
        cb.BeginText()
        ' Until EndText any failing statement is skipped, so a missing XML node leaves its field
        ' blank. A failure in opening or writing the files reaches the caller.
        On Error Resume Next


        Dim DS As New DataSet
        DS.ReadXml(New XmlNodeReader(nodeList(0)))

        ' One variable is reused for every field and is cleared after each one is drawn.
        Dim text As String

        ' SelectSingleNode returns Nothing when the node is absent. Reading InnerText then raises
        ' an error, and Resume Next skips the rest of that assignment.
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "PensionSchemeSec80CCD", nsmgr).InnerText
        ' With ALIGN_RIGHT, x 435 is where the text ends. Y is counted in points up from the
        ' bottom of the page, and the last argument, 0, means no rotation. For example, "12500" is
        ' drawn so that it finishes at x 435 on the row at y 800.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 800, 0)
        ' Clearing text matters for the next field. If its lookup fails, text stays "" and that
        ' field is left blank instead of repeating this value. For example, a missing
        ' AppGratFundAmt prints nothing at y 780.
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "AppGratFundAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 780, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "OthFundAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 760, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "EmpContributionCredits", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 730, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "BadDebtDoubtAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 690, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "BadDebtDoubtProvn", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 675, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "SpecResrvTranfr", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 660, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "FamPlanPromoExp", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 645, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "SecuritiesPaidAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 615, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "AnyOthDisallowance", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 595, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "TotAmtDisallUs36", nsmgr).InnerText
        ' Totals use x 550, a column to the right of the 435 used for the single items above them.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 580, 0)
        text = ""

        ' The employee counts sit one level deeper, under NoOfEmployeesEmployed, so the path has
        ' an extra step.
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "NoOfEmployeesEmployed/" & strITRForm & "DeployedInIndia", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 545, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "NoOfEmployeesEmployed/" & strITRForm & "DeployedOutSideIndia", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 530, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs36/" & strITRForm & "NoOfEmployeesEmployed/" & strITRForm & "Total", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 515, 0)
        text = ""

        ' The AmtDisallUs37 group starts here. The gaps between rows vary from 10 to 30 points.
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs37/" & strITRForm & "CapitalNatureExp", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 485, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs37/" & strITRForm & "PersonalExp", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 475, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs37/" & strITRForm & "BusOrProfessnExp", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 455, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs37/" & strITRForm & "PoliticPartyExp", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 435, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs37/" & strITRForm & "LawVoilatPenalExp", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 410, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs37/" & strITRForm & "OthPenalFineExp", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 390, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs37/" & strITRForm & "OffenceExp", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 370, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs37/" & strITRForm & "ContigentLiability", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 350, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs37/" & strITRForm & "OthAmtNotAllowUs37", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 340, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs37/" & strITRForm & "TotAmtDisallUs37", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 325, 0)
        text = ""

        ' The AmtDisallUs40 group starts here. Its first three rows are 30 points apart.
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs40/" & strITRForm & "NonCompChapXVIIBAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 295, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs40/" & strITRForm & "NonComp40aiiChapXVIIBAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 265, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs40/" & strITRForm & "NonComp40aiiiChapXVIIBAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 235, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs40/" & strITRForm & "TaxAmtOnProfits", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 205, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs40/" & strITRForm & "WTAmt", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 185, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs40/" & strITRForm & "RolyatyOrServiceFee", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 170, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs40/" & strITRForm & "IntSalBonPartner", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 150, 0)
        text = ""

        ' This element name also appears under AmtDisallUs36. Because the parent in the path is
        ' different here, the two lookups never return each other's value.
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs40/" & strITRForm & "AnyOthDisallowance", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 130, 0)
        text = ""

        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs40/" & strITRForm & "TotAmtDisallUs40", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 115, 0)
        text = ""

        ' This value is placed in the totals column at x 550, even though it is not a sum.
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs40/" & strITRForm & "AnyAmtOfSec40AllowPrevYr", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 95, 0)
        text = ""

        ' No reset follows this last field, because text is not read again.
        text = xmlDoc.SelectSingleNode("//" & strITRForm & "PARTA_OI/" & strITRForm & "AmtDisallUs40A/" & strITRForm & "AmtPaidUs40A2b", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 435, 65, 0)

        ' Normal error handling is restored here, so a failure in EndText or in closing the files
        ' reaches the caller.
        On Error GoTo 0
        cb.EndText()
        ' This returns the fill colour to black once the text block has ended.
        cb.ResetGrayFill()

        ' Closing the document writes the finished page out through the writer, so it has to come
        ' before the stream is closed.
        pdfDocument.Close()
        fs.Close()
        ' The reader is closed last because the imported page's content is copied out of it while
        ' the document is being written.
        pdfReader.Close()

    End Sub

End Class
