' Stand-in for the host program Outlook, reached through Microsoft.Office.Interop.Outlook. It is a
' plain mail store on disk, not Outlook: the folder named by the environment variable OUTLOOK_STORE
' holds one subfolder per store (a top-level folder); each subfolder of a store is a mail folder,
' nested to any depth; each .eml file in a mail folder is one mail item, read with MimeKit, and
' each .ics file a meeting request (an item that is not a mail). A store's "Inbox" subfolder is
' its Inbox; the first store's (by name, ignoring case) is the default Inbox.
' Only the members that 001_FenreVex calls (Form1.OutlookCheck.vb's CheckOutlookMail and
' RecursiveCheckMail), and MailItem.Body and SaveAs for handing a mail on to the CDO-based filing.
Imports System.IO
Imports MimeKit

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderInbox = 6
    End Enum

    ' olMHTML writes the mail as MIME (an .eml file, as stored).
    Public Enum OlSaveAsType
        olMHTML = 10
    End Enum

    Public Class Application
        Public Function GetNamespace(ByVal Type As String) As [NameSpace]
            If Not String.Equals(Type, "MAPI", StringComparison.OrdinalIgnoreCase) Then
                Throw New ArgumentException("Only the MAPI namespace is known: " & Type)
            End If
            Return New [NameSpace]()
        End Function
    End Class

    Public Class [NameSpace]
        Public Const StoreVariable As String = "OUTLOOK_STORE"

        ' The store folder must be set and exist.
        Public Sub Logon()
            StoreRoot()
        End Sub

        ' Nothing is held open between calls, so there is nothing to release.
        Public Sub Logoff()
        End Sub

        ' One top-level folder per store.
        Public ReadOnly Property Folders As Folders
            Get
                Return New Folders(StoreRoot())
            End Get
        End Property

        ' The Inbox of the first store.
        Public Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As Folder
            If FolderType <> OlDefaultFolders.olFolderInbox Then
                Throw New ArgumentException("Only the Inbox is a default folder here.")
            End If
            Dim stores As Folders = Folders
            If stores.Count = 0 Then Throw New InvalidOperationException("The mail store has no stores.")
            Dim store As Folder = stores.Item(1)
            For i As Integer = 1 To store.Folders.Count
                If String.Equals(store.Folders.Item(i).Name, "Inbox", StringComparison.OrdinalIgnoreCase) Then Return store.Folders.Item(i)
            Next
            Throw New InvalidOperationException("The store " & store.Name & " has no Inbox folder.")
        End Function

        Private Shared Function StoreRoot() As String
            Dim root As String = Environment.GetEnvironmentVariable(StoreVariable)
            If String.IsNullOrEmpty(root) Then
                Throw New InvalidOperationException("No mail store: set " & StoreVariable & " to the store folder.")
            End If
            If Not Directory.Exists(root) Then
                Throw New DirectoryNotFoundException("Mail store folder not found: " & root)
            End If
            Return root
        End Function
    End Class

    ' The subfolders of a folder, 1-based, ordered by name (ignoring case).
    Public Class Folders

        Private ReadOnly _list As New List(Of Folder)

        Friend Sub New(ByVal parentPath As String)
            Dim paths As String() = Directory.GetDirectories(parentPath)
            Array.Sort(paths, StringComparer.OrdinalIgnoreCase)
            For Each p As String In paths
                _list.Add(New Folder(p))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ' By position, 1 to Count.
        Default Public ReadOnly Property Item(ByVal Index As Object) As Folder
            Get
                Dim i As Integer = CInt(Index)
                If i < 1 OrElse i > _list.Count Then Throw New IndexOutOfRangeException("Folder index out of range: " & i)
                Return _list(i - 1)
            End Get
        End Property
    End Class

    Public Class Folder
        Private ReadOnly _path As String

        Friend Sub New(ByVal folderPath As String)
            _path = folderPath
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return System.IO.Path.GetFileName(_path)
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Return New Folders(_path)
            End Get
        End Property

        Public ReadOnly Property Items As Items
            Get
                Return New Items(_path)
            End Get
        End Property
    End Class

    ' The items of a folder (its .eml and .ics files), 1-based, ordered by file name (ignoring
    ' case); as in Outlook, an item is an Object, a MailItem or not.
    Public Class Items

        Private ReadOnly _list As New List(Of Object)

        Friend Sub New(ByVal folderPath As String)
            Dim paths As New List(Of String)
            For Each p As String In Directory.GetFiles(folderPath)
                If p.EndsWith(".eml", StringComparison.OrdinalIgnoreCase) Or p.EndsWith(".ics", StringComparison.OrdinalIgnoreCase) Then paths.Add(p)
            Next
            paths.Sort(StringComparer.OrdinalIgnoreCase)
            For Each p As String In paths
                _list.Add(If(p.EndsWith(".ics", StringComparison.OrdinalIgnoreCase), CObj(New MeetingItem()), New MailItem(p)))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                Dim i As Integer = CInt(Index)
                If i < 1 OrElse i > _list.Count Then Throw New IndexOutOfRangeException("Item index out of range: " & i)
                Return _list(i - 1)
            End Get
        End Property
    End Class

    ' A meeting request: an item of a mail folder that is not a MailItem.
    Public Class MeetingItem
    End Class

    ' One .eml file; it is read when a member is first asked for.
    Public Class MailItem
        Private ReadOnly _path As String
        Private _message As MimeMessage

        Friend Sub New(ByVal emlPath As String)
            _path = emlPath
        End Sub

        Private ReadOnly Property Message As MimeMessage
            Get
                If _message Is Nothing Then _message = MimeMessage.Load(_path)
                Return _message
            End Get
        End Property

        ' The address of the first From mailbox, or "" when there is none.
        Public ReadOnly Property SenderEmailAddress As String
            Get
                For Each box As MailboxAddress In Message.From.Mailboxes
                    Return box.Address
                Next
                Return ""
            End Get
        End Property

        ' Local time of delivery: the date of the newest Received header, else the Date header,
        ' else the file's time.
        Public ReadOnly Property ReceivedTime As Date
            Get
                Dim received As String = Message.Headers(HeaderId.Received)
                If received IsNot Nothing AndAlso received.Contains(";") Then
                    Dim stamp As DateTimeOffset
                    If MimeKit.Utils.DateUtils.TryParse(received.Substring(received.LastIndexOf(";"c) + 1).Trim(), stamp) Then
                        Return stamp.LocalDateTime
                    End If
                End If
                If Message.Headers.Contains(HeaderId.Date) Then Return Message.Date.LocalDateTime
                Return File.GetLastWriteTime(_path)
            End Get
        End Property

        ' The plain-text body; an HTML-only mail gives its text.
        Public ReadOnly Property Body As String
            Get
                If Message.TextBody IsNot Nothing Then Return Message.TextBody
                If Message.HtmlBody IsNot Nothing Then Return HtmlText(Message.HtmlBody)
                Return ""
            End Get
        End Property

        ' The text of an HTML body: its character data, a line break after block elements, and
        ' nothing of script or style.
        Private Shared Function HtmlText(ByVal html As String) As String
            Dim text As New System.Text.StringBuilder
            Dim skipping As Boolean = False
            Dim token As MimeKit.Text.HtmlToken = Nothing
            Dim tokenizer As New MimeKit.Text.HtmlTokenizer(New StringReader(html))
            While tokenizer.ReadNextToken(token)
                If TypeOf token Is MimeKit.Text.HtmlDataToken Then
                    If Not skipping Then text.Append(DirectCast(token, MimeKit.Text.HtmlDataToken).Data)
                ElseIf TypeOf token Is MimeKit.Text.HtmlTagToken Then
                    Dim tag As MimeKit.Text.HtmlTagToken = DirectCast(token, MimeKit.Text.HtmlTagToken)
                    Select Case tag.Name.ToLowerInvariant()
                        Case "script", "style"
                            skipping = Not tag.IsEndTag
                        Case "br", "p", "div", "tr", "li", "h1", "h2", "h3", "table"
                            text.AppendLine()
                    End Select
                End If
            End While
            Return text.ToString()
        End Function

        Public Sub SaveAs(ByVal Path As String, Optional ByVal Type As Object = OlSaveAsType.olMHTML)
            If CType(Type, OlSaveAsType) <> OlSaveAsType.olMHTML Then
                Throw New NotSupportedException("Save type not supported: " & Type.ToString())
            End If
            Message.WriteTo(Path)
        End Sub
    End Class

End Namespace
