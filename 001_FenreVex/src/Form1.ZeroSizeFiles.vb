' Removes empty PDF files from eighteen folders under the DBPath root: three folder groups, each
' split into AY-2008 through AY-2013 subfolders. Each folder gets the same test. It is skipped
' unless it holds a .pdf; otherwise its files are walked through a late-bound
' Scripting.FileSystemObject, and any file whose length is zero and whose name ends in pdf is
' deleted. Folders are handled one after another in the order written. Because the routine reports
' nothing to its caller, a run that stops early looks the same as a full one.
Imports OleDb
Imports System.Net.Mail
Imports InterProcessCommunication
Imports syscrow.MailLibrary
Imports System.Security.Cryptography
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports ImapX
Imports ImapX.Enums
Imports ImapX.Extensions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no arguments and returns nothing; the only input is DBPath. It is joined straight onto
    ''' each relative folder name with no separator added, so it must already end in a backslash:
    ''' "C:\Data\" gives "C:\Data\e-Return Ack\AY-2008".
    ''' </summary>
    Private Sub DeleteZeroSizeFile()
        ' Any error anywhere jumps to err_Handler and ends the whole routine. The folders still
        ' waiting are skipped, so a single locked or unreadable file in an early folder leaves every
        ' later folder unchecked.
        On Error GoTo err_Handler
        ' All three are typed As Object, so every member call below is bound at run time through
        ' COM. This needs Option Strict Off, and it is why the mixed file.Name and file.name
        ' spellings both resolve.
        Dim fso As Object, flder As Object, file As Object
        ' CreateObject needs the Scripting runtime registered on the machine; if it is missing,
        ' the call raises an error and the handler ends the routine before any folder is touched.
        fso = CreateObject("Scripting.FileSystemObject")
        ' Dir returns a match only when at least one .pdf file exists in the folder, so a folder
        ' with no PDFs is never passed to GetFolder or enumerated.
        If Dir(DBPath & "e-Return Ack\AY-2008\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "e-Return Ack\AY-2008")
            ' Every file in the folder is visited, not just PDFs, because the filter is applied
            ' inside the loop.
            For Each file In flder.Files
                ' And does not short-circuit, so FileLen runs for every file even when the name
                ' test fails, and an error reading any file's length also aborts the sweep. The
                ' name test lowercases the last three characters: "Ack.PDF" gives "PDF", then
                ' "pdf", and matches. A name such as "notepdf" with no dot also passes.
                If FileLen(DBPath & "e-Return Ack\AY-2008\" & file.Name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    ' The full path is rebuilt from the folder string and the file's name rather
                    ' than taken from the file object, so it must use the same folder text as the
                    ' GetFolder call above.
                    fso.DeleteFile(DBPath & "e-Return Ack\AY-2008\" & file.Name)
                End If
            Next
        End If

        ' Same pattern as the AY-2008 block, repeated for each remaining folder; any change to the
        ' size test, name test or path handling has to be made in all eighteen copies to keep them
        ' consistent.
        If Dir(DBPath & "e-Return Ack\AY-2009\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "e-Return Ack\AY-2009")
            For Each file In flder.Files
                If FileLen(DBPath & "e-Return Ack\AY-2009\" & file.Name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "e-Return Ack\AY-2009\" & file.Name)
                End If
            Next
        End If

        If Dir(DBPath & "e-Return Ack\AY-2010\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "e-Return Ack\AY-2010")
            For Each file In flder.Files
                If FileLen(DBPath & "e-Return Ack\AY-2010\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "e-Return Ack\AY-2010\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "e-Return Ack\AY-2011\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "e-Return Ack\AY-2011")
            For Each file In flder.Files
                If FileLen(DBPath & "e-Return Ack\AY-2011\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "e-Return Ack\AY-2011\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "e-Return Ack\AY-2012\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "e-Return Ack\AY-2012")
            For Each file In flder.Files
                If FileLen(DBPath & "e-Return Ack\AY-2012\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "e-Return Ack\AY-2012\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "e-Return Ack\AY-2013\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "e-Return Ack\AY-2013")
            For Each file In flder.Files
                If FileLen(DBPath & "e-Return Ack\AY-2013\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "e-Return Ack\AY-2013\" & file.name)
                End If
            Next
        End If

        ' From here the same sweep runs over the Document Manager\Intimation group, AY-2008
        ' through AY-2013.
        If Dir(DBPath & "Document Manager\Intimation\AY-2008\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "Document Manager\Intimation\AY-2008")
            For Each file In flder.Files
                If FileLen(DBPath & "Document Manager\Intimation\AY-2008\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "Document Manager\Intimation\AY-2008\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "Document Manager\Intimation\AY-2009\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "Document Manager\Intimation\AY-2009")
            For Each file In flder.Files
                If FileLen(DBPath & "Document Manager\Intimation\AY-2009\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "Document Manager\Intimation\AY-2009\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "Document Manager\Intimation\AY-2010\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "Document Manager\Intimation\AY-2010")
            For Each file In flder.Files
                If FileLen(DBPath & "Document Manager\Intimation\AY-2010\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "Document Manager\Intimation\AY-2010\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "Document Manager\Intimation\AY-2011\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "Document Manager\Intimation\AY-2011")
            For Each file In flder.Files
                If FileLen(DBPath & "Document Manager\Intimation\AY-2011\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "Document Manager\Intimation\AY-2011\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "Document Manager\Intimation\AY-2012\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "Document Manager\Intimation\AY-2012")
            For Each file In flder.Files
                If FileLen(DBPath & "Document Manager\Intimation\AY-2012\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "Document Manager\Intimation\AY-2012\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "Document Manager\Intimation\AY-2013\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "Document Manager\Intimation\AY-2013")
            For Each file In flder.Files
                If FileLen(DBPath & "Document Manager\Intimation\AY-2013\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "Document Manager\Intimation\AY-2013\" & file.name)
                End If
            Next
        End If

        ' Last group: the Document Manager\Others tree, with the same six year folders in the same
        ' order.
        If Dir(DBPath & "Document Manager\Others\AY-2008\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "Document Manager\Others\AY-2008")
            For Each file In flder.Files
                If FileLen(DBPath & "Document Manager\Others\AY-2008\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "Document Manager\Others\AY-2008\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "Document Manager\Others\AY-2009\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "Document Manager\Others\AY-2009")
            For Each file In flder.Files
                If FileLen(DBPath & "Document Manager\Others\AY-2009\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "Document Manager\Others\AY-2009\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "Document Manager\Others\AY-2010\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "Document Manager\Others\AY-2010")
            For Each file In flder.Files
                If FileLen(DBPath & "Document Manager\Others\AY-2010\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "Document Manager\Others\AY-2010\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "Document Manager\Others\AY-2011\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "Document Manager\Others\AY-2011")
            For Each file In flder.Files
                If FileLen(DBPath & "Document Manager\Others\AY-2011\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "Document Manager\Others\AY-2011\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "Document Manager\Others\AY-2012\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "Document Manager\Others\AY-2012")
            For Each file In flder.Files
                If FileLen(DBPath & "Document Manager\Others\AY-2012\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "Document Manager\Others\AY-2012\" & file.name)
                End If
            Next
        End If

        If Dir(DBPath & "Document Manager\Others\AY-2013\*.pdf") <> "" Then
            flder = fso.GetFolder(DBPath & "Document Manager\Others\AY-2013")
            For Each file In flder.Files
                If FileLen(DBPath & "Document Manager\Others\AY-2013\" & file.name) = 0 And LCase(Microsoft.VisualBasic.Right(file.Name, 3)) = "pdf" Then
                    fso.DeleteFile(DBPath & "Document Manager\Others\AY-2013\" & file.name)
                End If
            Next
        End If
' Normal completion falls through to this label and leaves; the err_Handler code below is reached
' only by the jump set up at the top.
exit_Handler:
        Exit Sub
err_Handler:
        ' Resume clears the pending error and continues at exit_Handler, so the failure is
        ' swallowed: no message, no log, and nothing tells the caller which folder had been
        ' reached.
        Resume exit_Handler
    End Sub


End Class
