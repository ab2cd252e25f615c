' Stands in for OpenPop.NET (the POP3 client OpenPop.Pop3 and the message model OpenPop.Mime),
' handing the work on to MailKit's Pop3Client and MimeKit.
Imports MailKit.Security
Imports OpenPop.Common

Namespace OpenPop.Pop3

    ''' <summary>A POP3 connection. Message numbers are 1-based, as on the server.</summary>
    Public Class Pop3Client

        Private ReadOnly client As New MailKit.Net.Pop3.Pop3Client()

        ''' <summary>Connects; useSsl means TLS from the start (POP3S, port 995).</summary>
        Public Sub Connect(ByVal hostname As String, ByVal port As Integer, ByVal useSsl As Boolean)
            client.Connect(hostname, port, If(useSsl, SecureSocketOptions.SslOnConnect, SecureSocketOptions.None))
        End Sub

        ''' <summary>Logs in; a wrong user or password throws.</summary>
        Public Sub Authenticate(ByVal username As String, ByVal password As String)
            client.Authenticate(username, password)
        End Sub

        Public Function GetMessageCount() As Integer
            Return client.GetMessageCount()
        End Function

        ''' <summary>Downloads message number messageNumber (1 to GetMessageCount).</summary>
        Public Function GetMessage(ByVal messageNumber As Integer) As OpenPop.Mime.Message
            If messageNumber < 1 OrElse messageNumber > client.Count Then
                Throw New ArgumentOutOfRangeException("messageNumber", messageNumber, "There is no message with this number.")
            End If
            Return New OpenPop.Mime.Message(client.GetMessage(messageNumber - 1))
        End Function

    End Class

End Namespace

Namespace OpenPop.Mime

    ''' <summary>A downloaded message.</summary>
    Public Class Message

        Private ReadOnly mime As MimeKit.MimeMessage

        Friend Sub New(ByVal mime As MimeKit.MimeMessage)
            Me.mime = mime
            Headers = New Header.MessageHeader(mime)
            MessagePart = New MessagePart(mime.Body)
        End Sub

        Public ReadOnly Property Headers As Header.MessageHeader

        ''' <summary>The top part of the message body.</summary>
        Public ReadOnly Property MessagePart As MessagePart

        Public Function FindAllAttachments() As List(Of MessagePart)
            Return MimeContent.Attachments(mime).Select(Function(p) New MessagePart(p)).ToList()
        End Function

        ''' <summary>The first text/plain part, or Nothing.</summary>
        Public Function FindFirstPlainTextVersion() As MessagePart
            Dim text = MimeContent.PlainText(mime)
            If text Is Nothing Then Return Nothing
            Return New MessagePart(text)
        End Function

    End Class

    ''' <summary>One part of a message: a body text, an attached file or a multipart.</summary>
    Public Class MessagePart

        Private ReadOnly entity As MimeKit.MimeEntity

        Friend Sub New(ByVal entity As MimeKit.MimeEntity)
            Me.entity = entity
        End Sub

        ''' <summary>The file name the part carries, or "" when it has none.</summary>
        Public ReadOnly Property FileName As String
            Get
                Dim part = TryCast(entity, MimeKit.MimePart)
                If part Is Nothing OrElse part.FileName Is Nothing Then Return ""
                Return part.FileName
            End Get
        End Property

        ''' <summary>The decoded content; Nothing for a multipart.</summary>
        Public ReadOnly Property Body As Byte()
            Get
                Dim part = TryCast(entity, MimeKit.MimePart)
                If part Is Nothing Then Return Nothing
                Return MimeContent.Decode(part)
            End Get
        End Property

        Public Function GetBodyAsText() As String
            Dim text = TryCast(entity, MimeKit.TextPart)
            If text IsNot Nothing Then Return text.Text
            Dim bytes = Body
            If bytes Is Nothing Then Return ""
            Return System.Text.Encoding.UTF8.GetString(bytes)
        End Function

        ''' <summary>Writes the decoded content to a stream (the stream stays open).</summary>
        Public Sub Save(ByVal messageStream As Stream)
            Dim bytes = Body
            If bytes IsNot Nothing Then messageStream.Write(bytes, 0, bytes.Length)
        End Sub

    End Class

End Namespace

Namespace OpenPop.Mime.Header

    ''' <summary>The headers of a message the callers read.</summary>
    Public Class MessageHeader

        Friend Sub New(ByVal mime As MimeKit.MimeMessage)
            Subject = If(mime.Subject, "")
            DateSent = If(mime.Headers(MimeKit.HeaderId.Date) Is Nothing, Date.MinValue, mime.Date.UtcDateTime)
            Dim sender = mime.From.Mailboxes.FirstOrDefault()
            If sender IsNot Nothing Then From = New RfcMailAddress(sender.Address)
        End Sub

        Public ReadOnly Property Subject As String

        ''' <summary>The Date header in UTC, not converted to local time (as OpenPop gives it).</summary>
        Public ReadOnly Property DateSent As Date

        ''' <summary>The first sender; Nothing when the message has no From.</summary>
        Public ReadOnly Property From As RfcMailAddress

    End Class

    Public Class RfcMailAddress

        Friend Sub New(ByVal address As String)
            Me.Address = address
        End Sub

        ''' <summary>The bare address, without angle brackets.</summary>
        Public ReadOnly Property Address As String

    End Class

End Namespace
