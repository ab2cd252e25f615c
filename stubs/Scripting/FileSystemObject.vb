' Stand-in for the COM class Scripting.FileSystemObject (Windows Script Runtime), which the program
' reaches through CreateObject("Scripting.FileSystemObject") and uses late-bound. Only what
' Form1.ZeroSizeFiles.vb's DeleteZeroSizeFile calls: GetFolder, Folder.Files, File.Name and
' DeleteFile.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Scripting

    <ComVisible(True), ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject

        ' The folder must exist, as with the COM class.
        Public Function GetFolder(ByVal FolderPath As String) As Folder
            If Not Directory.Exists(FolderPath) Then
                Throw New DirectoryNotFoundException("Path not found: " & FolderPath)
            End If
            Return New Folder(FolderPath)
        End Function

        ' Without Force a read-only file is refused.
        Public Sub DeleteFile(ByVal FileSpec As String, Optional ByVal Force As Boolean = False)
            If Not System.IO.File.Exists(FileSpec) Then
                Throw New FileNotFoundException("File not found: " & FileSpec, FileSpec)
            End If
            Dim attributes As FileAttributes = System.IO.File.GetAttributes(FileSpec)
            If (attributes And FileAttributes.ReadOnly) <> 0 Then
                If Not Force Then Throw New UnauthorizedAccessException("Permission denied: " & FileSpec)
                System.IO.File.SetAttributes(FileSpec, attributes And Not FileAttributes.ReadOnly)
            End If
            System.IO.File.Delete(FileSpec)
        End Sub

    End Class

    Public Class Folder
        Private ReadOnly _path As String

        Friend Sub New(ByVal folderPath As String)
            _path = folderPath
        End Sub

        ' The files directly in the folder, as read now.
        Public ReadOnly Property Files As List(Of File)
            Get
                Dim list As New List(Of File)
                For Each name As String In Directory.GetFiles(_path)
                    list.Add(New File(name))
                Next
                Return list
            End Get
        End Property
    End Class

    Public Class File
        Private ReadOnly _path As String

        Friend Sub New(ByVal filePath As String)
            _path = filePath
        End Sub

        ' The name without its folder.
        Public ReadOnly Property Name As String
            Get
                Return System.IO.Path.GetFileName(_path)
            End Get
        End Property
    End Class

End Namespace
