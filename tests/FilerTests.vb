''' <summary>
''' 001_FenreVex: FenreVex.exe runs the check its saved settings name (POP3, IMAP, Outlook), files
''' the CPC mail and ends by itself; its form, as a user drives it on the display.
''' </summary>
Public Class FilerTests

    ''' <summary>In the Inbox a CPC intimation (pdf) and a stranger's; in another folder (POP3 has
    ''' the Inbox only) an ITR-V (zip) and an intimation from the AdditionalEmail sender. All but
    ''' the stranger's are filed, each PDF protected.</summary>
    Private Shared Function FilesCpcAndAdditionalMail(way As Reader) As FilerOffice
        Dim office As New FilerOffice(way)
        Dim other = If(way = Reader.Pop3S OrElse way = Reader.Pop3, "Inbox", "CPC")
        office.Deliver(KindMail(MailKind.Intimation143, Client.A, "pdf"))
        office.Deliver(KindMail(MailKind.Intimation143, Client.C, "pdf", "stranger@example.com"))
        office.Deliver(KindMail(MailKind.ItrV, Client.B, "zip"), other)
        office.Deliver(KindMail(MailKind.Intimation143, Client.D, "pdf", FilerOffice.Clerk), other)
        Assert.Equal(0, office.Check())
        Assert.Equal({RowOf(MailKind.Intimation143, Client.A), RowOf(MailKind.ItrV, Client.B), RowOf(MailKind.Intimation143, Client.D)}, office.Rows())
        For Each done In {(MailKind.Intimation143, Client.A), (MailKind.ItrV, Client.B), (MailKind.Intimation143, Client.D)}
            office.AssertProtected(CopyName(done.Item1, done.Item2), done.Item2, DocText(done.Item1, done.Item2))
        Next
        Return office
    End Function

    <Fact>
    Public Sub Pop3CheckFilesCpcAndAdditionalMailWithAndWithoutSsl()
        FilesCpcAndAdditionalMail(Reader.Pop3S)
        FilesCpcAndAdditionalMail(Reader.Pop3)
    End Sub

    ''' <summary>With no Additional Email set, only the CPC senders' mail is filed.</summary>
    <Fact>
    Public Sub WithoutAdditionalEmailAStrangersMailIsLeftByEveryReader()
        For Each way In {Reader.Pop3S, Reader.Imap, Reader.Outlook}
            Dim office As New FilerOffice(way)
            Sql(office.Db, "UPDATE DocumentSetting SET AdditionalEmail = NULL")
            office.Deliver(KindMail(MailKind.Intimation143, Client.A, "pdf"))
            office.Deliver(KindMail(MailKind.Intimation143, Client.C, "pdf", "stranger@example.com"))
            office.Check()
            Assert.Equal({RowOf(MailKind.Intimation143, Client.A)}, office.Rows())
        Next
    End Sub

    <Fact>
    Public Sub ImapCheckFilesCpcAndAdditionalMailOfEveryFolder()
        Dim office = FilesCpcAndAdditionalMail(Reader.Imap)
        Assert.False(File.Exists(office.Doc("Document Manager\Test.eml")))
    End Sub

    <Fact>
    Public Sub OutlookCheckFilesCpcAndAdditionalMailOfEveryFolderAndMovesSearchDate()
        Dim office = FilesCpcAndAdditionalMail(Reader.Outlook)
        Assert.False(File.Exists(office.Doc("Document Manager\Test.eml")))
        Assert.Equal({TodayAsSaved()}, Sql(office.Db, "SELECT SearchDate FROM DocumentSetting"))
    End Sub

    ''' <summary>Today as the program saves SearchDate in the office's culture (en-IN).</summary>
    Private Shared Function TodayAsSaved() As String
        Return Date.Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.GetCultureInfo("en-IN"))
    End Function

    <Fact>
    Public Sub SecondOutlookCheckOnOneDayFilesTheNewMailOnce()
        Dim office As New FilerOffice(Reader.Outlook)
        office.Deliver(KindMail(MailKind.Intimation143, Client.A, "pdf"))
        office.Check()
        office.Deliver(KindMail(MailKind.Intimation143, Client.B, "pdf",
            sent:=Date.UtcNow.ToString("ddd, dd MMM yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & " +0000"))
        office.Check()
        Assert.Equal({RowOf(MailKind.Intimation143, Client.A), RowOf(MailKind.Intimation143, Client.B)}, office.Rows())
        Assert.Equal({TodayAsSaved()}, Sql(office.Db, "SELECT SearchDate FROM DocumentSetting"))
    End Sub

    <Fact>
    Public Sub OutlookLeavesMailOlderThanSearchDate()
        Dim office As New FilerOffice(Reader.Outlook, searchDate:="01/01/2023")
        office.Deliver(KindMail(MailKind.Intimation143, Client.A, "pdf"))
        office.Deliver(KindMail(MailKind.Intimation143, Client.B, "pdf", sent:="Fri, 30 Dec 2022 12:00:00 +0000"))
        office.Deliver(KindMail(MailKind.Intimation143, Client.C, "pdf", sent:="Fri, 30 Dec 2022 12:00:00 +0000"), "CPC")
        office.Check()
        Assert.Equal({RowOf(MailKind.Intimation143, Client.A)}, office.Rows())
    End Sub

    ''' <summary>A meeting request (an item that is not a mail) is passed over: the mail after it
    ''' in the folder's scan, in a folder and in the Inbox, is still filed.</summary>
    <Fact>
    Public Sub OutlookPassesOverAMeetingRequest()
        Dim office As New FilerOffice(Reader.Outlook)
        office.Deliver(KindMail(MailKind.Intimation143, Client.A, "pdf"))
        office.Deliver(KindMail(MailKind.Intimation143, Client.B, "pdf"), "CPC")
        For Each folder In {"Inbox", "CPC"}
            File.WriteAllText(Path.Combine(office.Store, "Personal", folder, "zz-meeting.ics"), "BEGIN:VCALENDAR" & vbCrLf & "METHOD:REQUEST" & vbCrLf & "END:VCALENDAR" & vbCrLf)
        Next
        office.Check()
        Assert.Equal({RowOf(MailKind.Intimation143, Client.A), RowOf(MailKind.Intimation143, Client.B)}, office.Rows())
    End Sub

    ''' <summary>A search date that reads as no date stops the Outlook check with a message:
    ''' nothing is filed and the date stays for the office to put right.</summary>
    <Fact>
    Public Sub OutlookCheckWithAnUnreadableSearchDateSaysSoAndFilesNothing()
        Dim office As New FilerOffice(Reader.Outlook, searchDate:="31/02/2023")
        office.Deliver(KindMail(MailKind.Intimation143, Client.A, "pdf"))
        Try
            office.Start()
            Assert.Contains("31-02-2023", FilerOffice.Answer("31-02-2023"))     ' the date as the masked box shows it
            WaitFor("GalreRen Document Manager")
            Assert.Empty(office.Rows())
            Assert.Equal({"31/02/2023"}, Sql(office.Db, "SELECT SearchDate FROM DocumentSetting"))
        Finally
            office.StopProgram()
        End Try
    End Sub

    <Fact>
    Public Sub SettingsChooseTheCheckOrEndTheRun()
        ' No DocumentSetting row: the process ends at once.
        Dim bare As New FilerOffice(Reader.Pop3S)
        Sql(bare.Db, "DELETE FROM DocumentSetting")
        bare.Deliver(KindMail(MailKind.Intimation143, Client.A, "pdf"))
        bare.Check(seconds:=30)
        Assert.Empty(bare.Rows())
        ' A triggered run goes ahead on the machine it names (in any case) only.
        For Each machine In {"ANOTHER-PC", Environment.MachineName.ToLower()}
            Dim office As New FilerOffice(Reader.Pop3S)
            office.Deliver(KindMail(MailKind.Intimation143, Client.A, "pdf"))
            office.Check("user 0 1 " & machine, 30)
            Assert.Equal(If(machine = "ANOTHER-PC", 0, 1), office.Rows().Length)
        Next
        ' IMAP is read only with SSL: UseIMAP without UseSSL reads plain POP3.
        Dim plain As New FilerOffice(Reader.Pop3)
        Sql(plain.Db, "UPDATE DocumentSetting SET UseIMAP = 1")
        plain.Deliver(KindMail(MailKind.Intimation143, Client.A, "pdf"))
        plain.Check()
        Assert.Equal({RowOf(MailKind.Intimation143, Client.A)}, plain.Rows())
    End Sub

    <Fact>
    Public Sub ManualRunShowsStartAndCompletionMessages()
        Dim office As New FilerOffice(Reader.Pop3S)
        office.Deliver(KindMail(MailKind.Intimation143, Client.A, "pdf"))
        Try
            office.Start("user 1")
            Assert.Contains("Mail checking startted", FilerOffice.Answer("Mail checking startted"))
            Assert.Contains("Checking Mail Completed Successfully", FilerOffice.Answer("Checking Mail Completed Successfully"))
            office.WaitForEnd()
            Assert.Equal({RowOf(MailKind.Intimation143, Client.A)}, office.Rows())
        Finally
            office.StopProgram()
        End Try
    End Sub

    <Fact>
    Public Sub ProviderListFillsHostAndPortAndOptionsSwitchControls()
        Dim office As New FilerOffice(Reader.Form)
        Try
            office.Start()
            WaitFor("GalreRen Document Manager")
            For Each pop3 In {False, True, False}
                Click(WaitFor(If(pop3, "Using Pop3 Setting", "Using Outlook for Mail")), 5, 8)
                Assert.Equal(Not pop3, Windows("Check Outlook Mail Items").Any())
                Assert.Equal(pop3, Windows("Check Pop3 Mail Items").Any())
                Assert.Equal(pop3, Windows("Pop3 Setting").Any())
                If pop3 Then
                    Click(WaitFor("Pop3 Setting"), 237, 21, 504, 132)   ' the provider list
                    Tool("xdotool", "key --delay 300 Down Down")                              ' Yahoo, then Gmail
                    Assert.Equal("pop.gmail.com", FilerOffice.PopField(38))
                    Assert.Equal("995", FilerOffice.PopField(62))
                End If
            Next
        Finally
            office.StopProgram()
        End Try
    End Sub

    <Fact>
    Public Sub WrongImapPasswordKeepsTheFormOpenAndItsButtonFilesOnceCorrected()
        Dim office As New FilerOffice(Reader.Imap, password:="wrong")
        office.Deliver(KindMail(MailKind.Intimation143, Client.A, "pdf"))
        Try
            office.Start()
            Assert.Contains("Login to Mail Server Unsuccessful", FilerOffice.Answer("Login to Mail Server Unsuccessful"))
            WaitFor("GalreRen Document Manager")
            Click(WaitFor("Using Pop3 Setting"), 5, 8)
            Assert.Equal({"127.0.0.1", "993", "cpc"}, {FilerOffice.PopField(38), FilerOffice.PopField(62), FilerOffice.PopField(84)})
            Assert.Empty(office.Rows())
            FilerOffice.PopField(106)                  ' the password, selected
            Tool("xdotool", "type cpc-pass")
            Click(WaitFor("Check Pop3 Mail Items"), 10, 10)
            office.WaitForEnd()
            Assert.Equal({RowOf(MailKind.Intimation143, Client.A)}, office.Rows())
        Finally
            office.StopProgram()
        End Try
    End Sub

    <Fact>
    Public Sub ZeroBytePdfsAreRemovedBeforeTheCheck()
        Dim office As New FilerOffice(Reader.Pop3S)
        Dim folders = {"e-Return Ack", "Document Manager\Intimation", "Document Manager\Others"}.Select(Function(t) office.Doc(t & "\AY-2010")).ToArray()
        For Each folder In folders
            Directory.CreateDirectory(folder)
            File.WriteAllBytes(Path.Combine(folder, "empty.pdf"), {})
            File.WriteAllBytes(Path.Combine(folder, "empty.txt"), {})
            File.WriteAllBytes(Path.Combine(folder, "full.pdf"), PdfBytes("full"))
        Next
        office.Check()
        For Each folder In folders
            Assert.Equal({"empty.txt", "full.pdf"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n))
        Next
    End Sub

    ''' <summary>An intimation whose subject names the return's date where the PAN stands: client
    ''' -1, its document in the year's folder with the slashes made part of its name.</summary>
    <Fact>
    Public Sub SubjectTokenWithSlashesIsFiledInsideItsFolderByEveryReader()
        For Each way In {Reader.Pop3S, Reader.Imap, Reader.Outlook}
            Dim office As New FilerOffice(way)
            office.Deliver(MailText(FilerOffice.Cpc, "Intimation U/S 143(1) for return 02/01/2013 for AY 2012-13",
                                    "Dear Taxpayer, intimation enclosed", "intimation.pdf", PdfBytes("dated")))
            office.Check()
            Assert.Equal({"-1|Unknown - Not Present In Master|Intimation U/S 143(1)|2012|02_01_2013"}, office.Rows())
            Assert.True(File.Exists(office.Doc("Document Manager\Intimation\AY-2012\-1-Intimation-02_01_2013-" & FilerOffice.Received & ".pdf")), way.ToString())
        Next
    End Sub

    <Fact>
    Public Sub ZipEntryThatWouldLeaveItsFolderIsRefused()
        Dim office As New FilerOffice(Reader.Pop3S)
        office.Deliver(KindMail(MailKind.ItrV, Client.B, "zip"))
        office.Deliver(KindMail(MailKind.ItrV, Client.A, "zip", entry:="../escape.pdf"))
        office.Deliver(KindMail(MailKind.ItrV, Client.C, "zip", entry:="../../escape.pdf"))
        office.Check()
        office.AssertProtected(CopyName(MailKind.ItrV, Client.B), Client.B, DocText(MailKind.ItrV, Client.B))
        Assert.Empty(Directory.GetFiles(office.Home, "escape.pdf", SearchOption.AllDirectories))
        Assert.False(File.Exists(office.Doc(CopyName(MailKind.ItrV, Client.A))))
    End Sub
End Class
