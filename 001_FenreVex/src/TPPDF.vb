Imports System.IO
Imports iTextSharp.text.pdf

Module TPPDF
    ''' <summary>
    ''' Writes strTarget as a copy of strSource that opens only with strUserPassword. An empty
    ''' owner password lets iTextSharp pick a random one.
    ''' </summary>
    Public Sub AddPassword(ByVal strSource As String, ByVal strTarget As String, ByVal strUserPassword As String, ByVal strOwnerPassword As String)
        Dim reader As New PdfReader(strSource)
        Using fs As New FileStream(strTarget, FileMode.Create)
            PdfEncryptor.Encrypt(reader, fs, True, strUserPassword, strOwnerPassword, PdfWriter.AllowPrinting)
        End Using
        reader.Close()
    End Sub
End Module
