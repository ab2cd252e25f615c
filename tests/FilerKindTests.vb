''' <summary>
''' 001_FenreVex: every kind of CPC mail, each through the three readers (POP3 in
''' Form1.Pop3SslFiling.vb, IMAP in Form1.ImapFiling.vb, Outlook through the IMAP filing), from the
''' program's start.
''' </summary>
Public Class FilerKindTests
    Private Shared ReadOnly Readers As Reader() = {Reader.Pop3S, Reader.Imap, Reader.Outlook}

    ''' <summary>Each reader files each mail (kind, client, attachment): a known client's row and
    ''' protected copy; an unknown PAN's row as client -1 with its document.</summary>
    Private Shared Sub FiledByEveryReader(ParamArray mails As (Kind As MailKind, Who As Client, Ext As String)())
        For Each way In Readers
            Dim office As New FilerOffice(way)
            For Each m In mails
                office.Deliver(KindMail(m.Kind, m.Who, m.Ext))
            Next
            office.Check()
            Dim rows = office.Rows()
            Assert.True(rows.Length = mails.Length, way.ToString() & ": " & String.Join("; ", rows))
            For Each m In mails
                If m.Who.No > 0 Then
                    Assert.Contains(RowOf(m.Kind, m.Who), rows)
                    office.AssertProtected(CopyName(m.Kind, m.Who), m.Who, DocText(m.Kind, m.Who))
                Else
                    Dim row = "-1|" & m.Who.Name & "|" & Filed(m.Kind).MailType & "|2012|"
                    Dim tail = m.Who.Pan.Substring(8)
                    Assert.True(rows.Any(Function(r) r.StartsWith(row) AndAlso r.EndsWith(tail)), way.ToString() & ": no " & row & "*" & tail)
                    Assert.NotEmpty(Directory.GetFiles(office.Doc(Filed(m.Kind).Folder), "-1-*" & tail & "*"))
                End If
            Next
        Next
    End Sub

    <Fact>
    Public Sub Intimation143IsFiledByEveryReader()
        FiledByEveryReader((MailKind.Intimation143, Client.A, "pdf"), (MailKind.Intimation143, Client.B, "zip"),
                           (MailKind.Intimation143, Client.C, "dat"), (MailKind.Intimation143, Client.Unknown, "pdf"))
    End Sub

    ''' <summary>Both shapes of the e-Return acknowledgement: the ITR-V confirmation (a zip) and
    ''' "Confirmation on submission of IT Return" (PAN and date in the file name; zip or pdf).</summary>
    <Fact>
    Public Sub ItrVAcknowledgementIsFiledByEveryReader()
        FiledByEveryReader((MailKind.ItrV, Client.A, "zip"), (MailKind.ItrV, Client.B, "dat"),
                           (MailKind.Confirmation, Client.C, "zip"), (MailKind.Confirmation, Client.D, "pdf"),
                           (MailKind.ItrV, Client.Unknown, "zip"), (MailKind.Confirmation, Client.Unlisted, "zip"))
    End Sub

    ''' <summary>Both acknowledgements with the PAN masked in its middle (ABCXXXXX4K) are filed for
    ''' their clients.</summary>
    <Fact>
    Public Sub AcknowledgementMaskedInTheMiddleIsFiledByEveryReader()
        For Each way In Readers
            Dim office As New FilerOffice(way)
            office.Deliver(KindMail(MailKind.ItrV, Client.A, "zip").Replace(Client.A.XMasked, Client.A.Masked.ToUpper()))
            office.Deliver(KindMail(MailKind.Confirmation, Client.B, "pdf").Replace(Client.B.XMasked, Client.B.Masked.ToUpper()))
            office.Check()
            Assert.Equal({RowOf(MailKind.ItrV, Client.A), RowOf(MailKind.Confirmation, Client.B)}, office.Rows())
            office.AssertProtected(CopyName(MailKind.ItrV, Client.A), Client.A, DocText(MailKind.ItrV, Client.A))
            office.AssertProtected(CopyName(MailKind.Confirmation, Client.B), Client.B, DocText(MailKind.Confirmation, Client.B))
        Next
    End Sub

    <Fact>
    Public Sub EReceiptOfItrVIsFiledByEveryReader()
        FiledByEveryReader((MailKind.EReceipt, Client.A, "pdf"), (MailKind.EReceipt, Client.B, "zip"),
                           (MailKind.EReceipt, Client.C, "dat"), (MailKind.EReceipt, Client.Unknown, "pdf"))
    End Sub

    <Fact>
    Public Sub Rectification154IsFiledByEveryReader()
        FiledByEveryReader((MailKind.Rectification154, Client.A, "pdf"), (MailKind.Rectification154, Client.B, "zip"),
                           (MailKind.Rectification154, Client.C, "dat"), (MailKind.Rectification154, Client.Unknown, "pdf"))
    End Sub

    <Fact>
    Public Sub Intimation245IsFiledByEveryReader()
        FiledByEveryReader((MailKind.Intimation245, Client.A, "pdf"), (MailKind.Intimation245, Client.B, "zip"),
                           (MailKind.Intimation245, Client.C, "dat"), (MailKind.Intimation245, Client.Unknown, "pdf"))
    End Sub

    <Fact>
    Public Sub OtherMailWithAPanIsFiledByEveryReader()
        FiledByEveryReader((MailKind.Others, Client.A, "pdf"), (MailKind.Others, Client.B, "pdf"), (MailKind.Others, Client.Unknown, "pdf"))
    End Sub

    ''' <summary>A later intimation and acknowledgement for the same client and year, their PDFs
    ''' smaller than the first ones, are filed beside them: each protected copy shows its own
    ''' mail's text.</summary>
    <Fact>
    Public Sub LaterMailForTheSameClientAndYearIsFiledBesideTheFirstByEveryReader()
        Dim kinds = {MailKind.Intimation143, MailKind.Confirmation}
        For Each way In Readers
            Dim office As New FilerOffice(way)
            For Each kind In kinds
                office.Deliver(KindMail(kind, Client.D, "pdf", document:=PdfBytes("first", 3000)))
            Next
            office.Check()
            Sql(office.Db, "UPDATE DocumentSetting SET SearchDate = '01/01/2021'")
            For Each kind In kinds
                office.Deliver(KindMail(kind, Client.D, "pdf", sent:="Tue, 03 Jan 2023 12:00:00 +0000", document:=PdfBytes("second")))
            Next
            office.Check()
            Assert.True(office.Rows().Length = 4, way.ToString() & ": " & String.Join("; ", office.Rows()))
            For Each kind In kinds
                office.AssertProtected(CopyName(kind, Client.D), Client.D, "first")
                office.AssertProtected(CopyName(kind, Client.D).Replace(FilerOffice.Received, "03-01-2023"), Client.D, "second")
            Next
        Next
    End Sub

    ''' <summary>A mail whose document cannot be written (a folder stands in its way) is left
    ''' unfiled, the reason shown in a manual run, and a later run files it once the way is clear.</summary>
    <Fact>
    Public Sub MailWhoseDocumentCannotBeWrittenIsFiledByALaterRunOfEveryReader()
        For Each way In Readers
            Dim office As New FilerOffice(way)
            Dim blocker = office.Doc("Document Manager\Intimation\AY-2012\1-Intimation-ABCDE1234K-2012.pdf")
            Directory.CreateDirectory(blocker)
            office.Deliver(KindMail(MailKind.Intimation143, Client.A, "pdf"))
            If way = Reader.Pop3S Then
                Try
                    office.Start("user 1")
                    FilerOffice.Answer("Mail checking startted")
                    Assert.Contains(Path.GetFileName(blocker), FilerOffice.Answer(Path.GetFileName(blocker)))
                    FilerOffice.Answer("Checking Mail Completed Successfully")
                    office.WaitForEnd()
                Finally
                    office.StopProgram()
                End Try
            Else
                office.Check()
            End If
            Assert.Empty(office.Rows())
            Directory.Delete(blocker)
            Sql(office.Db, "UPDATE DocumentSetting SET SearchDate = '01/01/2021'")
            office.Check()
            Assert.Equal({RowOf(MailKind.Intimation143, Client.A)}, office.Rows())
            office.AssertProtected(CopyName(MailKind.Intimation143, Client.A), Client.A, DocText(MailKind.Intimation143, Client.A))
        Next
    End Sub

    <Fact>
    Public Sub SameMailTwiceIsFiledOnceByEveryReader()
        For Each way In Readers
            Dim office As New FilerOffice(way)
            Dim known = KindMail(MailKind.Intimation143, Client.A, "pdf"), unknown = KindMail(MailKind.Intimation143, Client.Unknown, "pdf")
            For Each mail In {known, known, unknown, unknown}
                office.Deliver(mail)
            Next
            office.Check()
            Assert.Equal(2, office.Rows().Length)
        Next
    End Sub
End Class
