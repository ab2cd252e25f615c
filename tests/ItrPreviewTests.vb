''' <summary>002_Test: Test.exe draws an ITR-5 return onto the blank form and merges the 30 pages.</summary>
Public Class ItrPreviewTests
    ''' <summary>
    ''' X puts each element under the ITRForm prefix, which this header binds, so every element a
    ''' test passes lands inside the ITR5FORM:ITR5 wrapper.
    ''' </summary>
    Private Const Header As String = "<?xml version=""1.0""?><ITRForm:ITR xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ITR5FORM=""http://incometaxindiaefilling.gov.in/ITR5""><ITR5FORM:ITR5>"
    ''' <summary>
    ''' Preview joins Header, the elements and Footer, so the return is well formed only if the
    ''' elements string is.
    ''' </summary>
    Private Const Footer As String = "</ITR5FORM:ITR5></ITRForm:ITR>"

    ''' <summary>Runs Test.exe on a return of these ITR5 elements, over the shipped blank form or
    ''' one that form writes; returns the path of Complete ITR5.pdf.</summary>
    Private Function Preview(elements As String, Optional form As Action(Of String) = Nothing) As String
        ' The blank form, return.xml, Test.exe and every file Test.exe writes all share this one
        ' directory, which the assertions later search.
        Dim dir = CopyOutput("002_Test")
        ' The callback runs before the return is written and before Test.exe starts, so it can
        ' replace ITR5.pdf or put an obstacle in place, as the page-failure theory does with a
        ' directory named newN.pdf.
        If form IsNot Nothing Then form(Path.Combine(dir, "ITR5.pdf"))
        File.WriteAllText(Path.Combine(dir, "return.xml"), Header & elements & Footer)
        Run(Path.Combine(dir, "Test.exe"), "return.xml")
        ' The path is returned whether or not Test.exe wrote the merged file; each caller checks
        ' File.Exists itself.
        Return Path.Combine(dir, "Complete ITR5.pdf")
    End Function

    ''' <summary>A return's 30 pages, merged, with no single page left behind; returns page 1's text.</summary>
    Private Function ThirtyPages(merged As String) As String
        ' The page files new1.pdf to new30.pdf must all be gone once the merged file exists.
        For i = 1 To 30
            Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(merged), "new" & i & ".pdf")), "new" & i & ".pdf left behind")
        Next
        Assert.True(File.Exists(merged))
        ' Page 30 giving text while page 31 gives Nothing pins the merged file at exactly thirty
        ' pages, which relies on PdfText returning Nothing for a page past the end.
        Assert.NotNull(PdfText(merged, 30, 30))
        Assert.Null(PdfText(merged, 31, 31))
        Return PdfText(merged)
    End Function

    ''' <summary>Nested elements: X("A/B", "1") is &lt;ITRForm:A&gt;&lt;ITRForm:B&gt;1&lt;/ITRForm:B&gt;&lt;/ITRForm:A&gt;.</summary>
    Private Shared Function X(path As String, inner As String) As String
        ' Wrapping from the last name outward makes the first name the outermost; for "A/B" with
        ' "1", B wraps "1" first and then A wraps that.
        For Each name In path.Split("/"c).Reverse()
            inner = "<ITRForm:" & name & ">" & inner & "</ITRForm:" & name & ">"
        Next
        Return inner
    End Function

    Private Shared Function Count(text As String, value As String) As Integer
        ' Splitting gives one more piece than there are matches: "x1401y1401" split on "1401"
        ' gives three pieces, so the count is 2.
        Return text.Split({value}, StringSplitOptions.None).Length - 1
    End Function

    ''' <summary>Writes a form of the given number of A4 pages, each drawing content.</summary>
    Private Shared Sub WriteForm(target As String, pages As Integer, Optional content As String = "")
        ' The references assume PdfOf numbers objects from 1 in list order: catalog 1, page tree
        ' 2, content stream 3, and pages from 4, so 30 pages are objects 4 to 33.
        Dim objects As New List(Of String) From {"<< /Type /Catalog /Pages 2 0 R >>",
            "<< /Type /Pages /Kids [" & String.Join(" ", Enumerable.Range(4, pages).Select(Function(n) n & " 0 R")) & "] /Count " & pages & " >>",
            "<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream"}
        ' Every page points at the same content stream 3, so each page draws the same thing; no
        ' resources are needed because that content is only a filled rectangle.
        objects.AddRange(Enumerable.Repeat("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents 3 0 R /Resources << >> >>", pages))
        File.WriteAllBytes(target, PdfOf(objects))
    End Sub

    <Fact>
    Public Sub AReturnGivesThirtyPagesWithItsValuesOnPageOne()
        ' The PAN is expected as spaced letters, as drawn into separate boxes, and state code 19
        ' is expected to print as MAHARASHTRA.
        Dim page1 = ThirtyPages(Preview(X("PartA_GEN1/OrgFirmInfo", X("AssesseeName/SurNameOrOrgName", "SHAH TRADERS") &
            X("PAN", "ABCFS1234K") & X("Address", X("ResidenceNo", "12") & X("RoadOrStreet", "MGROAD") &
            X("CityOrTownOrDistrict", "PUNE") & X("StateCode", "19")))))
        Assert.Contains("SHAH TRADERS", page1)
        Assert.Contains("A B C F", page1)
        Assert.Contains("MGROAD", page1)
        Assert.Contains("PUNE", page1)
        Assert.Contains("MAHARASHTRA", page1)
    End Sub

    <Fact>
    Public Sub AReturnWithoutAnAddressOrFlagsLeavesThemBlankAndDrawsEveryPage()
        Dim merged = Preview(X("PartA_GEN1/OrgFirmInfo/AssesseeName/SurNameOrOrgName", "SHAH TRADERS"))
        Dim page1 = ThirtyPages(merged)
        Assert.Contains("SHAH TRADERS", page1)
        Assert.DoesNotContain("MGROAD", page1)
        Assert.DoesNotContain("MAHARASHTRA", page1)
        ' pdfimages lists a line per drawn image after two header lines: no box is ticked.
        Assert.Equal(2, Tool("pdfimages", "-list -f 1 -l 1 """ & merged & """").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length)
    End Sub

    <Fact>
    Public Sub AReturnLackingFieldsRepeatsNoFigureInTheirPlaces()
        ' Each figure is distinct, so a count of exactly 1 on its page shows it is drawn in its
        ' own place and not repeated into the places of the sibling fields the return leaves out.
        Dim merged = Preview(X("PARTA_PL/CreditsToPL/OthIncome/ProfitOnAgriIncome", "1401") &
            X("ScheduleESR/DeductionUs35/Row/Item/Amount", "4242") &
            X("ScheduleCG/CurrYrLosses/InLossSetOff/StclSetoff15Per", "7101") &
            X("ScheduleBFLA/TotalBFLossSetOff/TotBFLossSetoff", "3301") &
            X("ScheduleCFL/LossCFFromPrev8thYearFromAY/CarryFwdLossDetail/HPLossCF", "4201") &
            X("ITRScheduleAMTC/ScheduleAMTC/BalAmtCreditCarryFwd", "9101"))
        Assert.Equal(1, Count(PdfText(merged, 5, 5), "1401"))
        Assert.Equal(1, Count(PdfText(merged, 18, 18), "4242"))
        Assert.Equal(1, Count(PdfText(merged, 21, 21), "7101"))
        Assert.Equal(1, Count(PdfText(merged, 23, 23), "3301"))
        Assert.Equal(1, Count(PdfText(merged, 23, 23), "4201"))
        Assert.Equal(1, Count(PdfText(merged, 27, 27), "9101"))
    End Sub

    <Fact>
    Public Sub SchedulesPrintTheirOwnFiguresInTheirRows()
        Dim merged = Preview(X("PartA_GEN1", X("OrgFirmInfo/AssesseeName/SurNameOrOrgName", "SHAH TRADERS") &
                X("FilingStatus/ReturnFileSec", X("IncomeTaxSec", "11") & X("NoticeDate", "1999-07-23"))) &
            X("PartA_GEN2", String.Concat(Enumerable.Repeat(X("LiableSec44AAflg", "Y"), 10)) &
                X("PartnerOrMemberInfo", X("PartnerOrMemberName", "RAVI SHAH")) & X("PartnerOrMemberInfo", X("PartnerOrMemberName", "MEERA SHAH"))) &
            X("PARTA_QD/ManfactrConcern", X("RawMaterial/Item/PurchaseQty", "7000") & X("FinishrByProd/Item/PurchaseQty", "33")) &
            X("ITRScheduleUD", X("ScheduleUD/AssYr", "2010") & X("TotBFUDepritAmt", "1001") & X("TotCurYrdepritSetoffInc", "1002") &
                X("TotDepritBalCFNY", "1003") & X("TotBFUAllowAmt", "1004") & X("TotCurYrAllowSetoffInc", "1005") & X("TotalBalCFNY", "1006")) &
            X("Schedule80G/Don100PercentApprReqd", X("DoneeDetail/DoneeName", "CITY HOSPITAL") &
                X("TotDon100PercentApprReqd", "4321") & X("TotElgDon100PercentApprReqd", "4320")) &
            X("Schedule80_IB", X("DeductMultiplexUs80_IB_7A_Und/Sch80DeductAmtDtls/DeductAmountSec80", "1111") &
                X("DeductConvCentUs80_IB_7B_Und/Sch80DeductAmtDtls/DeductAmountSec80", "2222")) &
            X("ScheduleIT", X("TaxPayment", X("BSRCode", "0510308") & X("DateDep", "2020-06-15") & X("SrlNoOfChaln", "12345") &
                X("Amt", "50000")) & X("TotalTaxPayments", "50000")))
        ' The notice date is given with section code 11, and the test expects 1999 to appear
        ' nowhere in the merged text.
        Assert.DoesNotContain("1999", PdfText(merged))                    ' a notice date only for its return codes
        Dim partners = PdfText(merged, 2, 2)
        Assert.Contains("RAVI SHAH", partners)
        Assert.Contains("MEERA SHAH", partners)
        Assert.DoesNotContain("Details as Attached", partners)
        Dim quantities = PdfText(merged, 11, 11)
        Assert.Contains("7000", quantities)
        Assert.Contains("33", quantities)
        ' 7000 and 33 must appear as separate figures; 7033 would mean the two quantities ran
        ' together.
        Assert.DoesNotContain("7033", quantities)
        Assert.Contains("1002", PdfText(merged, 23, 23))
        Assert.Contains("1006", PdfText(merged, 23, 23))
        Assert.Contains("4321", PdfText(merged, 24, 24))
        Assert.Contains("2222", PdfText(merged, 25, 25))
        Dim payments = PdfText(merged, 28, 28)
        Assert.DoesNotContain("Details as attached", payments)
        ' With non-digits dropped, the row must read BSR code 0510308, then 2020-06-15 as
        ' 15062020, then serial 12345, then the amount, so the fields must be drawn in that order
        ' with the date day first.
        Assert.Contains("051030815062020123455000", String.Concat(payments.Where(Function(c) Char.IsDigit(c))))
    End Sub

    <Fact>
    Public Sub TheFormPageLiesUnderTheValues()
        Dim merged = Preview(X("PartA_GEN1/OrgFirmInfo/AssesseeName/SurNameOrOrgName", "SHAH TRADERS") &
            X("PARTA_BS", X("FundSrc/LoanFunds/SecrLoan/RupeeLoan/FrmBank", "888888") & X("FundApply/Investments/ShortTermInv/TotShortTermInv", "888888")) &
            X("PARTA_PL", X("CreditsToPL/ClosingStockDtls/RawMaterial", "888888") & X("DebitsToPL/DebitPlAcnt/Conference", "888888")),
            Sub(form) WriteForm(form, 30, "0.9 g 0 0 595 842 re f"))      ' a light grey form that hides what lies under it
        ' The form fills every page with grey at 0.9, about 229 of 255, so a page whose darkest
        ' pixel falls below 128 has a value drawn on top of the fill; if the form were drawn over
        ' the values, they would be hidden.
        For Each page In {1, 3, 4, 6, 7}
            Dim png = Path.Combine(Path.GetDirectoryName(merged), "page" & page)
            Tool("pdftoppm", "-gray -r 72 -singlefile -f " & page & " -l " & page & " """ & merged & """ """ & png & """")
            ' minima*255 turns the darkest grey level into a 0 to 255 number; Tool's output is
            ' parsed with CInt, so convert must print only that number.
            Assert.True(CInt(Tool("convert", """" & png & ".pgm"" -format ""%[fx:int(minima*255)]"" info:")) < 128, "page " & page & " shows no value")
        Next
    End Sub

    <Theory>
    <InlineData(1)>
    <InlineData(4)>
    <InlineData(5)>
    <InlineData(6)>
    <InlineData(7)>
    <InlineData(14)>
    <InlineData(17)>
    <InlineData(22)>
    <InlineData(23)>
    <InlineData(26)>
    Public Sub APageThatCannotBeWrittenGivesNoMergedFile(page As Integer)
        ' A directory named newN.pdf stops Test.exe from writing that page's file, so the merge
        ' must not happen.
        Dim merged = Preview(X("PartA_GEN1/OrgFirmInfo/AssesseeName/SurNameOrOrgName", "SHAH TRADERS"),
                             Sub(form) Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(form), "new" & page & ".pdf")))
        Assert.False(File.Exists(merged))
        ' Pages before the blocked one are still written, so for page 7, new6.pdf must exist; page
        ' 1 has no earlier page to check.
        Assert.True(page = 1 OrElse File.Exists(Path.Combine(Path.GetDirectoryName(merged), "new" & page - 1 & ".pdf")))
    End Sub
End Class
