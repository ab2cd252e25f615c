' Extracts and builds zip archives using the java.io and java.util.zip stream classes. UnZip reads
' entries one by one, checks each name with IsInsideLocation before writing anything, then creates
' folders or copies file bytes in buffered chunks. DoZip writes each listed file as one entry of a
' new archive. Both wrap any failure in a new Exception that keeps only the message.
Option Explicit
Imports java.io
Imports java.util
Imports java.util.zip
Public Class ZIP
    Public Shared Function UnZip(ByVal strZipFileName As String, ByVal strLocation As String, ByRef strOutFileName As String) As Boolean
        Try
            Dim blnRet As Boolean
            Dim fin As FileInputStream = New FileInputStream(strZipFileName)
            Dim zin As ZipInputStream = New ZipInputStream(fin)
            Dim ze As ZipEntry
            blnRet = True
            Dim buffer(1024) As SByte
            Do
                ze = zin.getNextEntry
                If ze Is Nothing Then Exit Do
                ' A rejected name closes both streams before throwing, and the throw reaches the
                ' Catch below, which rethrows it with the same message.
                If Not IsInsideLocation(strLocation, ze.getName) Then
                    zin.close()
                    fin.close()
                    Throw New Exception("Invalid entry name in archive: " & ze.getName)
                End If
                If ze.isDirectory Then
                    ' strLocation is joined directly to the entry name, so it must already end
                    ' with a separator.
                    If Not My.Computer.FileSystem.DirectoryExists(strLocation & ze.getName) Then
                        My.Computer.FileSystem.CreateDirectory(strLocation & ze.getName)
                    End If
                Else
                    Dim fOut As FileOutputStream = New FileOutputStream(strLocation.Replace("\", "/") & ze.getName)   'Replaced \ to / (It is to support root directory folders in MAC OSX)
                    ' Overwritten for each file entry, so it ends up holding the last file's name,
                    ' or stays unchanged if the archive has only folders.
                    strOutFileName = ze.getName
                    Dim length As Integer
                    Do
                        length = zin.read(buffer)
                        ' read returns -1 at the end of the current entry, not the whole archive.
                        If length < 0 Then Exit Do
                        fOut.write(buffer, 0, length)
                    Loop
                    fOut.close()
                End If
            Loop
            zin.close()
            fin.close()
            Return blnRet

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    Private Shared Function IsInsideLocation(ByVal strLocation As String, ByVal strEntryName As String) As Boolean
        ' An empty location is treated as the current folder, "./".
        Dim strBaseInput As String = If(String.IsNullOrEmpty(strLocation), "." & System.IO.Path.DirectorySeparatorChar, strLocation)
        Dim strBase As String = System.IO.Path.GetFullPath(strBaseInput)
        Dim strTarget As String = System.IO.Path.GetFullPath(strBaseInput & strEntryName)
        ' Example: location "C:\out\" with entry "../x.txt" resolves to "C:\x.txt", which lacks
        ' the prefix, so the entry is rejected.
        Return strTarget.StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function DoZip(ByVal strFileNames() As String, ByVal strZipFileName As String) As Boolean
        Try
            Dim blnRet As Boolean = False

            Dim fOut As java.io.FileOutputStream = New java.io.FileOutputStream(strZipFileName)
            Dim zOut As java.util.zip.ZipOutputStream = New java.util.zip.ZipOutputStream(fOut)

            For Each strFileName As String In strFileNames
                Dim fin As FileInputStream = New FileInputStream(strFileName)

                ' Substring(3) drops the first three characters, e.g. "C:\data\a.txt" becomes
                ' "data/a.txt".
                Dim ze As ZipEntry = New ZipEntry(strFileName.Substring(3).Replace("\", "/"))   'Replaced \ to / (It is to support root directory folders in MAC OSX)
                zOut.putNextEntry(ze)

                Dim length As Integer
                Dim buffer(1024) As SByte

                Do
                    length = fin.read(buffer)

                    If length < 0 Then Exit Do

                    zOut.write(buffer, 0, length)
                Loop

                ' Each entry must be closed before the next putNextEntry.
                zOut.closeEntry()
                fin.close()
            Next
            zOut.close()
            fOut.close()
            blnRet = True
            Return blnRet
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
