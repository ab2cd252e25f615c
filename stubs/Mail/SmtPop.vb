' Stands in for SmtPop.Net (its POP3 client and MIME message reader, namespace SmtPop), handing
' the work on to MailKit's Pop3Client and MimeKit.
Imports MailKit.Security
Imports OpenPop.Common

Namespace SmtPop

    ''' <summary>A plain (not encrypted) POP3 connection.</summary>
    Public Class POP3Client

        Private ReadOnly client As New MailKit.Net.Pop3.Pop3Client()

        ''' <summary>Milliseconds to wait for the server; 0 or less waits without limit.</summary>
        Public Property ReceiveTimeout As Integer

        ''' <summary>Connects and logs in; a wrong user or password throws.</summary>
        Public Sub Open(ByVal host As String, ByVal port As Integer, ByVal user As String, ByVal password As String)
            client.Timeout = If(ReceiveTimeout > 0, ReceiveTimeout, System.Threading.Timeout.Infinite)
            client.Connect(host, port, SecureSocketOptions.None)
            client.Authenticate(user, password)
        End Sub

        ''' <summary>The messages in the mailbox, in the server's order.</summary>
        Public Function GetMailList() As POPMessageId()
            Dim count = client.GetMessageCount()
            Return Enumerable.Range(1, count).Select(Function(n) New POPMessageId(n)).ToArray()
        End Function

        ''' <summary>Downloads one message as it lies on the server.</summary>
        Public Function GetMailReader(ByVal id As POPMessageId) As POPReader
            Using raw = client.GetStream(id.Number - 1), copy As New MemoryStream()
                raw.CopyTo(copy)
                Return New POPReader(copy.ToArray())
            End Using
        End Function

        ''' <summary>Ends the session (QUIT) and closes the connection.</summary>
        Public Sub Quit()
            If client.IsConnected Then client.Disconnect(True)
        End Sub

    End Class

    ''' <summary>Names one message of the mailbox.</summary>
    Public Class POPMessageId
        Friend ReadOnly Number As Integer
        Friend Sub New(ByVal number As Integer)
            Me.Number = number
        End Sub
    End Class

    ''' <summary>The raw text of one downloaded message, for MimeMessage.Read.</summary>
    Public Class POPReader
        Friend ReadOnly Data As Byte()
        Friend Sub New(ByVal data As Byte())
            Me.Data = data
        End Sub
    End Class

    ''' <summary>A message read from a POPReader.</summary>
    Public Class MimeMessage

        ''' <summary>The raw header block of the message, as received.</summary>
        Public m_header As String = ""

        Public Property Subject As String = ""

        ''' <summary>The plain-text body.</summary>
        Public Property Body As String = ""

        ''' <summary>The senders (From).</summary>
        Public Property AddressFrom As MimeAddress() = New MimeAddress() {}

        ''' <summary>The attached files; Attachments(1) is the first.</summary>
        Public Property Attachments As New MimeAttachments(New List(Of MimeAttachment))

        Public Sub Read(ByVal reader As POPReader)
            ' The header block ends at the first empty line; ISO-8859-1 keeps every byte.
            Dim raw = System.Text.Encoding.GetEncoding(28591).GetString(reader.Data)
            Dim crlf = raw.IndexOf(vbCrLf & vbCrLf), lf = raw.IndexOf(vbLf & vbLf)
            Dim headerEnd = If(crlf < 0, lf, If(lf < 0, crlf, Math.Min(crlf, lf)))
            m_header = If(headerEnd < 0, raw, raw.Substring(0, headerEnd))

            Dim mime = MimeContent.Parse(reader.Data)
            Subject = If(mime.Subject, "")
            Dim text = MimeContent.PlainText(mime)
            Body = If(text Is Nothing, "", text.Text)
            AddressFrom = mime.From.Mailboxes.Select(Function(m) New MimeAddress(m.Address)).ToArray()
            Attachments = New MimeAttachments(MimeContent.Attachments(mime).Select(Function(p) New MimeAttachment(p)).ToList())
        End Sub

    End Class

    ''' <summary>One address of a message.</summary>
    Public Class MimeAddress
        Friend Sub New(ByVal address As String)
            Mailbox = "<" & address & ">"
        End Sub
        ''' <summary>The address inside angle brackets: "&lt;user@host&gt;".</summary>
        Public ReadOnly Property Mailbox As String
    End Class

    ''' <summary>The attached files of a MimeMessage, counted from 1.</summary>
    Public Class MimeAttachments
        Inherits OpenPop.Common.ItemList(Of MimeAttachment)
        Friend Sub New(ByVal items As List(Of MimeAttachment))
            MyBase.New(items, 1)
        End Sub
    End Class

    ''' <summary>One attached file.</summary>
    Public Class MimeAttachment
        Private ReadOnly part As MimeKit.MimePart
        Friend Sub New(ByVal part As MimeKit.MimePart)
            Me.part = part
        End Sub
        Public ReadOnly Property Filename As String
            Get
                Return If(part.FileName, "")
            End Get
        End Property
        ''' <summary>A new stream holding the decoded file.</summary>
        Public Function GetStream() As MemoryStream
            Return New MemoryStream(MimeContent.Decode(part))
        End Function
    End Class

End Namespace
