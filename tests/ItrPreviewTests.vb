''' <summary>002_Test: Test.exe draws an ITR-5 return onto the blank form and merges the 30 pages.</summary>
Public Class ItrPreviewTests
    Private Const Header As String = "<?xml version=""1.0""?><ITRForm:ITR xmlns:ITRForm=""http://incometaxindiaefiling.gov.in/Corpmaster"" xmlns:ITR5FORM=""http://incometaxindiaefilling.gov.in/ITR5""><ITR5FORM:ITR5><ITRForm:PartA_GEN1><ITRForm:OrgFirmInfo>"
    Private Const Footer As String = "</ITRForm:OrgFirmInfo></ITRForm:PartA_GEN1></ITR5FORM:ITR5></ITRForm:ITR>"

    Private Function Preview(orgFirmInfo As String) As String
        Dim dir = CopyOutput("002_Test")
        File.WriteAllText(Path.Combine(dir, "return.xml"), Header & orgFirmInfo & Footer)
        Run(Path.Combine(dir, "Test.exe"), "return.xml")
        For i = 1 To 30
            Assert.False(File.Exists(Path.Combine(dir, "new" & i & ".pdf")), "new" & i & ".pdf left behind")
        Next
        Dim merged = Path.Combine(dir, "Complete ITR5.pdf")
        Assert.True(File.Exists(merged))
        Assert.NotNull(PdfText(merged, 30, 30))
        Assert.Null(PdfText(merged, 31, 31))
        Return PdfText(merged)
    End Function

    <Fact>
    Public Sub AReturnGivesThirtyPagesWithItsValuesOnPageOne()
        Dim page1 = Preview("<ITRForm:AssesseeName><ITRForm:SurNameOrOrgName>SHAH TRADERS</ITRForm:SurNameOrOrgName></ITRForm:AssesseeName>" &
            "<ITRForm:PAN>ABCFS1234K</ITRForm:PAN><ITRForm:Address><ITRForm:ResidenceNo>12</ITRForm:ResidenceNo>" &
            "<ITRForm:RoadOrStreet>MGROAD</ITRForm:RoadOrStreet><ITRForm:CityOrTownOrDistrict>PUNE</ITRForm:CityOrTownOrDistrict>" &
            "<ITRForm:StateCode>19</ITRForm:StateCode></ITRForm:Address>")
        Assert.Contains("SHAH TRADERS", page1)
        Assert.Contains("A B C F", page1)
        Assert.Contains("MGROAD", page1)
        Assert.Contains("PUNE", page1)
        Assert.Contains("MAHARASHTRA", page1)
    End Sub

    <Fact>
    Public Sub AReturnWithoutAnAddressLeavesItBlankAndDrawsEveryPage()
        Dim page1 = Preview("<ITRForm:AssesseeName><ITRForm:SurNameOrOrgName>SHAH TRADERS</ITRForm:SurNameOrOrgName></ITRForm:AssesseeName>")
        Assert.Contains("SHAH TRADERS", page1)
        Assert.DoesNotContain("MGROAD", page1)
        Assert.DoesNotContain("MAHARASHTRA", page1)
    End Sub
End Class
