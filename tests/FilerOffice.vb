' FenreVex ends itself with End and refuses a second copy of itself, and the mail server and the
' display are shared: no test runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>How FenreVex is set to read its mail (DocumentSetting); Form: a setting that names no
''' reader, so the form stays open.</summary>
Public Enum Reader
    Pop3S
    Pop3
    Imap
    Outlook
    Form
End Enum

''' <summary>The kinds of CPC mail, shaped as the filing code reads them.</summary>
Public Enum MailKind
    Intimation143
    ItrV
    Confirmation
    EReceipt
    Rectification154
    Intimation245
    Others
End Enum

''' <summary>A client of the office (Unknown and Unlisted are in no database).</summary>
Public Class Client
    Public ReadOnly No As Integer, Pan As String, Name As String, Birth As String

    Private Sub New(no As Integer, pan As String, name As String, birth As String)
        Me.No = no : Me.Pan = pan : Me.Name = name : Me.Birth = birth
    End Sub

    Public Shared ReadOnly A As New Client(1, "ABCDE1234K", "Asha Rao", "15031980")
    Public Shared ReadOnly B As New Client(2, "PQRST5678L", "Pia Shah", "02111975")
    Public Shared ReadOnly C As New Client(3, "LMNOP9012M", "Lal Das", "30071990")
    Public Shared ReadOnly D As New Client(4, "DEFGH3456N", "Dev Jain", "09091985")
    Public Shared ReadOnly Unknown As New Client(-1, "ZZZZZ0000Z", "Unknown - Not Present In Master", "")
    Public Shared ReadOnly Unlisted As New Client(-1, "YYYYY1111Y", "Unknown - Not Present In Master", "")

    ''' <summary>The PAN as the intimations mask it (ABCxxxxx4K), and as ITR-V mails do (XXXXX1234K).</summary>
    Public ReadOnly Property Masked As String
        Get
            Return Pan.Substring(0, 3) & "xxxxx" & Pan.Substring(8)
        End Get
    End Property

    Public ReadOnly Property XMasked As String
        Get
            Return "XXXXX" & Pan.Substring(5)
        End Get
    End Property

    ''' <summary>What opens the protected copy: lower-case PAN and birth date ddMMyyyy.</summary>
    Public ReadOnly Property Password As String
        Get
            Return Pan.ToLower() & Birth
        End Get
    End Property
End Class

''' <summary>
''' An office for one run of 001_FenreVex: its own HOME with the registry values and database of
''' stubs/setup, clients A to D, a DocumentSetting row for the reader, an empty mailbox (the
''' dovecot of stubs/mailserver, or an Outlook store under HOME) to deliver mail into.
''' </summary>
Public Class FilerOffice
    Public Const Cpc As String = "intimations@cpc.gov.in"
    Public Const Efiling As String = "donotreply@incometaxindiaefiling.gov.in"
    Public Const ItDept As String = "donotreply@incometaxindia.gov.in"
    Public Const Clerk As String = "clerk@office.example"
    ''' <summary>The date of the mails, and as the filing writes it (noon UTC: the same day in any zone).</summary>
    Public Const Sent As String = "Mon, 02 Jan 2023 12:00:00 +0000"
    Public Const Received As String = "02-01-2023"

    Private Shared ReadOnly MailServer As String = Path.Combine(Root, "stubs", "mailserver")
    Private Shared ReadOnly Maildir As String = Tool(MailServer, "").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).
        Single(Function(l) l.StartsWith("maildir=")).Substring(8)
    Private Shared ReadOnly Exe As String = Path.Combine(CopyOutput("001_FenreVex"), "FenreVex.exe")

    Public ReadOnly Home, Db, Docs, Store As String
    Public ReadOnly Via As Reader
    Public Program As Process

    Public Sub New(reader As Reader, Optional password As String = "cpc-pass", Optional searchDate As String = "01/01/2021")
        Via = reader
        Dim made = NewDatabase()
        Home = made.Home : Db = made.Db : Docs = Path.GetDirectoryName(Db)
        Store = Path.Combine(Home, "store")
        Directory.CreateDirectory(Store)
        Sql(Db, "INSERT INTO AssesseeInfo VALUES " & String.Join(", ", {Client.A, Client.B, Client.C, Client.D}.Select(
            Function(c) "(" & c.No & ", '" & c.Pan & "', '" & c.Name & "', '" & c.Birth.Substring(4) & "-" & c.Birth.Substring(2, 2) & "-" & c.Birth.Substring(0, 2) & "')")))
        Dim flags = {"1, 1, 0, '995'", "1, 0, 0, '110'", "1, 1, 1, '993'", "0, 0, 0, ''", "2, 0, 0, ''"}(reader)
        Sql(Db, "INSERT INTO DocumentSetting (SettingFlag, UseSSL, UseIMAP, PortNumber, Pop3Host, LoginID, UserPassword, SearchDate, AdditionalEmail) VALUES (" &
            flags & ", '127.0.0.1', 'cpc', '" & password & "', '" & searchDate & "', '" & Clerk & "')")
        Tool(MailServer, "clear")
    End Sub

    ''' <summary>Puts a mail into a folder: the Inbox or another (Maildir .Name, or the Outlook store's).</summary>
    Public Sub Deliver(mail As String, Optional folder As String = "Inbox")
        Dim dir = If(Via = Reader.Outlook, Path.Combine(Store, "Personal", folder),
                     Path.Combine(Maildir, If(folder = "Inbox", "", "." & folder), "new"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, Guid.NewGuid().ToString("N") & ".eml"), mail)
    End Sub

    Private Function Variables() As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"HOME", Home}, {"OUTLOOK_STORE", Store}}
    End Function

    ''' <summary>Runs FenreVex.exe and waits for it to end by itself.</summary>
    Public Function Check(Optional args As String = "", Optional seconds As Integer = 120) As Integer
        Return Run(Exe, args, seconds, Variables()).Code
    End Function

    ''' <summary>The filed rows: AssesseeNo|Assessee_Name|MailType|AY|PAN.</summary>
    Public Function Rows() As String()
        Return Sql(Db, "SELECT AssesseeNo, Assessee_Name, MailType, AY, PAN FROM [Assessee Document Manager] ORDER BY AssesseeNo, MailType")
    End Function

    ''' <summary>A file under DBPath, named as the program names it (backslashes).</summary>
    Public Function Doc(name As String) As String
        Return Path.Combine(Docs, name.Replace("\", "/"))
    End Function

    ''' <summary>The client's protected copy opens with the client's password only and shows text.</summary>
    Public Sub AssertProtected(name As String, who As Client, text As String)
        Assert.True(File.Exists(Doc(name)), Via.ToString() & ": no " & name)
        Assert.Null(PdfText(Doc(name)))
        Assert.Contains(text, PdfText(Doc(name), password:=who.Password))
    End Sub

    ' ---- The program on the display, as a user drives it ----

    ''' <summary>Starts FenreVex.exe without waiting for it.</summary>
    Public Sub Start(Optional args As String = "")
        Program = Launch(Exe, args, Variables())
    End Sub

    ''' <summary>Waits for a message box that says text (Ctrl+C copies a box's text), presses OK and
    ''' returns what it said.</summary>
    Public Shared Function Answer(text As String) As String
        Dim said = ""
        For i = 1 To 120
            For Each box In Windows("FenreVex")
                Tool("xdotool", "key --window " & box & " ctrl+c")
                Thread.Sleep(300)
                said = Tool("xclip", "-o -selection clipboard")
                If said.Contains(text) Then
                    Tool("xdotool", "key --window " & box & " Return")
                    Return said
                End If
            Next
            Thread.Sleep(500)
        Next
        Return said
    End Function

    ''' <summary>The text of the text box at designer coordinates x, y of the Pop3 Setting group
    ''' (504 x 132), copied with Ctrl+A Ctrl+C.</summary>
    Public Shared Function PopField(y As Integer) As String
        Click(WaitFor("Pop3 Setting"), 257, y + 10, 504, 132)
        Tool("xdotool", "key ctrl+a ctrl+c")
        Thread.Sleep(400)
        Return Tool("xclip", "-o -selection clipboard")
    End Function

    Public Sub WaitForEnd(Optional seconds As Integer = 120)
        Assert.True(Program.WaitForExit(seconds * 1000), "FenreVex did not end")
    End Sub

    Public Sub StopProgram()
        If Program IsNot Nothing AndAlso Not Program.HasExited Then Program.Kill()
    End Sub
End Class

''' <summary>Mails and their attachments, made as the tax department sends them.</summary>
Public Module FilerMail
    ''' <summary>A one-page PDF that shows text; a comment of pad characters after its header moves
    ''' its objects further in.</summary>
    Public Function PdfBytes(text As String, Optional pad As Integer = 0) As Byte()
        Dim content = "BT /F1 12 Tf 10 50 Td (" & text & ") Tj ET"
        Dim objects = {"<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
            "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 300 100] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
            "<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream",
            "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"}
        Return PdfOf(objects, pad)
    End Function

    ''' <summary>A PDF of these objects, numbered from 1 (the first the catalog), with its cross
    ''' reference table; pad as for PdfBytes.</summary>
    Public Function PdfOf(objects As IList(Of String), Optional pad As Integer = 0) As Byte()
        Dim pdf As New StringBuilder("%PDF-1.4" & vbLf & If(pad > 0, "%" & New String("-"c, pad) & vbLf, "")), offsets As New List(Of Integer)
        For i = 0 To objects.Count - 1
            offsets.Add(pdf.Length)
            pdf.Append(i + 1 & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
        Next
        Dim xref = pdf.Length
        pdf.Append("xref" & vbLf & "0 " & objects.Count + 1 & vbLf & "0000000000 65535 f " & vbLf)
        For Each offset In offsets
            pdf.Append(offset.ToString("D10") & " 00000 n " & vbLf)
        Next
        pdf.Append("trailer" & vbLf & "<< /Size " & objects.Count + 1 & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
        Return Encoding.ASCII.GetBytes(pdf.ToString())
    End Function

    Public Function ZipBytes(entry As String, content As Byte()) As Byte()
        Using buffer As New MemoryStream()
            Using archive As New ZipArchive(buffer, ZipArchiveMode.Create, True), stream = archive.CreateEntry(entry).Open()
                stream.Write(content, 0, content.Length)
            End Using
            Return buffer.ToArray()
        End Using
    End Function

    ''' <summary>A mail with a text body and one attached file.</summary>
    Public Function MailText(from As String, subject As String, body As String, fileName As String, content As Byte(),
                             Optional sent As String = FilerOffice.Sent) As String
        Return String.Join(vbCrLf, {"From: " & from, "To: office@example.com", "Subject: " & subject, "Date: " & sent,
            "Message-ID: <" & Guid.NewGuid().ToString("N") & "@example.com>", "MIME-Version: 1.0",
            "Content-Type: multipart/mixed; boundary=""part""", "", "--part", "Content-Type: text/plain", "", body,
            "--part", "Content-Type: application/octet-stream", "Content-Disposition: attachment; filename=""" & fileName & """",
            "Content-Transfer-Encoding: base64", "", Convert.ToBase64String(content, Base64FormattingOptions.InsertLineBreaks),
            "--part--", ""})
    End Function

    ''' <summary>The words the PDF of a kind of mail for a client shows.</summary>
    Public Function DocText(kind As MailKind, who As Client) As String
        Return kind.ToString() & " " & who.Pan
    End Function

    ''' <summary>A mail of a kind for a client, its PDF (document, or one showing DocText) attached
    ''' as pdf, zip or dat (a zip so named). A zip holds the PDF as entry (kind.pdf when not
    ''' given).</summary>
    Public Function KindMail(kind As MailKind, who As Client, ext As String, Optional from As String = Nothing,
                             Optional sent As String = FilerOffice.Sent, Optional entry As String = Nothing,
                             Optional document As Byte() = Nothing) As String
        Dim pdf = If(document, PdfBytes(DocText(kind, who)))
        Dim content = If(ext = "pdf", pdf, ZipBytes(If(entry, kind.ToString() & ".pdf"), pdf))
        Dim m = who.Masked, x = who.XMasked
        Select Case kind
            Case MailKind.Intimation143
                Return MailText(If(from, FilerOffice.Cpc), "Intimation U/S 143(1) for PAN " & m & " for AY 2012-13", "Dear Taxpayer, intimation enclosed", "intimation." & ext, content, sent)
            Case MailKind.ItrV
                Return MailText(If(from, FilerOffice.Efiling), "Confirmation message for Successful Efiling of ITR-V Acknowledgement No. 123456789020112 for PAN " & x & " for AY 2012-2013", "Dear Taxpayer, ITR-V enclosed", "itrv." & ext, content, sent)
            Case MailKind.Confirmation
                Return MailText(If(from, FilerOffice.Efiling), "Confirmation on submission of IT Return", "Dear Taxpayer, your return for AY 2012 has been submitted", "02012012_ITRV_" & x & "_123456789020112." & ext, content, sent)
            Case MailKind.EReceipt
                Return MailText(If(from, FilerOffice.ItDept), "Income Tax Return for PAN " & m & " AY 2012-13 E-Receipt", "Dear Taxpayer, receipt enclosed", "receipt." & ext, content, sent)
            Case MailKind.Rectification154
                Return MailText(If(from, FilerOffice.Cpc), "Income Tax Return for PAN " & m & " Rectification Order u/s 154 for AY 2012-13", "Dear Taxpayer, order enclosed", "order." & ext, content, sent)
            Case MailKind.Intimation245
                Return MailText(If(from, FilerOffice.Cpc), "Intimation U/S 245 for PAN " & m, "Dear Taxpayer " & m & ", Assessment Year 2012-13 refund adjustment", "intimation." & ext, content, sent)
            Case Else
                Return MailText(If(from, FilerOffice.Cpc), "Demand notice for PAN " & m, "Dear Taxpayer, Assessment Year 2012-13 demand", "notice." & ext, content, sent)
        End Select
    End Function

    ''' <summary>The folder, the file-name word and the MailType of a kind, as the filing writes them.</summary>
    Public Function Filed(kind As MailKind) As (Folder As String, Word As String, MailType As String)
        Select Case kind
            Case MailKind.Intimation143 : Return ("Document Manager\Intimation\AY-2012", "Intimation", "Intimation U/S 143(1)")
            Case MailKind.ItrV, MailKind.Confirmation : Return ("e-Return Ack\AY-2012", "Ack", "ITR-V (e-Return Ack)")
            Case MailKind.EReceipt : Return ("e-Return Ack\AY-2012", "Receipt", "E-Receipt of ITR-V")
            Case MailKind.Rectification154 : Return ("Document Manager\Intimation\AY-2012", "Intimation154", "Rectification Order u/s 154")
            Case MailKind.Intimation245 : Return ("Document Manager\Intimation\AY-2012", "Intimation245", "Intimation U/S 245")
            Case Else : Return ("Document Manager\Others\AY-2012", "Others", "Others")
        End Select
    End Function

    ''' <summary>The protected copy of a client's document of a kind.</summary>
    Public Function CopyName(kind As MailKind, who As Client) As String
        Dim f = Filed(kind)
        Return f.Folder & "\" & who.No & "-" & f.Word & "-" & who.Pan & "-" & FilerOffice.Received & ".pdf"
    End Function

    ''' <summary>The row of a known client's mail of a kind.</summary>
    Public Function RowOf(kind As MailKind, who As Client) As String
        Return who.No & "|" & who.Name & "|" & Filed(kind).MailType & "|2012|" & who.Pan
    End Function
End Module
