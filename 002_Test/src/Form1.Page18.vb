' Builds a one-page PDF by drawing values from a shared XML document onto a copy of page 18 of a
' template PDF. LoadPage18 imports that page as a background, then reads each value with an XPath
' query and writes it right-aligned at fixed coordinates. Each element name in the query is
' prefixed with strITRForm and resolved through nsmgr. The method relies on Form1 fields set
' elsewhere: fileStr, oldFile, bf, xmlDoc, nsmgr and strITRForm must be ready before it is called.
Imports System.IO
Imports System.Xml
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the filled page to fileStr plus "18.pdf". FileMode.Create replaces any existing file
    ''' of that name.
    ''' </summary>
    Public Sub LoadPage18()
        newFile = fileStr + "18.pdf"
        fontSize = 10
        Dim reader = New PdfReader(oldFile)
        ' The new page takes the size and rotation of template page 1, not page 18.
        Dim size = reader.GetPageSizeWithRotation(1)
        Dim document = New Document(size)
        Dim fs = New FileStream(newFile, FileMode.Create, FileAccess.Write)
        Dim writer = PdfWriter.GetInstance(document, fs)
        document.Open()
        Dim cb = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)
        ' Font and size are set once in the content state, so every string below is drawn in bf at
        ' 10 points.
        cb.SetFontAndSize(bf, fontSize)
        ' Page numbers are 1-based here. The imported page is drawn at the origin as the
        ' background, and the text goes on top of it.
        Dim page = writer.GetImportedPage(reader, 18)
        cb.AddTemplate(page, 0, 0)
        cb.BeginText()
        ' When a node is missing, SelectSingleNode returns Nothing and reading InnerText raises an
        ' error. Execution then resumes at the next statement, so that field is skipped and the
        ' rest still print.
        On Error Resume Next

        ' x and y are used only by the row loop further down.
        Dim x, y As Double
        Dim str As String

        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDEP/" & strITRForm & "SummaryFromDeprSch/" & strITRForm & "TotalDepreciation", nsmgr).InnerText
        ' Coordinates are PDF points measured from the bottom-left corner. With ALIGN_RIGHT, x is
        ' where the text ends, so this value ends at x 560 near the top of the page.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 560, 800, 0)

        ' Clearing str before each lookup matters. If the lookup fails, the following draw prints
        ' an empty string instead of repeating the previous field.
        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "PlantMachinerySummaryCG/" & strITRForm & "DeprBlockTot15Percent", nsmgr).InnerText
        ' Plant and machinery block totals form one column ending at x 440, stepping down 20
        ' points per row from 735 to 635. The last rate sits at 610.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 735, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "PlantMachinerySummaryCG/" & strITRForm & "DeprBlockTot30Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 715, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "PlantMachinerySummaryCG/" & strITRForm & "DeprBlockTot40Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 695, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "PlantMachinerySummaryCG/" & strITRForm & "DeprBlockTot50Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 675, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "PlantMachinerySummaryCG/" & strITRForm & "DeprBlockTot60Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 655, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "PlantMachinerySummaryCG/" & strITRForm & "DeprBlockTot80Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 635, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "PlantMachinerySummaryCG/" & strITRForm & "DeprBlockTot100Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 610, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "PlantMachinerySummaryCG/" & strITRForm & "TotPlntMach", nsmgr).InnerText
        ' Subtotals and summary lines end further right, at x 550.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 550, 590, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "BuildingSummaryCG/" & strITRForm & "DeprBlockTot5Percent", nsmgr).InnerText
        ' Building block totals reuse the x 440 column, from 560 down to 520.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 560, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "BuildingSummaryCG/" & strITRForm & "DeprBlockTot10Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 540, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "BuildingSummaryCG/" & strITRForm & "DeprBlockTot100Percent", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 440, 520, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "BuildingSummaryCG/" & strITRForm & "TotBuildng", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 550, 495, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "FurnitureSummary", nsmgr).InnerText
        ' These summary rows are spaced only 12 to 15 points apart, which fits a 10-point font.
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 550, 482, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "IntangibleAssetSummary", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 550, 470, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "ShipsSummary", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 550, 458, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleDCG/" & strITRForm & "SummaryFromDeprSchCG/" & strITRForm & "TotalDepreciation", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 550, 443, 0)

        str = ""
        ' Builds a table from three levels of nodes. Each child of the DeductionUs35 node holds
        ' rows, and each row's children are its cells. Cells start at x 300 and step 120 to the
        ' right. For example, the third cell of the second row ends at x 540, y 355.
        y = 370
        ' Iterating an XmlNode walks its child nodes. y is not reset between outer items, so the
        ' rows of all items continue down the page.
        For Each item As XmlNode In xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleESR/" & strITRForm & "DeductionUs35", nsmgr)
            For Each ChildItem As XmlNode In item
                ' x returns to the first column at the start of each row.
                x = 300
                For Each item1 As XmlNode In ChildItem
                    str = ""
                    str = item1.InnerText
                    cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, x, y, 0)
                    x = x + 120
                Next
                ' Each row moves the next one 15 points lower.
                y = y - 15
            Next
        Next


        str = ""
        ' The short-term capital gain figures for land and buildings sit in one column ending at x
        ' 465, from y 170 down to 60.
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "ShortTermCapGain/" & strITRForm & "SaleofLandBuild/" & strITRForm & "FullConsideration", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 465, 170, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "ShortTermCapGain/" & strITRForm & "SaleofLandBuild/" & strITRForm & "PropertyValuation", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 465, 155, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "ShortTermCapGain/" & strITRForm & "SaleofLandBuild/" & strITRForm & "FullConsideration50C", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 465, 140, 0)

        str = ""
        ' Acquisition cost, improvement cost, transfer expenses and total deduction come from the
        ' nested DeductSec48 element.
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "ShortTermCapGain/" & strITRForm & "SaleofLandBuild/" & strITRForm & "DeductSec48/" & strITRForm & "AquisitCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 465, 110, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "ShortTermCapGain/" & strITRForm & "SaleofLandBuild/" & strITRForm & "DeductSec48/" & strITRForm & "ImproveCost", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 465, 98, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "ShortTermCapGain/" & strITRForm & "SaleofLandBuild/" & strITRForm & "DeductSec48/" & strITRForm & "ExpOnTrans", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 465, 85, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "ShortTermCapGain/" & strITRForm & "SaleofLandBuild/" & strITRForm & "DeductSec48/" & strITRForm & "TotalDedn", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 465, 75, 0)

        str = ""
        str = xmlDoc.SelectSingleNode("//" & strITRForm & "ScheduleCG/" & strITRForm & "ShortTermCapGain/" & strITRForm & "SaleofLandBuild/" & strITRForm & "BalanceCG", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, str, 465, 60, 0)

        ' Restores normal error handling, so failures while closing are raised instead of skipped.
        On Error GoTo 0
        ' Closes the text block opened by BeginText before the document is finished.
        cb.EndText()
        ' Closing the document completes the PDF output. The stream is closed afterwards. The
        ' reader stays open until last because the imported page is copied from it as the document
        ' is written.
        document.Close()
        fs.Close()
        reader.Close()

    End Sub

End Class
