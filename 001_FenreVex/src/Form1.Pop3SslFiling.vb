Imports System.IO
Imports System.Security.Permissions
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports OleDb
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports OpenPop.Pop3
Imports OpenPop.Mime
Imports OpenPop.Common
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Files one POP3 message into the assessee document register. The subject selects one branch:
    ''' intimation 143, intimation 245, ITR-V acknowledgement, submission confirmation, ITR-V
    ''' receipt, rectification 154, or any subject naming a PAN. Each branch reads a masked PAN, an
    ''' AY and a receipt date from the mail, matches the PAN against dtAssessee, inserts one row for
    ''' each new mail and saves the first attachment under DBPath. Rows and files both carry the
    ''' receipt date, so a rerun over the same mailbox finds them and skips the mail.
    ''' </summary>
    Private Sub CheckIntimationAndAcknowledgementPop3SSL(ByVal msg As OpenPop.Mime.Message)

        ' Every runtime error below jumps to err_Handler and ends processing of this message. That
        ' covers a missing subject word, a substring past the end of a string, a date that will
        ' not parse and a missing output file.
        On Error GoTo err_Handler
        Dim AssessName As String

        Dim PAN As String
        ' It is held as Object so that the Others branch can call Substring on it and pass it to
        ' InStr through late binding. The other branches go through ToString first.
        Dim MailBody As Object
        Dim DateOfBirth As String
        Dim Body As String
        Dim TextIndex As Integer
        Dim AckNo As String
        Dim ReceiptDate As String
        Dim MailSubject As String
        Dim AY As String
        Dim AssesseeNoNew As Long
        ' It is created empty here, so its CommandText stays blank until a branch builds an
        ' insert. err_Handler relies on that to tell whether a row may already have been written
        ' for this mail.
        Dim cmdAssessee As New OleDb.OleDbCommand
        Dim cmdAssesseeSearch As OleDb.OleDbCommand
        Dim readerAssesseeSearch As OleDb.OleDbDataReader
        Dim PDFFilePath As String
        Dim ReturnDate As String
        Dim ITRVFileName As String


        Dim Parts() As String
        Dim DOBDDMMMYYYY As String
        Dim PANNumber As String
        Dim OwnerPassword As String
        Dim UserPassword As String


        ' This empty string is passed unchanged as the owner password to the AddPassword calls
        ' that do not clear it again. Each protected file therefore differs only in the user
        ' password built from PAN and birth date.
        OwnerPassword = ""

        Dim PlainTextPart As OpenPop.Mime.MessagePart
        Dim SubjectWords() As String


        ' The plain-text body is read before any subject test, so every message passes through
        ' these two calls whatever its kind. The 143, 245, confirmation and Others branches parse
        ' this text, while the ITR-V, receipt and rectification branches assign
        ' msg.MessagePart.Body instead.
        PlainTextPart = msg.FindFirstPlainTextVersion()
        Body = PlainTextPart.GetBodyAsText

        ' Only mail sent strictly after the date in mskSearchDate is filed; mail sent at that
        ' moment or before it leaves the method with no row. CDate raises an error, and control
        ' goes to err_Handler, when the box does not hold a date.
        If msg.Headers.DateSent > CDate(mskSearchDate.Text) Then


            ' Branch order matters. A subject with the txtIntimation prefix is taken here when it
            ' contains "143", and by the next branch only when it contains "245" instead, so a
            ' subject holding both numbers is filed as a 143 intimation. The prefix test compares
            ' as many leading characters as the trimmed template has. It runs twice, once with
            ' "FW:" and once with "FWD:" removed from the uppercased subject.
            If (Microsoft.VisualBasic.Left(msg.Headers.Subject.ToUpper.Replace("FW:", "").Trim, txtIntimation.Text.Trim.Length) = txtIntimation.Text.Trim.ToUpper Or _
              Microsoft.VisualBasic.Left(msg.Headers.Subject.ToUpper.Replace("FWD:", "").Trim, txtIntimation.Text.Trim.Length) = txtIntimation.Text.Trim.ToUpper) And msg.Headers.Subject.Contains("143") = True Then
                ' Forward prefixes and bulk or spam tags are removed only in the spellings listed,
                ' because String.Replace is case-sensitive. A "fwd:" in lower case stays in
                ' MailSubject and shifts the word positions read below.
                MailSubject = msg.Headers.Subject.ToString.Replace("FW:", "").Trim
                MailSubject = MailSubject.Replace("Fw:", "").Trim
                MailSubject = MailSubject.Replace("Fwd:", "").Trim
                MailSubject = MailSubject.Replace("FWD:", "").Trim
                MailSubject = MailSubject.Replace("[Bulk]", "").Trim
                MailSubject = MailSubject.Replace("[BULK]", "").Trim
                MailSubject = MailSubject.Replace("[Spam]", "").Trim
                MailSubject = MailSubject.Replace("[SPAM]", "").Trim


                'retrival of PAN
                SubjectWords = Split(MailSubject, " ")
                ' The split is on single spaces, so two adjacent spaces leave an empty entry and
                ' move the PAN off index 5; a missing sixth word raises an error. For a sixth word
                ' "ABCXXXXX4F", the five X's become one wildcard, giving "ABC%4F".
                PAN = Replace(SubjectWords(5).ToUpper, "XXXXX", "%")
                ' AY is the first four of the last seven characters of the cleaned subject, so a
                ' subject ending in "ABCD-EF" gives "ABCD". The value always has four characters,
                ' or Substring raises an error when the subject is shorter.
                AY = Microsoft.VisualBasic.Right(MailSubject, 7).Substring(0, 4)

                MailBody = Body
                DOBDDMMMYYYY = MailBody.ToString.Substring(5, 6)
                ' The receipt date is kept as text in day-month-year order with dashes. The same
                ' string goes into the duplicate search, the inserted row and the dated file
                ' names, where a slash would split the path.
                ReceiptDate = CDate(msg.Headers.DateSent).ToString("dd-MM-yyyy")

                ' Only the first three and the last two visible PAN characters are matched. For
                ' "ABC%4F", Substring(0, 3) is "ABC" and Substring(4, 2) is "4F", so the filter
                ' reads "PAN Like 'ABC%' And PAN Like '%4F'" and may return several master rows.
                If dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'").Length > 0 Then
                    ' The For bound is evaluated once, but each field read below repeats the same
                    ' Select. Index i assumes that every repeated Select returns the rows in the
                    ' same order, so dtAssessee must not change while the loop runs.
                    For i As Integer = 0 To (dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'").Length - 1)

                        ' Val turns the master AssesseeNo into a number, and a non-numeric value
                        ' becomes 0. The number is later written straight into the insert text and
                        ' the file names.
                        AssesseeNoNew = Val(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("AssesseeNo"))
                        PANNumber = CStr(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("PAN"))
                        ' IIf evaluates both of its arguments, so the row is selected twice more.
                        ' A DBNull birth date becomes the empty string, which the next line treats
                        ' as a reason to skip this candidate.
                        DateOfBirth = CStr(IIf(IsDBNull(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("Date_of_Birth")), "", dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("Date_of_Birth")))
                        AssessName = CStr(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("Assessee_Name"))
                        ' Candidates without a birth date are skipped before anything is written,
                        ' so they get no row and no file. When every match lacks one, the mail is
                        ' not filed at all, and the unknown-PAN path in the Else part is not used
                        ' either.
                        If DateOfBirth = "" Then Continue For

                        ' The AY clause is added only when AY is not empty. The AY parameter added
                        ' further down follows the same test, because the number of placeholders
                        ' must equal the number of parameters.
                        If AY <> "" Then

                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType = ? And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType = ?"
                        End If

                        ' A new search command is built for each candidate, because PANNumber
                        ' changes with every pass.
                        cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                        ' OleDb binds "?" placeholders by position and ignores the names given
                        ' here. The AddWithValue calls must therefore stay in the order the SQL
                        ' uses: PAN, receipt date, mail type, AY.
                        cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        ' For this branch, the mail type stored and searched for is the first 21
                        ' characters of the cleaned subject, so it follows the wording of the
                        ' mail. A subject shorter than 21 characters raises an error here.
                        cmdAssesseeSearch.Parameters.AddWithValue("@MailType", MailSubject.Substring(0, 21).ToString)
                        If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                        readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                        ' HasRows is False only when no row exists with this PAN, receipt date,
                        ' mail type and AY. That is the guard against filing the same mail twice
                        ' on a rerun. When a row exists, the candidate is left alone and the loop
                        ' moves on.
                        If readerAssesseeSearch.HasRows = False Then

                            ' AssesseeNoNew is a Long, so it is written into the SQL as a plain
                            ' number, and -1 in the unknown-PAN path. The remaining values are
                            ' bound in placeholder order, with Remark fixed to an empty string
                            ' between MailSubject and AY.
                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY) Values (" & _
                                     AssesseeNoNew.ToString & ",?,?,?,?,?,'',?)"
                            cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                            cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                            cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                            cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                            cmdAssessee.Parameters.AddWithValue("@MailType", MailSubject.Substring(0, 21).ToString)
                            cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                            cmdAssessee.Parameters.AddWithValue("@AY", AY)
                            ' The row is written before any file work. If a file step then raises
                            ' an error, err_Handler finds cmdAssessee.CommandText set and passes
                            ' this mail's keys to TakeBackDocumentRow. A candidate that ends
                            ' without a usable protected file keeps its row, and the loop goes on
                            ' to the next candidate.
                            cmdAssessee.ExecuteNonQuery()

                            PDFFilePath = ""

                            ' Without an attachment, the row alone records the mail and the loop
                            ' continues. Every matching candidate that has a birth date then gets
                            ' its own row, because Exit For is reached only after a protected file
                            ' has been produced.
                            If msg.FindAllAttachments.Count > 0 Then
                                ' The folder levels are created one by one: Document Manager, then
                                ' Intimation, then AY-<AY>. DBPath is used as a plain prefix, so
                                ' it must end with a path separator.
                                If Not Directory.Exists(DBPath & "Document Manager") Then
                                    Directory.CreateDirectory(DBPath & "Document Manager")
                                End If
                                If Not Directory.Exists(DBPath & "Document Manager\Intimation") Then
                                    Directory.CreateDirectory(DBPath & "Document Manager\Intimation")
                                End If
                                If Not Directory.Exists(DBPath & "Document Manager\Intimation\AY-" & AY) Then
                                    Directory.CreateDirectory(DBPath & "Document Manager\Intimation\AY-" & AY)
                                End If
                                ' Two names are built. PDFFilePath ends in the AY and holds the
                                ' plain attachment as a working copy. PDFFilePathTemp ends in the
                                ' receipt date and is the protected file that counts as filed. For
                                ' AssesseeNo 12 and AY "ABCD", the first name ends in
                                ' "12-Intimation-<PAN>-ABCD.pdf".
                                PDFFilePath = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Intimation-" & PANNumber & "-" & AY & ".pdf"
                                Dim PDFFilePathTemp As String = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Intimation-" & PANNumber & "-" & ReceiptDate & ".pdf"
                                ' Dir returns an empty string when nothing matches. This block
                                ' therefore runs only while the dated file is absent, and an
                                ' existing protected file for this assessee and receipt date is
                                ' not rebuilt.
                                If Dir(PDFFilePathTemp, FileAttribute.Normal) = "" Then
                                    ' EndsWith is case-sensitive, so an attachment whose name ends
                                    ' in ".PDF" matches none of the three extensions. The
                                    ' candidate then gets a row but no file.
                                    If msg.FindAllAttachments.Item(0).FileName.EndsWith(".pdf") = True Then
                                        ' File.Create truncates any earlier working copy with this
                                        ' AY-based name. A second mail of the same kind and AY for
                                        ' this assessee therefore overwrites it before the new
                                        ' protected copy is made.
                                        Dim PDFFileStream As FileStream = File.Create(PDFFilePath)
                                        msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                        PDFFileStream.Close()
                                        ' IsDate decides whether a password can be built. When it
                                        ' fails, AddPassword is skipped and the dated file does
                                        ' not exist, so FileInfo.Length below raises an error and
                                        ' control goes to err_Handler with the new row's keys.
                                        If IsDate(DateOfBirth) Then
                                            UserPassword = ""
                                            OwnerPassword = ""
                                            ' The user password is the PAN in lower case followed
                                            ' by the birth date as eight digits: day, month,
                                            ' four-digit year. For the PAN "ABCDE1234F", the
                                            ' password starts with "abcde1234f" and ends with
                                            ' those eight digits.
                                            UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                            ' The plain working copy is the source and the dated
                                            ' path is the destination. The length check that
                                            ' follows treats a non-empty file at the dated path as
                                            ' success.
                                            TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                        End If
                                        ' A protected file with content ends the search over
                                        ' matching assessees. Later candidates for the same masked
                                        ' PAN then get neither a row nor a file from this mail.
                                        Dim MyFile As New FileInfo(PDFFilePathTemp)
                                        If MyFile.Length > 0 Then
                                            ' Exit For skips the close at the bottom of the loop,
                                            ' so the reader is closed and the command released
                                            ' here first.
                                            readerAssesseeSearch.Close()
                                            cmdAssesseeSearch = Nothing
                                            Exit For


                                        Else
                                            ' A zero-length result is deleted, and the loop goes
                                            ' on to the next candidate, whose row is then inserted
                                            ' in turn.
                                            File.Delete(PDFFilePathTemp)
                                        End If

                                    ElseIf msg.FindAllAttachments.Item(0).FileName.EndsWith(".zip") = True Then
                                        ' A zip attachment is first written into the AY folder
                                        ' under its own name, cut by AttachmentFileName to the
                                        ' last path part, and is unpacked from there.
                                        Dim PDFFileStream As FileStream = File.OpenWrite(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg))
                                        msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                        PDFFileStream.Close()
                                        ' PDFFilePath is passed to UnZip. Once UnZip returns, the
                                        ' value left in PDFFilePath is joined after the AY folder
                                        ' on the next line, and that file is the source for
                                        ' AddPassword.
                                        ZIP.UnZip(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg), DBPath & "Document Manager\Intimation\AY-" & AY & "\", PDFFilePath)

                                        PDFFilePath = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & PDFFilePath
                                        If IsDate(DateOfBirth) Then
                                            UserPassword = ""
                                            UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                        End If
                                        ' The saved archive is deleted whether or not the
                                        ' protection step produced anything. Only the extracted
                                        ' PDF and the dated output stay in the folder.
                                        File.Delete(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg))
                                        Dim MyFile As New FileInfo(PDFFilePathTemp)
                                        If MyFile.Length > 0 Then
                                            readerAssesseeSearch.Close()
                                            cmdAssesseeSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(PDFFilePathTemp)
                                        End If
                                    ElseIf msg.FindAllAttachments.Item(0).FileName.EndsWith(".dat") = True Then
                                        ' A .dat attachment is handled like a zip: it is saved
                                        ' with ".dat" replaced by ".zip" in its name, unpacked,
                                        ' and that renamed archive is deleted afterwards. Replace
                                        ' changes every ".dat" in the name, not only the ending.
                                        Dim PDFFileStream As FileStream = File.OpenWrite(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg).Replace(".dat", ".zip"))
                                        msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                        PDFFileStream.Close()
                                        ZIP.UnZip(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg).Replace(".dat", ".zip"), DBPath & "Document Manager\Intimation\AY-" & AY & "\", PDFFilePath)

                                        PDFFilePath = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & PDFFilePath
                                        If IsDate(DateOfBirth) Then
                                            UserPassword = ""
                                            UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                        End If
                                        File.Delete(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg).Replace(".dat", ".zip"))
                                        Dim MyFile As New FileInfo(PDFFilePathTemp)
                                        If MyFile.Length > 0 Then
                                            readerAssesseeSearch.Close()
                                            cmdAssesseeSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(PDFFilePathTemp)
                                        End If
                                    End If
                                End If
                            End If

                        End If
                        ' This is the normal end of one candidate: the reader opened for it is
                        ' closed before the next pass opens a new one.
                        readerAssesseeSearch.Close()
                        cmdAssesseeSearch = Nothing
                    Next

                Else
                    ' No master row matched the masked PAN. The mail is filed under AssesseeNo -1
                    ' with the fixed placeholder name and no birth date, so no password step is
                    ' run.
                    AssesseeNoNew = -1
                    ' The masked sixth subject word, passed through ToFileNamePart, becomes both
                    ' the PAN column value and the PAN part of the file name. Later searches for
                    ' this mail use the same text.
                    PANNumber = ToFileNamePart(SubjectWords(5))
                    DateOfBirth = ""
                    AssessName = "Unknown - Not Present In Master"
                    If AY <> "" Then

                        strSql = "Select * From [Assessee Document Manager] Where " & _
                                 " PAN =? And ReceiptDate =? And MailType = ? And AY =?"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where " & _
                                 " PAN =? And ReceiptDate =? And MailType = ?"
                    End If


                    cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                    cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                    cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                    cmdAssesseeSearch.Parameters.AddWithValue("@MailType", MailSubject.Substring(0, 21).ToString)
                    If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                    readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                    If readerAssesseeSearch.HasRows = False Then

                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY) Values (" & _
                                 AssesseeNoNew.ToString & ",?,?,?,?,?,'',?)"
                        cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                        cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                        cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        cmdAssessee.Parameters.AddWithValue("@MailType", MailSubject.Substring(0, 21).ToString)
                        cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                        cmdAssessee.Parameters.AddWithValue("@AY", AY)
                        cmdAssessee.ExecuteNonQuery()

                        PDFFilePath = ""

                        If msg.FindAllAttachments.Count > 0 Then
                            If Not Directory.Exists(DBPath & "Document Manager") Then
                                Directory.CreateDirectory(DBPath & "Document Manager")
                            End If
                            If Not Directory.Exists(DBPath & "Document Manager\Intimation") Then
                                Directory.CreateDirectory(DBPath & "Document Manager\Intimation")
                            End If
                            If Not Directory.Exists(DBPath & "Document Manager\Intimation\AY-" & AY) Then
                                Directory.CreateDirectory(DBPath & "Document Manager\Intimation\AY-" & AY)
                            End If
                            ' Only the receipt-dated name is used here. For the unknown assessee
                            ' it reads "-1-Intimation-<PAN part>-dd-MM-yyyy.pdf".
                            PDFFilePath = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Intimation-" & PANNumber & "-" & ReceiptDate & ".pdf"
                            If Dir(PDFFilePath, FileAttribute.Normal) = "" Then
                                ' The attachment is saved as it arrived, whatever its extension,
                                ' under a .pdf name and without a password. File.OpenWrite does
                                ' not truncate; the Dir test above confirms the file is new.
                                Dim PDFFileStream As FileStream = File.OpenWrite(PDFFilePath)
                                msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                PDFFileStream.Close()
                            End If
                        End If

                    End If

                    ' The reader is closed on both outcomes of the HasRows test.
                    readerAssesseeSearch.Close()
                    cmdAssesseeSearch = Nothing

                End If

            ElseIf (Microsoft.VisualBasic.Left(msg.Headers.Subject.ToUpper.Replace("FW:", "").Trim, txtIntimation.Text.Trim.Length) = txtIntimation.Text.Trim.ToUpper Or _
             Microsoft.VisualBasic.Left(msg.Headers.Subject.ToUpper.Replace("FWD:", "").Trim, txtIntimation.Text.Trim.Length) = txtIntimation.Text.Trim.ToUpper) And msg.Headers.Subject.Contains("245") = True Then
                ' Control reaches here only when the subject has the intimation prefix and
                ' contains "245" but not "143". Unlike the 143 branch, PAN and AY come from the
                ' body text, and the mail type stored is the literal 'Intimation U/S 245'.
                MailSubject = msg.Headers.Subject.ToString.Replace("FW:", "").Trim
                MailSubject = MailSubject.Replace("Fw:", "").Trim
                MailSubject = MailSubject.Replace("Fwd:", "").Trim
                MailSubject = MailSubject.Replace("FWD:", "").Trim
                MailSubject = MailSubject.Replace("[Bulk]", "").Trim
                MailSubject = MailSubject.Replace("[BULK]", "").Trim
                MailSubject = MailSubject.Replace("[Spam]", "").Trim
                MailSubject = MailSubject.Replace("[SPAM]", "").Trim


                MailBody = Body
                ' The masked PAN is found at the first lower-case "xxxxx" in the body, because
                ' IndexOf is case-sensitive. An upper-case mask gives -1, and the Substring below
                ' then raises an error.
                TextIndex = MailBody.ToString.IndexOf("xxxxx")

                ' Ten characters starting three before the mask give the whole masked PAN. For
                ' "ABCxxxxx4F" the result is "ABC%4F", the same shape the 143 branch builds.
                PAN = Replace(MailBody.ToString.Substring(TextIndex - 3, 10), "xxxxx", "%")


                TextIndex = MailBody.ToString.IndexOf("Year")
                ' Adding five skips "Year" and one separator character, and then four characters
                ' are taken: "Year ABCD-EF" gives "ABCD". The first "Year" anywhere in the body is
                ' used.
                AY = MailBody.ToString.Substring(TextIndex + 5, 4)
                DOBDDMMMYYYY = MailBody.ToString.Substring(5, 6)
                ReceiptDate = CDate(msg.Headers.DateSent).ToString("dd-MM-yyyy")

                ' The filter has the same shape as in the 143 branch: the first three and the last
                ' two visible characters.
                If dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'").Length > 0 Then
                    For i As Integer = 0 To (dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'").Length - 1)

                        AssesseeNoNew = Val(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("AssesseeNo"))
                        PANNumber = CStr(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("PAN"))
                        DateOfBirth = CStr(IIf(IsDBNull(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("Date_of_Birth")), "", dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("Date_of_Birth")))
                        AssessName = CStr(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("Assessee_Name"))
                        If DateOfBirth = "" Then Continue For

                        If AY <> "" Then

                            ' The mail type is a literal here, so only the PAN, the receipt date
                            ' and, when present, the AY are bound. The search and the insert use
                            ' the same literal, so a rerun finds the row written here.
                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType = 'Intimation U/S 245' And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType = 'Intimation U/S 245'"
                        End If

                        cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                        cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                        readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                        If readerAssesseeSearch.HasRows = False Then

                            ' Mail type and Remark are literals in the Values list. Five
                            ' placeholders remain, bound in the order PAN, name, receipt date,
                            ' subject, AY.
                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY) Values (" & _
                                     AssesseeNoNew.ToString & ",?,?,?,'Intimation U/S 245',?,'',?)"
                            cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                            cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                            cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                            cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                            cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                            cmdAssessee.Parameters.AddWithValue("@AY", AY)
                            cmdAssessee.ExecuteNonQuery()

                            PDFFilePath = ""

                            If msg.FindAllAttachments.Count > 0 Then
                                If Not Directory.Exists(DBPath & "Document Manager") Then
                                    Directory.CreateDirectory(DBPath & "Document Manager")
                                End If
                                If Not Directory.Exists(DBPath & "Document Manager\Intimation") Then
                                    Directory.CreateDirectory(DBPath & "Document Manager\Intimation")
                                End If
                                If Not Directory.Exists(DBPath & "Document Manager\Intimation\AY-" & AY) Then
                                    Directory.CreateDirectory(DBPath & "Document Manager\Intimation\AY-" & AY)
                                End If
                                ' The file names carry "-Intimation245-", so 143 and 245
                                ' intimations for the same assessee, AY and receipt date do not
                                ' share a file.
                                PDFFilePath = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Intimation245-" & PANNumber & "-" & AY & ".pdf"
                                Dim PDFFilePathTemp As String = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Intimation245-" & PANNumber & "-" & ReceiptDate & ".pdf"
                                If Dir(PDFFilePathTemp, FileAttribute.Normal) = "" Then
                                    If msg.FindAllAttachments.Item(0).FileName.EndsWith(".pdf") = True Then
                                        Dim PDFFileStream As FileStream = File.Create(PDFFilePath)
                                        msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                        PDFFileStream.Close()
                                        If IsDate(DateOfBirth) Then
                                            UserPassword = ""
                                            OwnerPassword = ""
                                            UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                        End If
                                        Dim MyFile As New FileInfo(PDFFilePathTemp)
                                        If MyFile.Length > 0 Then
                                            readerAssesseeSearch.Close()
                                            cmdAssesseeSearch = Nothing
                                            Exit For

                                        Else
                                            File.Delete(PDFFilePathTemp)
                                        End If

                                    ElseIf msg.FindAllAttachments.Item(0).FileName.EndsWith(".zip") = True Then
                                        Dim PDFFileStream As FileStream = File.OpenWrite(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg))
                                        msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                        PDFFileStream.Close()
                                        ZIP.UnZip(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg), DBPath & "Document Manager\Intimation\AY-" & AY & "\", PDFFilePath)

                                        PDFFilePath = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & PDFFilePath
                                        If IsDate(DateOfBirth) Then
                                            UserPassword = ""
                                            UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                        End If
                                        File.Delete(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg))
                                        Dim MyFile As New FileInfo(PDFFilePathTemp)
                                        If MyFile.Length > 0 Then
                                            readerAssesseeSearch.Close()
                                            cmdAssesseeSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(PDFFilePathTemp)
                                        End If
                                    ElseIf msg.FindAllAttachments.Item(0).FileName.EndsWith(".dat") = True Then
                                        Dim PDFFileStream As FileStream = File.OpenWrite(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg).Replace(".dat", ".zip"))
                                        msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                        PDFFileStream.Close()
                                        ZIP.UnZip(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg).Replace(".dat", ".zip"), DBPath & "Document Manager\Intimation\AY-" & AY & "\", PDFFilePath)

                                        PDFFilePath = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & PDFFilePath
                                        If IsDate(DateOfBirth) Then
                                            UserPassword = ""
                                            UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                        End If
                                        File.Delete(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg).Replace(".dat", ".zip"))
                                        Dim MyFile As New FileInfo(PDFFilePathTemp)
                                        If MyFile.Length > 0 Then
                                            readerAssesseeSearch.Close()
                                            cmdAssesseeSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(PDFFilePathTemp)
                                        End If
                                    End If
                                End If
                            End If

                        End If
                        readerAssesseeSearch.Close()
                        cmdAssesseeSearch = Nothing
                    Next

                Else
                    ' The PAN value used here is the already wildcarded form, such as "ABC%4F",
                    ' passed through ToFileNamePart. The 143 branch passes the raw subject word
                    ' instead.
                    AssesseeNoNew = -1
                    PANNumber = ToFileNamePart(PAN)
                    DateOfBirth = ""
                    AssessName = "Unknown - Not Present In Master"
                    If AY <> "" Then

                        strSql = "Select * From [Assessee Document Manager] Where " & _
                                 " PAN =? And ReceiptDate =? And MailType = 'Intimation U/S 245' And AY =?"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where " & _
                                 " PAN =? And ReceiptDate =? And MailType = 'Intimation U/S 245'"
                    End If


                    cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                    cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                    cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                    If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                    readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                    If readerAssesseeSearch.HasRows = False Then

                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY) Values (" & _
                                 AssesseeNoNew.ToString & ",?,?,?,'Intimation U/S 245',?,'',?)"
                        cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                        cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                        cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                        cmdAssessee.Parameters.AddWithValue("@AY", AY)
                        cmdAssessee.ExecuteNonQuery()

                        PDFFilePath = ""

                        If msg.FindAllAttachments.Count > 0 Then
                            If Not Directory.Exists(DBPath & "Document Manager") Then
                                Directory.CreateDirectory(DBPath & "Document Manager")
                            End If
                            If Not Directory.Exists(DBPath & "Document Manager\Intimation") Then
                                Directory.CreateDirectory(DBPath & "Document Manager\Intimation")
                            End If
                            If Not Directory.Exists(DBPath & "Document Manager\Intimation\AY-" & AY) Then
                                Directory.CreateDirectory(DBPath & "Document Manager\Intimation\AY-" & AY)
                            End If
                            ' Unknown-assessee 245 files go into the same Intimation\AY folder,
                            ' told apart by the -1 prefix and the "-Intimation245-" part.
                            PDFFilePath = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Intimation245-" & PANNumber & "-" & ReceiptDate & ".pdf"
                            If Dir(PDFFilePath, FileAttribute.Normal) = "" Then
                                Dim PDFFileStream As FileStream = File.OpenWrite(PDFFilePath)
                                msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                PDFFileStream.Close()
                            End If
                        End If

                    End If

                    readerAssesseeSearch.Close()
                    cmdAssesseeSearch = Nothing

                End If
            ElseIf Microsoft.VisualBasic.Left(msg.Headers.Subject.ToUpper.Replace("FW:", "").Trim, 43).ToUpper = Microsoft.VisualBasic.Left(txtITRV.Text.Trim, 43).ToUpper() Or _
            Microsoft.VisualBasic.Left(msg.Headers.Subject.ToUpper.Replace("FWD:", "").Trim, 43).ToUpper = Microsoft.VisualBasic.Left(txtITRV.Text.Trim, 43).ToUpper() Then
                ' ITR-V acknowledgements are recognised by the first 43 characters of the
                ' uppercased subject, with "FW:" or "FWD:" removed, matching the first 43
                ' characters of txtITRV. No extra word is required, as it is in the intimation
                ' branches.
                MailSubject = msg.Headers.Subject.ToString.Replace("FW:", "").Trim
                MailSubject = MailSubject.Replace("Fw:", "").Trim
                MailSubject = MailSubject.Replace("Fwd:", "").Trim
                MailSubject = MailSubject.Replace("FWD:", "").Trim
                MailSubject = MailSubject.Replace("[Bulk]", "").Trim
                MailSubject = MailSubject.Replace("[BULK]", "").Trim
                MailSubject = MailSubject.Replace("[Spam]", "").Trim
                MailSubject = MailSubject.Replace("[SPAM]", "").Trim


                ' Words are counted on single spaces of the cleaned subject: word 9 is the
                ' acknowledgement number and word 12 is the masked PAN. Any extra space or
                ' leftover tag shifts both.
                Parts = Split(MailSubject, " ")
                AckNo = Parts(9)
                ' The last six characters of the acknowledgement number are read as ddmmyy and
                ' rebuilt as "dd/mm/20yy", with the century added as a literal. The result is
                ' stored as text in the ReturnDate column.
                ReturnDate = Microsoft.VisualBasic.Right(AckNo, 6)
                ReturnDate = ReturnDate.Substring(0, 2) & "/" & ReturnDate.Substring(2, 2) & "/" & "20" & ReturnDate.Substring(4, 2)

                ' Every "XXX" and then every remaining "X" becomes "%": "ABCXXXXX4F" turns into
                ' "ABC%XX4F" and then into "ABC%%%4F". An X among the visible characters becomes a
                ' wildcard as well.
                PAN = Replace(Replace(Parts(12).ToUpper, "XXX", "%"), "X", "%")

                ' The AY is the first four of the last nine characters of the subject, so a
                ' subject ending in "ABCD-EFGH" gives "ABCD".
                AY = Microsoft.VisualBasic.Right(MailSubject, 9).Substring(0, 4)


                MailBody = msg.MessagePart.Body
                ReceiptDate = CDate(msg.Headers.DateSent).ToString("dd-MM-yyyy")

                ' MaskedPanFilter builds the select expression from the wildcarded PAN. As in the
                ' other branches, the expression is rebuilt and Select is re-run for every field
                ' read inside the loop.
                If dtAssessee.Select(MaskedPanFilter(PAN)).Length > 0 Then
                    For i As Short = 0 To (dtAssessee.Select(MaskedPanFilter(PAN)).Length - 1)

                        AssesseeNoNew = Val(dtAssessee.Select(MaskedPanFilter(PAN))(i).Item("AssesseeNo"))
                        PANNumber = CStr(dtAssessee.Select(MaskedPanFilter(PAN))(i).Item("PAN"))
                        DateOfBirth = CStr(IIf(IsDBNull(dtAssessee.Select(MaskedPanFilter(PAN))(i).Item("Date_of_Birth")), "", dtAssessee.Select(MaskedPanFilter(PAN))(i).Item("Date_of_Birth")))
                        AssessName = CStr(dtAssessee.Select(MaskedPanFilter(PAN))(i).Item("Assessee_Name"))
                        If DateOfBirth = "" Then Continue For

                        If AY <> "" Then

                            ' Here the acknowledgement number is part of the duplicate test, so
                            ' two acknowledgements for the same PAN on the same receipt date are
                            ' filed as separate rows.
                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)' And AckNo =? And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)' And AckNo =?"
                        End If
                        cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                        cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        cmdAssesseeSearch.Parameters.AddWithValue("@AckNo", AckNo)
                        If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                        readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                        If readerAssesseeSearch.HasRows = False Then

                            ' The ITR-V row also stores AckNo and ReturnDate. The last three
                            ' placeholders are bound as AY, AckNo and ReturnDate, in that order.
                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & _
                                     AssesseeNoNew.ToString & ",?,?,?,'ITR-V (e-Return Ack)',?,'',?,?,?)"
                            cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                            cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                            cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                            cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                            cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                            cmdAssessee.Parameters.AddWithValue("@AY", AY)
                            cmdAssessee.Parameters.AddWithValue("@AckNo", AckNo)
                            cmdAssessee.Parameters.AddWithValue("@ReturnDate", ReturnDate)
                            cmdAssessee.ExecuteNonQuery()

                            PDFFilePath = ""

                            If msg.FindAllAttachments.Count > 0 Then
                                ' Acknowledgements are filed under "e-Return Ack\AY-<AY>" directly
                                ' below DBPath, not under Document Manager.
                                If Not Directory.Exists(DBPath & "e-Return Ack") Then
                                    Directory.CreateDirectory(DBPath & "e-Return Ack")
                                End If
                                If Not Directory.Exists(DBPath & "e-Return Ack\AY-" & AY) Then
                                    Directory.CreateDirectory(DBPath & "e-Return Ack\AY-" & AY)
                                End If
                                ' The working-copy name "-Ack-<PAN>.pdf" carries no AY and no
                                ' date. The dated name is the one tested with Dir and kept as the
                                ' filed document.
                                PDFFilePath = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Ack-" & PANNumber & ".pdf"
                                Dim PDFFilePathTemp As String = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Ack-" & PANNumber & "-" & ReceiptDate & ".pdf"
                                If Dir(PDFFilePathTemp, FileAttribute.Normal) = "" Then
                                    ' This branch does not check the attachment's extension. The
                                    ' attachment is always saved under its own name and handed to
                                    ' UnZip as an archive.
                                    Dim PDFFileStream As FileStream = File.OpenWrite(DBPath & "e-Return Ack\AY-" & AY & "\" & AttachmentFileName(msg))
                                    msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                    PDFFileStream.Close()

                                    ' After UnZip, the value in PDFFilePath is joined after the AY
                                    ' folder and protected into the dated file, as in the zip path
                                    ' of the intimation branch.
                                    ZIP.UnZip(DBPath & "e-Return Ack\AY-" & AY & "\" & AttachmentFileName(msg), DBPath & "e-Return Ack\AY-" & AY & "\", PDFFilePath)

                                    PDFFilePath = DBPath & "e-Return Ack\AY-" & AY & "\" & PDFFilePath
                                    If IsDate(DateOfBirth) Then
                                        UserPassword = ""
                                        UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                        TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                    End If
                                    File.Delete(DBPath & "e-Return Ack\AY-" & AY & "\" & AttachmentFileName(msg))
                                    Dim MyFile As New FileInfo(PDFFilePathTemp)
                                    If MyFile.Length > 0 Then
                                        readerAssesseeSearch.Close()
                                        cmdAssesseeSearch = Nothing
                                        Exit For


                                    Else
                                        File.Delete(PDFFilePathTemp)
                                    End If
                                End If


                            End If

                        End If
                        readerAssesseeSearch.Close()
                        cmdAssesseeSearch = Nothing
                    Next

                Else
                    ' For an unknown PAN, word 12 of the subject in its masked form, passed
                    ' through ToFileNamePart, stands in for the PAN.
                    AssesseeNoNew = -1
                    PANNumber = ToFileNamePart(Parts(12))
                    DateOfBirth = ""
                    AssessName = "Unknown - Not Present In Master"
                    ' This search leaves AckNo out although the insert below stores it. A second
                    ' acknowledgement with the same masked PAN, receipt date and AY is therefore
                    ' taken as already filed.
                    If AY <> "" Then

                        strSql = "Select * From [Assessee Document Manager] Where " & _
                                 " PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)' And AY =?"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where " & _
                                 " PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)'"
                    End If


                    cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                    cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                    cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                    If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                    readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                    If readerAssesseeSearch.HasRows = False Then

                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & _
                                 AssesseeNoNew.ToString & ",?,?,?,'ITR-V (e-Return Ack)',?,'',?,?,?)"
                        cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                        cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                        cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                        cmdAssessee.Parameters.AddWithValue("@AY", AY)
                        cmdAssessee.Parameters.AddWithValue("@AckNo", AckNo)
                        cmdAssessee.Parameters.AddWithValue("@ReturnDate", ReturnDate)
                        cmdAssessee.ExecuteNonQuery()

                        PDFFilePath = ""

                        If msg.FindAllAttachments.Count > 0 Then
                            If Not Directory.Exists(DBPath & "e-Return Ack") Then
                                Directory.CreateDirectory(DBPath & "e-Return Ack")
                            End If
                            If Not Directory.Exists(DBPath & "e-Return Ack\AY-" & AY) Then
                                Directory.CreateDirectory(DBPath & "e-Return Ack\AY-" & AY)
                            End If
                            ' With no assessee to protect it for, the attachment is stored
                            ' unopened under a .zip name that carries the receipt date.
                            PDFFilePath = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Ack-" & PANNumber & "-" & ReceiptDate & ".zip"
                            If Dir(PDFFilePath, FileAttribute.Normal) = "" Then
                                Dim PDFFileStream As FileStream = File.OpenWrite(PDFFilePath)
                                msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                PDFFileStream.Close()


                            End If


                        End If

                    End If

                    readerAssesseeSearch.Close()
                    cmdAssesseeSearch = Nothing

                End If
            ElseIf msg.Headers.Subject.ToUpper.Replace("[SPAM]", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper Or _
                   msg.Headers.Subject.ToUpper.Replace("[Spam]", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper Or _
                   msg.Headers.Subject.ToUpper.Replace("[BULK]", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper Or _
                   msg.Headers.Subject.ToUpper.Replace("[Bulk]", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper Or _
                   msg.Headers.Subject.ToUpper.Replace("FW:", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper Or _
                   msg.Headers.Subject.ToUpper.Replace("FWD:", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper Then

                ' The branch above matches only when the whole subject equals the fixed phrase
                ' after one token is stripped from the uppercased subject, so a subject with other
                ' words around the phrase does not match. The mail is then filed only when it has
                ' an attachment, because that attachment's name supplies the return date and the
                ' PAN.
                If msg.FindAllAttachments.Count > 0 Then
                    ' MailSubject here is only trimmed, not cleaned of tags or prefixes. This is
                    ' the value that goes into the MailSubject column and that err_Handler passes
                    ' to TakeBackDocumentRow.
                    MailSubject = msg.Headers.Subject.Trim
                    ITRVFileName = msg.FindAllAttachments.Item(0).FileName

                    ' The attachment name is split on underscores: part 0 starts with the return
                    ' date as eight digits in ddmmyyyy order, and part 2 is the masked PAN. A name
                    ' with fewer than three parts raises an error.
                    Parts = Split(ITRVFileName, "_")
                    ' This mail gives no acknowledgement number, so AckNo is an empty string in
                    ' both the duplicate search and the inserted row.
                    AckNo = ""
                    ReturnDate = Microsoft.VisualBasic.Left(Parts(0), 8)
                    ' "ddmmyyyy" becomes "dd/mm/yyyy". Unlike the ITR-V branch, no century is
                    ' added, because the year already has four digits.
                    ReturnDate = ReturnDate.Substring(0, 2) & "/" & ReturnDate.Substring(2, 2) & "/" & ReturnDate.Substring(4, 4)


                    PAN = Replace(Replace(Parts(2).ToUpper, "XXX", "%"), "X", "%")

                    'retrival of AY
                    MailBody = Body
                    ' The AY is the four characters that start five before the first "has been" in
                    ' the body, so "ABCD has been" gives "ABCD". Without that phrase, IndexOf
                    ' returns -1 and Substring raises an error.
                    AY = MailBody.ToString.Substring(MailBody.ToString.IndexOf("has been") - 5, 4)

                    ReceiptDate = CDate(msg.Headers.DateSent).ToString("dd-MM-yyyy")

                    If dtAssessee.Select(MaskedPanFilter(PAN)).Length > 0 Then
                        For i As Short = 0 To (dtAssessee.Select(MaskedPanFilter(PAN)).Length - 1)

                            AssesseeNoNew = Val(dtAssessee.Select(MaskedPanFilter(PAN))(i).Item("AssesseeNo"))
                            PANNumber = CStr(dtAssessee.Select(MaskedPanFilter(PAN))(i).Item("PAN"))
                            DateOfBirth = CStr(IIf(IsDBNull(dtAssessee.Select(MaskedPanFilter(PAN))(i).Item("Date_of_Birth")), "", dtAssessee.Select(MaskedPanFilter(PAN))(i).Item("Date_of_Birth")))
                            AssessName = CStr(dtAssessee.Select(MaskedPanFilter(PAN))(i).Item("Assessee_Name"))
                            If DateOfBirth = "" Then Continue For

                            If AY <> "" Then

                                ' This is the same mail type as in the ITR-V branch, so
                                ' confirmations and acknowledgements share the type 'ITR-V
                                ' (e-Return Ack)' in both the search and the row.
                                strSql = "Select * From [Assessee Document Manager] Where " & _
                                         " PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)' And AckNo =? And AY  =?"
                            Else
                                strSql = "Select * From [Assessee Document Manager] Where " & _
                                         " PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)' And AckNo =?"
                            End If

                            cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                            cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                            cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                            cmdAssesseeSearch.Parameters.AddWithValue("@AckNo", AckNo)
                            If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                            readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                            If readerAssesseeSearch.HasRows = False Then


                                strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & _
                                         AssesseeNoNew.ToString & ",?,?,?,'ITR-V (e-Return Ack)',?,'',?,?,?)"
                                cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                                cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                                cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                                cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                                cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                                cmdAssessee.Parameters.AddWithValue("@AY", AY)
                                cmdAssessee.Parameters.AddWithValue("@AckNo", AckNo)
                                cmdAssessee.Parameters.AddWithValue("@ReturnDate", ReturnDate)
                                cmdAssessee.ExecuteNonQuery()
                                PDFFilePath = ""
                                If msg.FindAllAttachments.Count > 0 Then
                                    If Not Directory.Exists(DBPath & "e-Return Ack") Then
                                        Directory.CreateDirectory(DBPath & "e-Return Ack")
                                    End If
                                    If Not Directory.Exists(DBPath & "e-Return Ack\AY-" & AY) Then
                                        Directory.CreateDirectory(DBPath & "e-Return Ack\AY-" & AY)
                                    End If
                                    PDFFilePath = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Ack-" & PANNumber & ".pdf"
                                    Dim PDFFilePathTemp As String = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Ack-" & PANNumber & "-" & ReceiptDate & ".pdf"
                                    If Dir(PDFFilePathTemp, FileAttribute.Normal) = "" Then
                                        ' A zip attachment is unpacked and protected, and a PDF
                                        ' attachment goes through the ElseIf below. Any other
                                        ' extension leaves the row without a file, and the loop
                                        ' moves on.
                                        If msg.FindAllAttachments.Item(0).FileName.EndsWith(".zip") Then

                                            Dim PDFFileStream As FileStream = File.OpenWrite(DBPath & "e-Return Ack\AY-" & AY & "\" & AttachmentFileName(msg))
                                            msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                            PDFFileStream.Close()

                                            ZIP.UnZip(DBPath & "e-Return Ack\AY-" & AY & "\" & AttachmentFileName(msg), DBPath & "e-Return Ack\AY-" & AY & "\", PDFFilePath)

                                            PDFFilePath = DBPath & "e-Return Ack\AY-" & AY & "\" & PDFFilePath
                                            If IsDate(DateOfBirth) Then
                                                UserPassword = ""
                                                UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                            End If
                                            File.Delete(DBPath & "e-Return Ack\AY-" & AY & "\" & AttachmentFileName(msg))
                                            Dim MyFile As New FileInfo(PDFFilePathTemp)
                                            If MyFile.Length > 0 Then
                                                readerAssesseeSearch.Close()
                                                cmdAssesseeSearch = Nothing
                                                Exit For


                                            Else
                                                File.Delete(PDFFilePathTemp)
                                            End If
                                        ElseIf msg.FindAllAttachments.Item(0).FileName.EndsWith(".pdf") Then
                                            ' The PDF is saved with File.Create under the AY-free
                                            ' name "-Ack-<PAN>.pdf", which truncates any earlier
                                            ' copy, before protection.
                                            Dim PDFFileStream As FileStream = File.Create(PDFFilePath)

                                            msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                            PDFFileStream.Close()
                                            ' This empty loop repeats until Dir reports the file
                                            ' just written. It has no pause between checks.
                                            Do

                                            Loop While Dir(PDFFilePath, FileAttribute.Normal) = ""
                                            If IsDate(DateOfBirth) Then
                                                OwnerPassword = ""
                                                UserPassword = ""
                                                UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                            End If
                                            Dim MyFile As New FileInfo(PDFFilePathTemp)
                                            If MyFile.Length > 0 Then
                                                readerAssesseeSearch.Close()
                                                cmdAssesseeSearch = Nothing
                                                Exit For


                                            Else
                                                File.Delete(PDFFilePathTemp)
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            readerAssesseeSearch.Close()
                            cmdAssesseeSearch = Nothing
                        Next

                    Else
                        ' For an unknown PAN, part 2 of the attachment name, passed through
                        ' ToFileNamePart, is used as the PAN.
                        AssesseeNoNew = -1
                        PANNumber = ToFileNamePart(Parts(2))
                        DateOfBirth = ""
                        AssessName = "Unknown - Not Present In Master"
                        If AY <> "" Then

                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)' And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)'"
                        End If


                        cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                        cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                        readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                        If readerAssesseeSearch.HasRows = False Then


                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & _
                                     AssesseeNoNew.ToString & ",?,?,?,'ITR-V (e-Return Ack)',?,'',?,?,?)"
                            cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                            cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                            cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                            cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                            cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                            cmdAssessee.Parameters.AddWithValue("@AY", AY)
                            cmdAssessee.Parameters.AddWithValue("@AckNo", AckNo)
                            cmdAssessee.Parameters.AddWithValue("@ReturnDate", ReturnDate)
                            cmdAssessee.ExecuteNonQuery()
                            PDFFilePath = ""
                            If msg.FindAllAttachments.Count > 0 Then
                                If Not Directory.Exists(DBPath & "e-Return Ack") Then
                                    Directory.CreateDirectory(DBPath & "e-Return Ack")
                                End If
                                If Not Directory.Exists(DBPath & "e-Return Ack\AY-" & AY) Then
                                    Directory.CreateDirectory(DBPath & "e-Return Ack\AY-" & AY)
                                End If
                                ' The attachment is kept unopened under a .zip name with the
                                ' receipt date, whatever its own extension.
                                PDFFilePath = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Ack-" & PANNumber & "-" & ReceiptDate & ".zip"
                                If Dir(PDFFilePath, FileAttribute.Normal) = "" Then
                                    Dim PDFFileStream As FileStream = File.OpenWrite(PDFFilePath)

                                    msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                    PDFFileStream.Close()

                                End If
                            End If
                        End If
                        readerAssesseeSearch.Close()
                        cmdAssesseeSearch = Nothing

                    End If

                End If

            ElseIf (Microsoft.VisualBasic.Left(msg.Headers.Subject.ToUpper.Replace("FW:", "").Trim, txtITRVReceipt.Text.Trim.Length) = txtITRVReceipt.Text.Trim.ToUpper Or _
            Microsoft.VisualBasic.Left(msg.Headers.Subject.ToUpper.Replace("FWD:", "").Trim, txtITRVReceipt.Text.Trim.Length) = txtITRVReceipt.Text.Trim.ToUpper) And _
             msg.Headers.Subject.Contains("Receipt") = True Then
                ' This branch is tried before the rectification branch, which tests the same
                ' txtITRVReceipt prefix. Only subjects that also contain "Receipt", matched
                ' case-sensitively, are filed here as 'E-Receipt of ITR-V'.
                MailSubject = msg.Headers.Subject.ToString.Replace("FW:", "").Trim
                MailSubject = MailSubject.Replace("Fw:", "").Trim
                MailSubject = MailSubject.Replace("Fwd:", "").Trim
                MailSubject = MailSubject.Replace("FWD:", "").Trim
                MailSubject = MailSubject.Replace("[Bulk]", "").Trim
                MailSubject = MailSubject.Replace("[BULK]", "").Trim
                MailSubject = MailSubject.Replace("[Spam]", "").Trim
                MailSubject = MailSubject.Replace("[SPAM]", "").Trim
                'retrival of PAN
                SubjectWords = Split(MailSubject, " ")
                ' Word 5 holds the masked PAN, as in the 143 branch, and AY is the first four
                ' characters of word 7. A subject with fewer than eight words raises an error.
                PAN = Replace(SubjectWords(5).ToUpper, "XXXXX", "%")
                AY = SubjectWords(7).Substring(0, 4)
                MailBody = msg.MessagePart.Body
                ReceiptDate = CDate(msg.Headers.DateSent).ToString("dd-MM-yyyy")

                If dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'").Length > 0 Then
                    For i As Short = 0 To (dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'").Length - 1)

                        AssesseeNoNew = Val(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("AssesseeNo"))
                        PANNumber = CStr(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("PAN"))
                        DateOfBirth = CStr(IIf(IsDBNull(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("Date_of_Birth")), "", dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("Date_of_Birth")))
                        AssessName = CStr(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & PAN.Substring(4, 2) & "'")(i).Item("Assessee_Name"))
                        If DateOfBirth = "" Then Continue For

                        If AY <> "" Then

                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType = 'E-Receipt of ITR-V' And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType = 'E-Receipt of ITR-V'"
                        End If

                        cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                        cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                        readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                        If readerAssesseeSearch.HasRows = False Then

                            ' Receipt rows store AckNo and ReturnDate as empty literals, so five
                            ' placeholders remain, with AY bound last.
                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & _
                                     AssesseeNoNew.ToString & ",?,?,?,'E-Receipt of ITR-V',?,'',?,'','')"
                            cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                            cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                            cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                            cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                            cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                            cmdAssessee.Parameters.AddWithValue("@AY", AY)
                            cmdAssessee.ExecuteNonQuery()

                            PDFFilePath = ""

                            If msg.FindAllAttachments.Count > 0 Then
                                If Not Directory.Exists(DBPath & "e-Return Ack") Then
                                    Directory.CreateDirectory(DBPath & "e-Return Ack")
                                End If
                                If Not Directory.Exists(DBPath & "e-Return Ack\AY-" & AY) Then
                                    Directory.CreateDirectory(DBPath & "e-Return Ack\AY-" & AY)
                                End If
                                ' Receipt files go into the e-Return Ack AY folder with
                                ' "-Receipt-" in the name, next to the acknowledgements.
                                PDFFilePath = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Receipt-" & PANNumber & ".pdf"
                                Dim PDFFilePathTemp As String = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Receipt-" & PANNumber & "-" & ReceiptDate & ".pdf"
                                If Dir(PDFFilePathTemp, FileAttribute.Normal) = "" Then
                                    If msg.FindAllAttachments.Item(0).FileName.EndsWith(".pdf") = True Then
                                        Dim PDFFileStream As FileStream = File.Create(PDFFilePath)
                                        msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                        PDFFileStream.Close()
                                        ' This is the same pause-free wait as in the confirmation
                                        ' branch, here on the AY-free receipt working copy.
                                        Do

                                        Loop While Dir(PDFFilePath, FileAttribute.Normal) = ""
                                        If IsDate(DateOfBirth) Then
                                            OwnerPassword = ""
                                            UserPassword = ""
                                            UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                        End If
                                        Dim MyFile As New FileInfo(PDFFilePathTemp)
                                        If MyFile.Length > 0 Then
                                            readerAssesseeSearch.Close()
                                            cmdAssesseeSearch = Nothing
                                            Exit For


                                        Else
                                            File.Delete(PDFFilePathTemp)
                                        End If

                                    ElseIf msg.FindAllAttachments.Item(0).FileName.EndsWith(".zip") = True Then
                                        Dim PDFFileStream As FileStream = File.OpenWrite(DBPath & "e-Return Ack\AY-" & AY & "\" & AttachmentFileName(msg))
                                        msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                        PDFFileStream.Close()
                                        ZIP.UnZip(DBPath & "e-Return Ack\AY-" & AY & "\" & AttachmentFileName(msg), DBPath & "e-Return Ack\AY-" & AY & "\", PDFFilePath)

                                        PDFFilePath = DBPath & "e-Return Ack\AY-" & AY & "\" & PDFFilePath
                                        If IsDate(DateOfBirth) Then
                                            UserPassword = ""
                                            UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                        End If
                                        File.Delete(DBPath & "e-Return Ack\AY-" & AY & "\" & AttachmentFileName(msg))
                                        Dim MyFile As New FileInfo(PDFFilePathTemp)
                                        If MyFile.Length > 0 Then
                                            readerAssesseeSearch.Close()
                                            cmdAssesseeSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(PDFFilePathTemp)
                                        End If
                                    ElseIf msg.FindAllAttachments.Item(0).FileName.EndsWith(".dat") = True Then
                                        Dim PDFFileStream As FileStream = File.OpenWrite(DBPath & "e-Return Ack\AY-" & AY & "\" & AttachmentFileName(msg).Replace(".dat", ".zip"))
                                        msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                        PDFFileStream.Close()
                                        ZIP.UnZip(DBPath & "e-Return Ack\AY-" & AY & "\" & AttachmentFileName(msg).Replace(".dat", ".zip"), DBPath & "e-Return Ack\AY-" & AY & "\", PDFFilePath)

                                        PDFFilePath = DBPath & "e-Return Ack\AY-" & AY & "\" & PDFFilePath
                                        If IsDate(DateOfBirth) Then
                                            UserPassword = ""
                                            UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                        End If
                                        File.Delete(DBPath & "e-Return Ack\AY-" & AY & "\" & AttachmentFileName(msg).Replace(".dat", ".zip"))
                                        Dim MyFile As New FileInfo(PDFFilePathTemp)
                                        If MyFile.Length > 0 Then
                                            readerAssesseeSearch.Close()
                                            cmdAssesseeSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(PDFFilePathTemp)
                                        End If
                                    End If
                                End If
                            End If

                        End If
                        readerAssesseeSearch.Close()
                        cmdAssesseeSearch = Nothing
                    Next

                Else
                    ' For an unknown PAN on a receipt, the masked word 5 passed through
                    ' ToFileNamePart is the PAN. The attachment is saved under the dated .pdf name
                    ' without a password.
                    AssesseeNoNew = -1
                    PANNumber = ToFileNamePart(SubjectWords(5))
                    DateOfBirth = ""
                    AssessName = "Unknown - Not Present In Master"
                    If AY <> "" Then

                        strSql = "Select * From [Assessee Document Manager] Where " & _
                                 " PAN =? And ReceiptDate =? And MailType = 'E-Receipt of ITR-V' And AY =?"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where " & _
                                 " PAN =? And ReceiptDate =? And MailType = 'E-Receipt of ITR-V' "
                    End If


                    cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                    cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                    cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                    If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                    readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                    If readerAssesseeSearch.HasRows = False Then

                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & _
                                 AssesseeNoNew.ToString & ",?,?,?,'E-Receipt of ITR-V',?,'',?,'','')"
                        cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                        cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                        cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                        cmdAssessee.Parameters.AddWithValue("@AY", AY)
                        cmdAssessee.ExecuteNonQuery()

                        PDFFilePath = ""

                        If msg.FindAllAttachments.Count > 0 Then
                            If Not Directory.Exists(DBPath & "e-Return Ack") Then
                                Directory.CreateDirectory(DBPath & "e-Return Ack")
                            End If
                            If Not Directory.Exists(DBPath & "e-Return Ack\AY-" & AY) Then
                                Directory.CreateDirectory(DBPath & "e-Return Ack\AY-" & AY)
                            End If
                            ' The dated name doubles as the file saved, so the Dir test below is
                            ' also the on-disk duplicate test.
                            PDFFilePath = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Receipt-" & PANNumber & "-" & ReceiptDate & ".pdf"
                            If Dir(PDFFilePath, FileAttribute.Normal) = "" Then
                                Dim PDFFileStream As FileStream = File.OpenWrite(PDFFilePath)
                                msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                PDFFileStream.Close()
                            End If
                        End If

                    End If

                    readerAssesseeSearch.Close()
                    cmdAssesseeSearch = Nothing

                End If
            ElseIf Microsoft.VisualBasic.Left(msg.Headers.Subject.ToUpper.Replace("FW:", "").Trim, txtITRVReceipt.Text.Trim.Length) = txtITRVReceipt.Text.Trim.ToUpper Or _
          Microsoft.VisualBasic.Left(msg.Headers.Subject.ToUpper.Replace("FWD:", "").Trim, txtITRVReceipt.Text.Trim.Length) = txtITRVReceipt.Text.Trim.ToUpper Then

                'retrival of subject and sender detail
                MailSubject = msg.Headers.Subject.ToString.Replace("FW:", "").Trim
                ' Any remaining subject with the txtITRVReceipt prefix lands here and is filed as
                ' 'Rectification Order u/s 154'. The masked PAN is located in the subject, three
                ' characters before the first lower-case "xxxxx". When the mask is absent,
                ' TextIndex becomes -4 and the Substring below raises an error.
                MailSubject = MailSubject.Replace("Fw:", "").Trim
                MailSubject = MailSubject.Replace("Fwd:", "").Trim
                MailSubject = MailSubject.Replace("FWD:", "").Trim
                MailSubject = MailSubject.Replace("[Bulk]", "").Trim
                MailSubject = MailSubject.Replace("[BULK]", "").Trim
                MailSubject = MailSubject.Replace("[Spam]", "").Trim
                MailSubject = MailSubject.Replace("[SPAM]", "").Trim
                'retrival of PAN


                TextIndex = MailSubject.IndexOf("xxxxx") - 3

                ' Ten characters from three before the mask are uppercased, and the mask then
                ' becomes "%": "ABCxxxxx4F" gives "ABC%4F".
                PAN = Replace(MailSubject.Substring(TextIndex, 10).ToUpper, "XXXXX", "%")
                'retreval of AY
                AY = Microsoft.VisualBasic.Right(MailSubject, 7).Substring(0, 4)


                MailBody = msg.MessagePart.Body
                ReceiptDate = CDate(msg.Headers.DateSent).ToString("dd-MM-yyyy")

                ' The filter is written differently but selects the same rows. For "ABC%4F",
                ' Substring(0, 4) is "ABC%" and Substring(3, 3) is "%4F", so it reads "PAN Like
                ' 'ABC%' And PAN Like '%4F'".
                If dtAssessee.Select("PAN Like '" & PAN.Substring(0, 4) & "' And PAN Like '" & PAN.Substring(3, 3) & "'").Length > 0 Then
                    For i As Short = 0 To (dtAssessee.Select("PAN Like '" & PAN.Substring(0, 4) & "' And PAN Like '" & PAN.Substring(3, 3) & "'").Length - 1)

                        AssesseeNoNew = Val(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 4) & "' And PAN Like '" & PAN.Substring(3, 3) & "'")(i).Item("AssesseeNo"))
                        PANNumber = CStr(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 4) & "' And PAN Like '" & PAN.Substring(3, 3) & "'")(i).Item("PAN"))
                        DateOfBirth = CStr(IIf(IsDBNull(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 4) & "' And PAN Like '" & PAN.Substring(3, 3) & "'")(i).Item("Date_of_Birth")), "", dtAssessee.Select("PAN Like '" & PAN.Substring(0, 4) & "' And PAN Like '" & PAN.Substring(3, 3) & "'")(i).Item("Date_of_Birth")))
                        AssessName = CStr(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 4) & "' And PAN Like '" & PAN.Substring(3, 3) & "'")(i).Item("Assessee_Name"))
                        If DateOfBirth = "" Then Continue For

                        If AY <> "" Then

                            ' The mail type for this branch is the literal 'Rectification Order
                            ' u/s 154', used in both the search and the insert.
                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType = 'Rectification Order u/s 154' And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType = 'Rectification Order u/s 154'"
                        End If

                        cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                        cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                        readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                        If readerAssesseeSearch.HasRows = False Then

                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & _
                                     AssesseeNoNew.ToString & ",?,?,?,'Rectification Order u/s 154',?,'',?,'','')"
                            cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                            cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                            cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                            cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                            cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                            cmdAssessee.Parameters.AddWithValue("@AY", AY)
                            cmdAssessee.ExecuteNonQuery()

                            PDFFilePath = ""

                            If msg.FindAllAttachments.Count > 0 Then
                                If Not Directory.Exists(DBPath & "Document Manager") Then
                                    Directory.CreateDirectory(DBPath & "Document Manager")
                                End If
                                If Not Directory.Exists(DBPath & "Document Manager\Intimation") Then
                                    Directory.CreateDirectory(DBPath & "Document Manager\Intimation")
                                End If
                                If Not Directory.Exists(DBPath & "Document Manager\Intimation\AY-" & AY) Then
                                    Directory.CreateDirectory(DBPath & "Document Manager\Intimation\AY-" & AY)
                                End If
                                ' Rectification files go into Document Manager\Intimation with
                                ' "-Intimation154-" in the name.
                                PDFFilePath = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Intimation154-" & PANNumber & "-" & AY & ".pdf"

                                Dim PDFFilePathTemp As String = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Intimation154-" & PANNumber & "-" & ReceiptDate & ".pdf"
                                If Dir(PDFFilePathTemp, FileAttribute.Normal) = "" Then
                                    If msg.FindAllAttachments.Item(0).FileName.EndsWith(".pdf") = True Then
                                        Dim PDFFileStream As FileStream = File.Create(PDFFilePath)
                                        msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                        PDFFileStream.Close()
                                        Do

                                        Loop While Dir(PDFFilePath, FileAttribute.Normal) = ""
                                        If IsDate(DateOfBirth) Then
                                            OwnerPassword = ""
                                            UserPassword = ""
                                            UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                        End If
                                        Dim MyFile As New FileInfo(PDFFilePathTemp)
                                        If MyFile.Length > 0 Then
                                            readerAssesseeSearch.Close()
                                            cmdAssesseeSearch = Nothing
                                            Exit For


                                        Else
                                            File.Delete(PDFFilePathTemp)
                                        End If

                                    ElseIf msg.FindAllAttachments.Item(0).FileName.EndsWith(".zip") = True Then
                                        Dim PDFFileStream As FileStream = File.OpenWrite(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg))
                                        msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                        PDFFileStream.Close()
                                        ZIP.UnZip(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg), DBPath & "Document Manager\Intimation\AY-" & AY & "\", PDFFilePath)

                                        PDFFilePath = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & PDFFilePath
                                        If IsDate(DateOfBirth) Then
                                            UserPassword = ""
                                            UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                        End If
                                        File.Delete(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg))
                                        Dim MyFile As New FileInfo(PDFFilePathTemp)
                                        If MyFile.Length > 0 Then
                                            readerAssesseeSearch.Close()
                                            cmdAssesseeSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(PDFFilePathTemp)
                                        End If
                                    ElseIf msg.FindAllAttachments.Item(0).FileName.EndsWith(".dat") = True Then
                                        Dim PDFFileStream As FileStream = File.OpenWrite(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg).Replace(".dat", ".zip"))
                                        msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                        PDFFileStream.Close()
                                        ZIP.UnZip(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg).Replace(".dat", ".zip"), DBPath & "Document Manager\Intimation\AY-" & AY & "\", PDFFilePath)

                                        PDFFilePath = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & PDFFilePath
                                        If IsDate(DateOfBirth) Then
                                            UserPassword = ""
                                            UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                        End If
                                        File.Delete(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AttachmentFileName(msg).Replace(".dat", ".zip"))
                                        Dim MyFile As New FileInfo(PDFFilePathTemp)
                                        If MyFile.Length > 0 Then
                                            readerAssesseeSearch.Close()
                                            cmdAssesseeSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(PDFFilePathTemp)
                                        End If
                                    End If
                                End If
                            End If

                        End If
                        readerAssesseeSearch.Close()
                        cmdAssesseeSearch = Nothing
                    Next

                Else
                    ' TextIndex still points three characters before the mask. The ten raw
                    ' characters of the subject, uppercased and passed through ToFileNamePart,
                    ' therefore serve as the PAN.
                    AssesseeNoNew = -1
                    PANNumber = ToFileNamePart(MailSubject.Substring(TextIndex, 10).ToUpper)
                    DateOfBirth = ""
                    AssessName = "Unknown - Not Present In Master"
                    If AY <> "" Then

                        strSql = "Select * From [Assessee Document Manager] Where " & _
                                 " PAN =? And ReceiptDate =? And MailType = 'Rectification Order u/s 154' And AY =?"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where " & _
                                 " PAN =? And ReceiptDate =? And MailType = 'Rectification Order u/s 154' "
                    End If


                    cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                    cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                    cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                    If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                    readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                    If readerAssesseeSearch.HasRows = False Then

                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & _
                                 AssesseeNoNew.ToString & ",?,?,?,'Rectification Order u/s 154',?,'',?,'','')"
                        cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                        cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                        cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                        cmdAssessee.Parameters.AddWithValue("@AY", AY)
                        cmdAssessee.ExecuteNonQuery()

                        PDFFilePath = ""

                        If msg.FindAllAttachments.Count > 0 Then
                            If Not Directory.Exists(DBPath & "Document Manager") Then
                                Directory.CreateDirectory(DBPath & "Document Manager")
                            End If
                            If Not Directory.Exists(DBPath & "Document Manager\Intimation") Then
                                Directory.CreateDirectory(DBPath & "Document Manager\Intimation")
                            End If
                            If Not Directory.Exists(DBPath & "Document Manager\Intimation\AY-" & AY) Then
                                Directory.CreateDirectory(DBPath & "Document Manager\Intimation\AY-" & AY)
                            End If
                            PDFFilePath = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Intimation154-" & PANNumber & "-" & AY & ".pdf"
                            Dim PDFFilePathTemp As String = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Intimation154-" & PANNumber & "-" & ReceiptDate & ".pdf"
                            If Dir(PDFFilePathTemp, FileAttribute.Normal) = "" Then
                                ' Unlike the other unknown-PAN paths, the attachment is written
                                ' straight to the dated name that Dir tested, and the AY-named
                                ' path built above is not written.
                                Dim PDFFileStream As FileStream = File.OpenWrite(PDFFilePathTemp)
                                msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                PDFFileStream.Close()
                            End If
                        End If

                    End If

                    readerAssesseeSearch.Close()
                    cmdAssesseeSearch = Nothing

                End If
            ElseIf InStr(msg.Headers.Subject.ToUpper.Replace("FW:", "").Trim, "PAN") <> 0 Then
                ' This is the last branch: any subject whose uppercased form, with "FW:" removed,
                ' still contains "PAN" is filed with the mail type 'Others', so every earlier
                ' branch takes precedence. The PAN is read from the eleven characters that follow
                ' "PAN" in the cleaned subject, trimmed: "PAN ABCXXXXX4F" gives "ABC%4F".
                MailSubject = msg.Headers.Subject.ToString.Replace("FW:", "").Trim
                MailSubject = MailSubject.Replace("Fw:", "").Trim


                MailSubject = MailSubject.Replace("FWD:", "").Trim
                MailSubject = MailSubject.Replace("Fwd:", "").Trim
                MailSubject = MailSubject.Replace("[Bulk]", "").Trim
                MailSubject = MailSubject.Replace("[BULK]", "").Trim
                MailSubject = MailSubject.Replace("[Spam]", "").Trim
                MailSubject = MailSubject.Replace("[SPAM]", "").Trim
                'retrival of PAN
                PAN = Replace(MailSubject.Substring(InStr(MailSubject, "PAN") + 2, 11).Trim.ToUpper, "XXXXX", "%")


                'retreval of AY
                MailBody = Body
                ' InStr is 1-based, so adding 14 lands on the space that ends "Assessment Year ".
                ' Five characters are taken and trimmed, and then colons and dashes are removed:
                ' "Assessment Year ABCD-EF" yields " ABCD" and then "ABCD".
                AY = MailBody.Substring(InStr(MailBody, "Assessment Year ") + 14, 5).Trim
                AY = AY.Replace(":", "")
                AY = AY.Replace("-", "")
                ' When that does not give a number, the same read is tried after the first "Year
                ' ", where adding 3 again lands on the trailing space.
                If Not IsNumeric(AY) Then
                    AY = MailBody.Substring(InStr(MailBody, "Year ") + 3, 5).Trim
                    AY = AY.Replace(":", "")
                    AY = AY.Replace("-", "")


                End If
                ' When both reads fail, AY becomes the literal "Unkonwn", and the files then go to
                ' the AY-Unkonwn folder. IsNumeric of an empty string is False, so from here on AY
                ' is never empty.
                If Not IsNumeric(AY) Then
                    AY = "Unkonwn"

                End If


                ReceiptDate = CDate(msg.Headers.DateSent).ToString("dd-MM-yyyy")

                ' The filter uses the first three and the last two characters of PAN. For
                ' "ABC%4F", Right(PAN, 2) is "4F", the same as Substring(4, 2) in the other
                ' branches.
                If dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & Microsoft.VisualBasic.Right(PAN, 2) & "'").Length > 0 Then
                    For i As Integer = 0 To (dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & Microsoft.VisualBasic.Right(PAN, 2) & "'").Length - 1)

                        AssesseeNoNew = Val(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & Microsoft.VisualBasic.Right(PAN, 2) & "'")(i).Item("AssesseeNo"))
                        PANNumber = CStr(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & Microsoft.VisualBasic.Right(PAN, 2) & "'")(i).Item("PAN"))
                        DateOfBirth = CStr(IIf(IsDBNull(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & Microsoft.VisualBasic.Right(PAN, 2) & "'")(i).Item("Date_of_Birth")), "", dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & Microsoft.VisualBasic.Right(PAN, 2) & "'")(i).Item("Date_of_Birth")))
                        AssessName = CStr(dtAssessee.Select("PAN Like '" & PAN.Substring(0, 3) & "%' And PAN Like '%" & Microsoft.VisualBasic.Right(PAN, 2) & "'")(i).Item("Assessee_Name"))
                        If DateOfBirth = "" Then Continue For

                        If AY <> "" Then

                            ' The mail type 'Others' is a literal in both the search and the
                            ' insert.
                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType ='Others' And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where " & _
                                     " PAN =? And ReceiptDate =? And MailType ='Others'"
                        End If

                        cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                        cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                        readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                        If readerAssesseeSearch.HasRows = False Then

                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & _
                                     AssesseeNoNew.ToString & ",?,?,?,'Others',?,'',?,'','')"
                            cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                            cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                            cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                            cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                            cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                            cmdAssessee.Parameters.AddWithValue("@AY", AY)
                            cmdAssessee.ExecuteNonQuery()

                            PDFFilePath = ""

                            If msg.FindAllAttachments.Count > 0 Then
                                If Not Directory.Exists(DBPath & "Document Manager") Then
                                    Directory.CreateDirectory(DBPath & "Document Manager")
                                End If
                                If Not Directory.Exists(DBPath & "Document Manager\Others") Then
                                    Directory.CreateDirectory(DBPath & "Document Manager\Others")
                                End If
                                If Not Directory.Exists(DBPath & "Document Manager\Others\AY-" & AY) Then
                                    Directory.CreateDirectory(DBPath & "Document Manager\Others\AY-" & AY)
                                End If
                                ' Others go into Document Manager\Others\AY-<AY> under names that
                                ' contain "-Others-".
                                PDFFilePath = DBPath & "Document Manager\Others\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Others-" & PANNumber & ".pdf"
                                Dim PDFFilePathTemp As String = DBPath & "Document Manager\Others\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Others-" & PANNumber & "-" & ReceiptDate & ".pdf"
                                If Dir(PDFFilePathTemp, FileAttribute.Normal) = "" Then
                                    ' There is no extension check here. The first attachment is
                                    ' saved as a PDF working copy and handed to AddPassword
                                    ' whatever its type.
                                    Dim PDFFileStream As FileStream = File.Create(PDFFilePath)
                                    msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                    PDFFileStream.Close()
                                    If IsDate(DateOfBirth) Then
                                        UserPassword = ""
                                        UserPassword = LCase(PANNumber) & CDate(DateOfBirth).ToString("ddMMyyyy")
                                        TPPDF.AddPassword(PDFFilePath, PDFFilePathTemp, UserPassword, OwnerPassword)
                                    End If
                                    Dim MyFile As New FileInfo(PDFFilePathTemp)
                                    If MyFile.Length > 0 Then
                                        readerAssesseeSearch.Close()
                                        cmdAssesseeSearch = Nothing
                                        Exit For


                                    Else
                                        File.Delete(PDFFilePathTemp)
                                    End If

                                End If

                            End If

                        End If
                        readerAssesseeSearch.Close()
                        cmdAssesseeSearch = Nothing
                    Next

                Else
                    AssesseeNoNew = -1
                    ' The eleven characters after "PAN", trimmed but not wildcarded and passed
                    ' through ToFileNamePart, serve as the PAN for the unknown assessee.
                    PANNumber = ToFileNamePart(MailSubject.Substring(InStr(MailSubject, "PAN") + 2, 11).Trim)
                    DateOfBirth = ""
                    AssessName = "Unknown - Not Present In Master"
                    If AY <> "" Then

                        strSql = "Select * From [Assessee Document Manager] Where " & _
                                 " PAN =? And ReceiptDate =? And MailType ='Others' And AY =?"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where " & _
                                 " PAN =? And ReceiptDate =? And MailType ='Others'"
                    End If


                    cmdAssesseeSearch = New OleDb.OleDbCommand(strSql, cnAssessee)
                    cmdAssesseeSearch.Parameters.AddWithValue("@PAN", PANNumber)
                    cmdAssesseeSearch.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                    If AY <> "" Then cmdAssesseeSearch.Parameters.AddWithValue("@AY", AY)
                    readerAssesseeSearch = cmdAssesseeSearch.ExecuteReader
                    If readerAssesseeSearch.HasRows = False Then

                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & _
                                 AssesseeNoNew.ToString & ",?,?,?,'Others',?,'',?,'','')"
                        cmdAssessee = New OleDb.OleDbCommand(strSql, cnAssessee)
                        cmdAssessee.Parameters.AddWithValue("@PAN", PANNumber)
                        cmdAssessee.Parameters.AddWithValue("@Assessee_Name", AssessName)
                        cmdAssessee.Parameters.AddWithValue("@ReceiptDate", ReceiptDate)
                        cmdAssessee.Parameters.AddWithValue("@MailSubject", MailSubject.ToString)
                        cmdAssessee.Parameters.AddWithValue("@AY", AY)
                        cmdAssessee.ExecuteNonQuery()

                        PDFFilePath = ""

                        If msg.FindAllAttachments.Count > 0 Then
                            If Not Directory.Exists(DBPath & "Document Manager") Then
                                Directory.CreateDirectory(DBPath & "Document Manager")
                            End If
                            If Not Directory.Exists(DBPath & "Document Manager\Others") Then
                                Directory.CreateDirectory(DBPath & "Document Manager\Others")
                            End If
                            If Not Directory.Exists(DBPath & "Document Manager\Others\AY-" & AY) Then
                                Directory.CreateDirectory(DBPath & "Document Manager\Others\AY-" & AY)
                            End If
                            ' The attachment is saved under the dated name without a password, as
                            ' in the other unknown-PAN paths.
                            PDFFilePath = DBPath & "Document Manager\Others\AY-" & AY & "\" & AssesseeNoNew.ToString & "-Others-" & PANNumber & "-" & ReceiptDate & ".pdf"
                            If Dir(PDFFilePath, FileAttribute.Normal) = "" Then
                                Dim PDFFileStream As FileStream = File.OpenWrite(PDFFilePath)
                                msg.FindAllAttachments.Item(0).Save(PDFFileStream)
                                PDFFileStream.Close()

                            End If

                        End If

                    End If

                    readerAssesseeSearch.Close()
                    cmdAssesseeSearch = Nothing

                End If
            End If
        End If
        ' Exit Sub keeps normal completion from falling into err_Handler.
        Exit Sub
err_Handler:
        ' The mail is not filed: a manual run says why, the search is closed and a row already
        ' inserted for this mail is taken back, so that a later run files the mail again.
        If blnManualRun = True Then MsgBox(Err.Description)
        ' The IsNothing test covers errors raised before the first search command was run.
        If Not IsNothing(readerAssesseeSearch) Then readerAssesseeSearch.Close()
        ' CommandText is non-empty only after some branch has built an insert. TakeBackDocumentRow
        ' receives the PAN, receipt date, subject and AY as they stood when the error struck,
        ' which inside a loop are the current candidate's.
        If cmdAssessee.CommandText <> "" Then TakeBackDocumentRow(PANNumber, ReceiptDate, MailSubject, AY)
    End Sub

    ''' <summary>
    ''' Returns only the last part of the first attachment's file name, so folder parts in that name
    ''' are dropped before it is joined to an AY folder. Every caller uses attachment 0, the same
    ''' attachment the branches save.
    ''' </summary>
    Private Shared Function AttachmentFileName(ByVal msg As OpenPop.Mime.Message) As String
        Return System.IO.Path.GetFileName(msg.FindAllAttachments.Item(0).FileName)
    End Function

End Class
