' Stands in for the COM library CDO for Windows 2000 (cdosys), its Message read from a stream,
' over MimeKit.
Imports OpenPop.Common

Namespace CDO

    ''' <summary>A mail message. GetStream gives a stream; loading a message file into it and
    ''' calling Flush makes this the message of that file.</summary>
    Public Class Message

        Private mime As New MimeKit.MimeMessage()

        Public Function GetStream() As ADODB.Stream
            Return New ADODB.Stream(Sub(raw) mime = MimeContent.Parse(raw))
        End Function

        Public ReadOnly Property Subject As String
            Get
                Return If(mime.Subject, "")
            End Get
        End Property

        ''' <summary>The Date header in local time.</summary>
        Public ReadOnly Property SentOn As Date
            Get
                Return MimeContent.LocalDate(mime)
            End Get
        End Property

        ''' <summary>The plain-text body ("" when there is none).</summary>
        Public ReadOnly Property TextBody As String
            Get
                Return If(mime.TextBody, "")
            End Get
        End Property

        Public ReadOnly Property Attachments As BodyParts
            Get
                Return New BodyParts(MimeContent.Attachments(mime).Select(Function(p) CType(New BodyPart(p), IBodyPart)).ToList())
            End Get
        End Property

    End Class

    ''' <summary>The creatable class of Message.</summary>
    Public Class MessageClass
        Inherits Message
    End Class

    ''' <summary>An attached file.</summary>
    Public Interface IBodyPart
        ReadOnly Property FileName As String
        ''' <summary>Writes the decoded file, replacing one that exists.</summary>
        Sub SaveToFile(ByVal FileName As String)
    End Interface

    ''' <summary>The attached files of a message, counted from 1.</summary>
    Public Class BodyParts
        Inherits OpenPop.Common.ItemList(Of IBodyPart)

        Friend Sub New(ByVal items As List(Of IBodyPart))
            MyBase.New(items, 1)
        End Sub

    End Class

    Friend Class BodyPart
        Implements IBodyPart

        Private ReadOnly part As MimeKit.MimePart

        Friend Sub New(ByVal part As MimeKit.MimePart)
            Me.part = part
        End Sub

        Public ReadOnly Property FileName As String Implements IBodyPart.FileName
            Get
                Return If(part.FileName, "")
            End Get
        End Property

        Public Sub SaveToFile(ByVal FileName As String) Implements IBodyPart.SaveToFile
            File.WriteAllBytes(FileName, MimeContent.Decode(part))
        End Sub

    End Class

End Namespace
