' Stand-in for J#'s java.io (vjslib): the streams that ZIP.vb calls. As in J#, bytes are SByte.
Imports System.IO

Namespace java.io

    ' A byte source read in SByte blocks; read gives -1 at the end.
    Public MustInherit Class InputStream
        ' The .NET stream read from now; Nothing when there is nothing to read.
        Friend Source As Stream

        Public Overridable Function read(ByVal b As SByte()) As Integer
            If b Is Nothing Then Throw New ArgumentNullException("b")
            If b.Length = 0 Then Return 0
            If Source Is Nothing Then Return -1
            Dim bytes(b.Length - 1) As Byte
            Dim n As Integer = Source.Read(bytes, 0, bytes.Length)
            If n <= 0 Then Return -1
            Buffer.BlockCopy(bytes, 0, b, 0, n)
            Return n
        End Function

        Public Overridable Sub close()
            If Source IsNot Nothing Then Source.Dispose()
            Source = Nothing
        End Sub
    End Class

    ' A byte sink written in SByte blocks.
    Public MustInherit Class OutputStream
        Friend Target As Stream

        Public Overridable Sub write(ByVal b As SByte(), ByVal off As Integer, ByVal len As Integer)
            If b Is Nothing Then Throw New ArgumentNullException("b")
            If off < 0 OrElse len < 0 OrElse off + len > b.Length Then Throw New ArgumentOutOfRangeException("len")
            If Target Is Nothing Then Throw New IOException("Stream Closed")
            Dim bytes(len - 1) As Byte
            Buffer.BlockCopy(b, off, bytes, 0, len)
            Target.Write(bytes, 0, len)
        End Sub

        Public Overridable Sub close()
            If Target IsNot Nothing Then Target.Dispose()
            Target = Nothing
        End Sub
    End Class

    Public Class FileInputStream
        Inherits InputStream

        Public Sub New(ByVal name As String)
            Source = New FileStream(name, FileMode.Open, FileAccess.Read, FileShare.Read)
        End Sub
    End Class

    ' Creates the file, or empties it if it exists.
    Public Class FileOutputStream
        Inherits OutputStream

        Public Sub New(ByVal name As String)
            Target = New FileStream(name, FileMode.Create, FileAccess.Write, FileShare.Read)
        End Sub
    End Class

End Namespace
