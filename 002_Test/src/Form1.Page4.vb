' Fills page 4 of a PDF form from XML data. It pulls balance-sheet values (investments,
' inventories, debtors, cash, loans and advances, current liabilities and provisions) out of
' xmlDoc. Each value is written right-aligned at fixed coordinates into a new one-page PDF named
' fileStr + "4.pdf". Page 4 of oldFile is then imported and laid underneath the text. The method
' reads class fields set elsewhere (fileStr, oldFile, xmlDoc, nsmgr, strITRForm, bf), and it
' overwrites the shared fields newFile, fontSize and text.
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Data.SqlClient
Imports iTextSharp.text.html

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the page-4 output file, then closes every PDF object and stream it opened on the
    ''' normal path.
    ''' </summary>
    Public Sub LoadPage4()
        ' newFile is a class field, so after this call it names the page-4 output rather than any
        ' earlier page's file.
        newFile = fileStr + "4.pdf"
        Dim reader As New PdfReader(oldFile)
        ' The new document takes the size and rotation of page 1 of the template, not page 4, so
        ' both pages are expected to share dimensions for the coordinates and the overlay to line
        ' up.
        Dim size As Rectangle = reader.GetPageSizeWithRotation(1)
        Dim document As New Document(size)
        ' FileMode.Create replaces any existing file of the same name, so rerunning the method
        ' overwrites the previous page-4 output.
        Dim fs As New FileStream(newFile, FileMode.Create, FileAccess.Write)
        ' The writer must be bound to the document before document.Open, or there is no
        ' DirectContent to draw on.
        Dim writer As PdfWriter = PdfWriter.GetInstance(document, fs)
        document.Open()

        Dim cb As PdfContentByte
        ' DirectContent is the layer above the page body, so text drawn here sits on top of the
        ' template added later to DirectContentUnder.
        cb = writer.DirectContent
        cb.SetColorFill(BaseColor.BLACK)

        ' fontSize is a shared field, so it stays at 10 for anything that reads it after this
        ' call.
        fontSize = 10

        cb.SetFontAndSize(bf, fontSize)

        ' Every ShowTextAligned call below has to fall between BeginText and the matching EndText
        ' after error handling is restored.
        cb.BeginText()
        ' From here on, a failing line is skipped. If an element is absent, SelectSingleNode
        ' returns Nothing and reading InnerText throws, so the assignment never happens. The reset
        ' of text to "" before each lookup is what makes a missing value print as blank. Without
        ' the reset, the previous field's value would be drawn again at the new position.
        On Error Resume Next

        text = ""



        ' strITRForm is put before every element name, so it must hold a prefix and separator that
        ' nsmgr resolves. With a prefix of "p:" this path becomes
        ' "//p:PARTA_BS/p:FundApply/p:Investments/p:ShortTermInv/p:TotShortTermInv". With
        ' ALIGN_RIGHT and rotation 0, the text ends at x=550, y=800 points from the bottom-left
        ' corner.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "Investments/" + strITRForm + "ShortTermInv/" + strITRForm + "TotShortTermInv", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 800, 0)

        text = ""



        ' Values use two right edges: x=440 for individual line items and x=550 for the amounts
        ' placed in the outer column, such as this one.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "Investments/" + strITRForm + "TotInvestments", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 785, 0)

        text = ""



        ' The inventory items step down the 440 column, mostly 15 points apart (725, 710, 695).
        ' Some gaps are 20 points (695 to 675 to 655), so each y must match the printed row rather
        ' than a fixed step.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "Inventories/" + strITRForm + "RawMatl", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 725, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "Inventories/" + strITRForm + "WorkInProgress", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 710, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "Inventories/" + strITRForm + "FinOrTradGood", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 695, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "Inventories/" + strITRForm + "StkInTrade", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 675, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "Inventories/" + strITRForm + "StoresConsumables", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 655, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "Inventories/" + strITRForm + "LooseTools", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 640, 0)

        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "Inventories/" + strITRForm + "Others", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 625, 0)


        text = ""
        ' The element name is queried as TotInventries. A spelling that differs from the XML
        ' element matches nothing, and the error handling above then prints a blank with no error
        ' shown.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "Inventories/" + strITRForm + "TotInventries", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 610, 0)


        text = ""
        ' OutstandindMorethanOneYr is the exact element name looked up, so renaming it here makes
        ' this row silently blank.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "SundryDebtorDtls/" + strITRForm + "OutstandindMorethanOneYr", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 580, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "SundryDebtorDtls/" + strITRForm + "Others", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 565, 0)


        text = ""
        ' The debtors total moves to the 550 column, one 15-point row below its two items at 580
        ' and 565.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "SundryDebtorDtls/" + strITRForm + "TotalSundryDebtors", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 550, 0)


        text = ""
        ' The cash and bank rows follow the same pattern: three items at x=440 and their total at
        ' x=550, 15 points apart from 520 down to 475.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "CashOrBankBal/" + strITRForm + "BankBal", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 520, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "CashOrBankBal/" + strITRForm + "CashinHand", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 505, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "CashOrBankBal/" + strITRForm + "Others", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 490, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "CashOrBankBal/" + strITRForm + "TotCashOrBankBal", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 475, 0)


        text = ""
        ' OthCurrAsset has no sub-items in this path and is drawn straight into the 550 column.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "OthCurrAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 460, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrAsset/" + strITRForm + "TotCurrAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 445, 0)


        text = ""
        ' The loans-and-advances rows are 20 points apart (415, 395, 375), wider than the sections
        ' above.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "LoanAdv/" + strITRForm + "AdvRecoverable", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 415, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "LoanAdv/" + strITRForm + "Deposits", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 395, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "LoanAdv/" + strITRForm + "BalWithRevAuth", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 375, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "LoanAdv/" + strITRForm + "TotLoanAdv", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 360, 0)


        text = ""
        ' The LoanAdvIncluded pair breaks down the loans already totalled at y=360, so both rows
        ' are drawn in the item column only.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "LoanAdv/" + strITRForm + "LoanAdvIncluded/" + strITRForm + "PurposeOFBusOrProf", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 330, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "LoanAdv/" + strITRForm + "LoanAdvIncluded/" + strITRForm + "NotForPurposeOFBusOrProf", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 315, 0)


        text = ""
        ' TotCurrAssetLoanAdv closes the asset side at y=300. The next section starts 60 points
        ' lower, at 240.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "TotCurrAssetLoanAdv", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 300, 0)


        text = ""
        ' The current-liability rows sit one level deeper under
        ' CurrLiabilitiesProv/CurrLiabilities, and their y values fall by 15 from 240 to 135.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "CurrLiabilities/" + strITRForm + "SundryCreditorDtls/" + strITRForm + "OutstandindMorethanOneYr", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 240, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "CurrLiabilities/" + strITRForm + "SundryCreditorDtls/" + strITRForm + "Others", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 225, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "CurrLiabilities/" + strITRForm + "SundryCreditorDtls/" + strITRForm + "TotalSundryCreditors", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 210, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "CurrLiabilities/" + strITRForm + "LiabForLeasedAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 195, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "CurrLiabilities/" + strITRForm + "AccrIntonLeasedAsset", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 180, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "CurrLiabilities/" + strITRForm + "AccrIntNotDue", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 165, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "CurrLiabilities/" + strITRForm + "IncRecvdInAdv", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 150, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "CurrLiabilities/" + strITRForm + "OtherPayables", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 135, 0)


        text = ""
        ' TotCurrLiabilities is the only current-liability amount in the 550 column, at y=120.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "CurrLiabilities/" + strITRForm + "TotCurrLiabilities", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 550, 120, 0)


        text = ""
        ' The provision rows run down to y=60, close to the bottom edge of a standard-height page.
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "Provisions/" + strITRForm + "ITProvision", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 90, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "Provisions/" + strITRForm + "WTProvision", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 75, 0)


        text = ""
        text = xmlDoc.SelectSingleNode("//" + strITRForm + "PARTA_BS/" + strITRForm + "FundApply/" + strITRForm + "CurrAssetLoanAdv/" + strITRForm + "CurrLiabilitiesProv/" + strITRForm + "Provisions/" + strITRForm + "ELSuperAnnGratProvision", nsmgr).InnerText
        cb.ShowTextAligned(PdfContentByte.ALIGN_RIGHT, text, 440, 60, 0)


        ' Normal exception handling resumes here. A failure in EndText, the page import or the
        ' closes is raised to the caller instead of being skipped.
        On Error GoTo 0
        cb.EndText()
        ' Imported page numbers start at 1, so this takes the fourth page of oldFile. If oldFile
        ' has fewer pages, the call fails, and after the line above that failure is no longer
        ' skipped.
        Dim page As PdfImportedPage = writer.GetImportedPage(reader, 4)
        ' The form page goes under the content, so the values lie above it.
        writer.DirectContentUnder.AddTemplate(page, 0, 0)
        ' Closing the document writes out the page and the imported template. The reader stays
        ' open until after this because the imported page's content is copied from it at that
        ' point.
        document.Close()
        fs.Close()
        reader.Close()
    End Sub

End Class
