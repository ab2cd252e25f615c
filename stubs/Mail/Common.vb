' Part of the stand-ins for the mail libraries OpenPop, SmtPop, ImapX and CDO (see Mail.vbproj):
' MIME helpers and the item list they share, over MimeKit. It lives in OpenPop.Common, a namespace the callers import.
Imports MimeKit

Namespace OpenPop.Common

    ''' <summary>Finds and decodes the parts of a MimeKit message for the stand-ins.</summary>
    Public NotInheritable Class MimeContent

        Private Sub New()
        End Sub

        ''' <summary>The attached files of a message, in the order they appear.</summary>
        Public Shared Function Attachments(ByVal message As MimeMessage) As List(Of MimePart)
            Return message.BodyParts.OfType(Of MimePart)().Where(Function(p) p.IsAttachment OrElse p.FileName IsNot Nothing).ToList()
        End Function

        ''' <summary>The first plain-text part that is not an attached file, or Nothing.</summary>
        Public Shared Function PlainText(ByVal message As MimeMessage) As TextPart
            Return message.BodyParts.OfType(Of TextPart)().FirstOrDefault(Function(t) t.IsPlain AndAlso Not t.IsAttachment)
        End Function

        ''' <summary>The decoded content of a part (base64 or quoted-printable undone).</summary>
        Public Shared Function Decode(ByVal part As MimePart) As Byte()
            If part.Content Is Nothing Then Return New Byte() {}
            Using buffer As New MemoryStream()
                part.Content.DecodeTo(buffer)
                Return buffer.ToArray()
            End Using
        End Function

        ''' <summary>The Date header in local time; Date.MinValue when the message has none.</summary>
        Public Shared Function LocalDate(ByVal message As MimeMessage) As Date
            If message.Headers(HeaderId.Date) Is Nothing Then Return Date.MinValue
            Return message.Date.LocalDateTime
        End Function

        ''' <summary>Parses a whole message from its raw bytes.</summary>
        Public Shared Function Parse(ByVal raw As Byte()) As MimeMessage
            Using input As New MemoryStream(raw)
                Return MimeMessage.Load(input)
            End Using
        End Function

    End Class

    ''' <summary>A read-only list whose items are counted from First (0 or 1), as each library counts them.</summary>
    Public Class ItemList(Of T)
        Implements IEnumerable(Of T)

        Protected ReadOnly items As List(Of T)
        Private ReadOnly first As Integer

        Friend Sub New(ByVal items As List(Of T), ByVal first As Integer)
            Me.items = items
            Me.first = first
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return items(index - first)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return items.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function

    End Class

End Namespace
