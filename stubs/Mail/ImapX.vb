' Stands in for ImapX (IMAP client: folders, search, messages saved as .eml), handing the work on
' to MailKit's ImapClient and MimeKit.
Imports System.Runtime.CompilerServices
Imports MailKit
Imports MailKit.Search
Imports MailKit.Security
Imports ImapX.Extensions

Namespace ImapX

    ''' <summary>An IMAP connection.</summary>
    Public Class ImapClient

        Private ReadOnly host As String
        Private ReadOnly port As Integer
        Private ReadOnly useSsl As Boolean
        Private ReadOnly client As New MailKit.Net.Imap.ImapClient()
        Private topFolders As FolderCollection

        ''' <summary>useSsl means TLS from the start (IMAPS, port 993).</summary>
        Public Sub New(ByVal host As String, ByVal port As Integer, ByVal useSsl As Boolean)
            Me.host = host
            Me.port = port
            Me.useSsl = useSsl
        End Sub

        ''' <summary>Connects; False when the server cannot be reached or the TLS handshake fails.</summary>
        Public Function Connection() As Boolean
            Try
                client.Connect(host, port, If(useSsl, SecureSocketOptions.SslOnConnect, SecureSocketOptions.None))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Logs in; False when the server refuses the user or password.</summary>
        Public Function LogIn(ByVal userName As String, ByVal password As String) As Boolean
            Try
                client.Authenticate(userName, password)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>The top-level folders of the mailbox (INBOX among them).</summary>
        Public ReadOnly Property Folders As FolderCollection
            Get
                If topFolders Is Nothing Then
                    Dim root = client.GetFolder(client.PersonalNamespaces(0))
                    topFolders = New FolderCollection(root.GetSubfolders(False).Select(Function(f) New Folder(f)).ToList())
                End If
                Return topFolders
            End Get
        End Property

        ''' <summary>Ends the session (LOGOUT) and closes the connection.</summary>
        Public Sub LogOut()
            If client.IsConnected Then client.Disconnect(True)
        End Sub

        ''' <summary>Closes the connection if it is still open.</summary>
        Public Sub Disconnect()
            If client.IsConnected Then client.Disconnect(False)
        End Sub

    End Class

    ''' <summary>Folders by position (from 0) or by name.</summary>
    Public Class FolderCollection
        Inherits OpenPop.Common.ItemList(Of Folder)

        Friend Sub New(ByVal items As List(Of Folder))
            MyBase.New(items, 0)
        End Sub

        ''' <summary>The folder with this name; Nothing when there is none.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Folder
            Get
                Return items.FirstOrDefault(Function(f) f.Name = name)
            End Get
        End Property

    End Class

    ''' <summary>One mail folder.</summary>
    Public Class Folder

        Private ReadOnly mailFolder As IMailFolder

        Friend Sub New(ByVal mailFolder As IMailFolder)
            Me.mailFolder = mailFolder
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mailFolder.Name
            End Get
        End Property

        ''' <summary>The messages that meet an IMAP search text such as "From &lt;a@b.c&gt;", oldest
        ''' first. With makeProcessed each one is downloaded at once (see Message.Process).</summary>
        Public Function Search(ByVal query As String, ByVal makeProcessed As Boolean) As MessageCollection
            Dim found = New MessageCollection(OpenFolder(mailFolder).Search(query.ToSearchQuery()).Select(Function(uid) New Message(mailFolder, uid)).ToList())
            If makeProcessed Then
                For i = 0 To found.Count - 1
                    found(i).Process()
                Next
            End If
            Return found
        End Function

        ''' <summary>Selects the folder read-only unless it is open already (one at a time in IMAP).</summary>
        Friend Shared Function OpenFolder(ByVal mailFolder As IMailFolder) As IMailFolder
            If Not mailFolder.IsOpen Then mailFolder.Open(FolderAccess.ReadOnly)
            Return mailFolder
        End Function

    End Class

    ''' <summary>Messages found by a search, by position from 0.</summary>
    Public Class MessageCollection
        Inherits OpenPop.Common.ItemList(Of Message)

        Friend Sub New(ByVal items As List(Of Message))
            MyBase.New(items, 0)
        End Sub

    End Class

    ''' <summary>One message on the server; Process downloads it.</summary>
    Public Class Message

        Private ReadOnly mailFolder As IMailFolder
        Private ReadOnly uid As UniqueId
        Private mime As MimeKit.MimeMessage

        Friend Sub New(ByVal mailFolder As IMailFolder, ByVal uid As UniqueId)
            Me.mailFolder = mailFolder
            Me.uid = uid
        End Sub

        ''' <summary>Downloads the whole message.</summary>
        Public Sub Process()
            mime = Folder.OpenFolder(mailFolder).GetMessage(uid)
        End Sub

        ''' <summary>Writes the message to folderPath + fileName + ".eml" (overwriting).</summary>
        Public Sub SaveAsEmlToFile(ByVal folderPath As String, ByVal fileName As String)
            If mime Is Nothing Then Process()
            If folderPath <> "" AndAlso Not folderPath.EndsWith("\") AndAlso Not folderPath.EndsWith("/") Then
                folderPath &= Path.DirectorySeparatorChar
            End If
            mime.WriteTo(folderPath & fileName & ".eml")
        End Sub

        ''' <summary>The plain-text body ("" when there is none).</summary>
        Public ReadOnly Property TextBody As MessageContent
            Get
                If mime Is Nothing Then Process()
                Return New MessageContent(If(mime.TextBody, ""))
            End Get
        End Property

    End Class

    ''' <summary>A body text of a message.</summary>
    Public Class MessageContent
        Friend Sub New(ByVal textData As String)
            Me.TextData = textData
        End Sub
        Public ReadOnly Property TextData As String
    End Class

End Namespace

Namespace ImapX.Extensions

    ''' <summary>Reads the IMAP search text the callers write into a MailKit query.</summary>
    Public Module SearchText

        ''' <summary>Turns the criteria the callers write, FROM and a sender ("From &lt;a@b.c&gt;"),
        ''' into a query. The sender is searched as written, angle brackets included.</summary>
        <Extension()>
        Public Function ToSearchQuery(ByVal criteria As String) As SearchQuery
            Dim words = criteria.Trim().Split(New Char() {" "c}, 2)
            If words.Length < 2 OrElse Not words(0).Equals("FROM", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("Only a FROM search is supported: " & criteria)
            End If
            Return SearchQuery.FromContains(words(1).Trim())
        End Function

    End Module

End Namespace
