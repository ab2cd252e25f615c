' Stand-in for J#'s java.util.zip (vjslib): ZipInputStream, ZipOutputStream and ZipEntry as ZIP.vb
' calls them, over System.IO.Compression's ZipArchive. (ZIP.vb also imports java.util, which is
' this namespace's parent; nothing of it is called.)
Imports System.IO
Imports System.IO.Compression

Namespace java.util.zip

    Public Class ZipEntry
        Private ReadOnly _name As String

        Public Sub New(ByVal name As String)
            If name Is Nothing Then Throw New ArgumentNullException("name")
            _name = name
        End Sub

        ' The name as stored in the archive, unchanged (so "../x" stays "../x").
        Public Function getName() As String
            Return _name
        End Function

        ' A directory entry is one whose name ends with "/".
        Public Function isDirectory() As Boolean
            Return _name.EndsWith("/")
        End Function
    End Class

    ' Reads the entries of a zip one after another: getNextEntry, then read until -1.
    Public Class ZipInputStream
        Inherits java.io.InputStream

        Private ReadOnly _in As java.io.InputStream
        Private _archive As ZipArchive
        Private _next As Integer
        Private _opened As Boolean

        Public Sub New(ByVal [in] As java.io.InputStream)
            If [in] Is Nothing Then Throw New ArgumentNullException("in")
            _in = [in]
        End Sub

        ' The next entry, or Nothing after the last. Input that does not begin with a zip entry
        ' header (an empty zip, or no zip at all) has no entries.
        Public Function getNextEntry() As ZipEntry
            If Not _opened Then Open()
            closeEntry()
            If _archive Is Nothing OrElse _next >= _archive.Entries.Count Then Return Nothing
            Dim entry As ZipArchiveEntry = _archive.Entries(_next)
            _next += 1
            Source = entry.Open()
            Return New ZipEntry(entry.FullName)
        End Function

        Public Sub closeEntry()
            If Source IsNot Nothing Then Source.Dispose()
            Source = Nothing
        End Sub

        Public Overrides Sub close()
            closeEntry()
            If _archive IsNot Nothing Then _archive.Dispose()
            _archive = Nothing
            _in.close()
        End Sub

        Private Sub Open()
            _opened = True
            Dim raw As Stream = _in.Source
            If raw Is Nothing Then Throw New IOException("Stream closed")
            Dim head(3) As Byte
            Dim n As Integer = 0
            Do While n < 4
                Dim got As Integer = raw.Read(head, n, 4 - n)
                If got <= 0 Then Exit Do
                n += got
            Loop
            If n < 4 OrElse head(0) <> &H50 OrElse head(1) <> &H4B OrElse head(2) <> 3 OrElse head(3) <> 4 Then Return
            raw.Seek(-n, SeekOrigin.Current)
            Try
                _archive = New ZipArchive(raw, ZipArchiveMode.Read, True)
            Catch ex As InvalidDataException
                Throw New IOException("invalid zip file: " & ex.Message, ex)
            End Try
        End Sub
    End Class

    ' Writes a zip: putNextEntry, write, closeEntry for each file, then close (which also closes
    ' the stream it writes to).
    Public Class ZipOutputStream
        Inherits java.io.OutputStream

        Private ReadOnly _out As java.io.OutputStream
        Private _archive As ZipArchive
        Private ReadOnly _names As New HashSet(Of String)

        Public Sub New(ByVal out As java.io.OutputStream)
            If out Is Nothing Then Throw New ArgumentNullException("out")
            If out.Target Is Nothing Then Throw New IOException("Stream closed")
            _out = out
            _archive = New ZipArchive(out.Target, ZipArchiveMode.Create, True)
        End Sub

        ' Ends the entry being written, if any, and starts this one; a name already used is refused.
        Public Sub putNextEntry(ByVal e As ZipEntry)
            If _archive Is Nothing Then Throw New IOException("Stream closed")
            closeEntry()
            If Not _names.Add(e.getName()) Then Throw New IOException("duplicate entry: " & e.getName())
            Target = _archive.CreateEntry(e.getName()).Open()
        End Sub

        Public Overrides Sub write(ByVal b As SByte(), ByVal off As Integer, ByVal len As Integer)
            If Target Is Nothing Then Throw New IOException("no current ZIP entry")
            MyBase.write(b, off, len)
        End Sub

        Public Sub closeEntry()
            If Target IsNot Nothing Then Target.Dispose()
            Target = Nothing
        End Sub

        ' Writes the archive's directory and closes the underlying stream.
        Public Overrides Sub close()
            If _archive Is Nothing Then Return
            closeEntry()
            _archive.Dispose()
            _archive = Nothing
            _out.close()
        End Sub
    End Class

End Namespace
