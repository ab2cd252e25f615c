Imports OleDb
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.X509Certificates
Imports CDO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Files one fetched mail. The subject picks a document kind. The visible parts of a masked PAN
    ''' find matching rows in dtAssessee. A row is added to [Assessee Document Manager] unless one
    ''' already exists for the same PAN, receipt date and kind, and the attachments are saved under
    ''' DBPath. The branches are tried in order and the first match wins, so a subject that fits two
    ''' kinds is filed under the earlier one. msgBody is passed in separately from msg and supplies
    ''' the body text for the 143, 245, confirmation and PAN branches.
    ''' </summary>
    Private Sub CheckIntimationAndAcknowledgementPop3SSLIMAP(ByVal msg As CDO.Message, ByVal msgBody As String)
        ' Every runtime error jumps to err_Handler and abandons the rest of this mail, so nothing
        ' after the failing statement runs. This includes a Substring or array index that fails on
        ' a subject or body of an unexpected shape.
        On Error GoTo err_Handler
        Dim AssesseeNo As Long
        ' The body text is held as Object, so the branches below reach its string members through
        ' ToString.
        Dim strData As Object
        Dim olAttachmentItem As CDO.IBodyPart
        ' objCmd is created empty here, not left Nothing, because err_Handler reads its
        ' CommandText. The text stays empty until an insert command is assigned, which lets the
        ' handler tell whether an insert was built during this call.
        Dim objCmd As New OleDb.OleDbCommand
        Dim objCmd1 As OleDb.OleDbCommand
        Dim objReader As OleDb.OleDbDataReader
        Dim email_sub As String
        Dim ackNo As String
        Dim AckDate As String
        Dim AY As String
        Dim PAN_No As String
        Dim strDOB As String
        Dim AssesseeName As String
        Dim AckArray() As String
        Dim ReceipDate As String
        Dim IntimationNo As String
        Dim strUserPassword As String
        ' strPassword is reset to an empty string before every TPPDF.AddPassword call below, so
        ' only strUserPassword carries a value into those calls.
        Dim strPassword As String = ""
        Dim FN As String
        Dim IM As String
        Dim FW As String
        Dim FM As String
        Dim strSearchString As String
        Dim PAN_No_Pos As String
        Dim strAttachName As String

        ' Only mail sent strictly after the date typed in mskSearchDate is looked at. CDate raises
        ' on text that is not a date, which sends control to err_Handler before any branch runs.
        If msg.SentOn > CDate(mskSearchDate.Text) Then
            ' The subject is uppercased, stripped of one forward prefix and trimmed. Its first N
            ' characters are then compared with txtIntimation, where N is the length of the
            ' trimmed box text. Both the FW: and FWD: variants are tried because each Replace
            ' removes only its own prefix. Subjects that match and also contain 143 are handled
            ' here. A subject with the same prefix and 245 reaches the next branch only when 143
            ' is absent.
            If (Microsoft.VisualBasic.Left(msg.Subject.ToUpper.Replace("FW:", "").Trim, txtIntimation.Text.Trim.Length) = txtIntimation.Text.Trim.ToUpper Or Microsoft.VisualBasic.Left(msg.Subject.ToUpper.Replace("FWD:", "").Trim, txtIntimation.Text.Trim.Length) = txtIntimation.Text.Trim.ToUpper) And msg.Subject.Contains("143") Then
                ' The cleaned subject is later split into words, cut to 21 characters for MailType
                ' and stored whole as MailSubject. Only the casings listed here are removed, so a
                ' prefix such as fW: survives and shifts the word positions read below.
                email_sub = msg.Subject.ToString.Replace("FW:", "").Trim()
                email_sub = email_sub.Replace("Fw:", "").Trim()
                email_sub = email_sub.Replace("FWD:", "").Trim()
                email_sub = email_sub.Replace("Fwd:", "").Trim()
                email_sub = email_sub.Replace("[Bulk]", "").Trim()
                email_sub = email_sub.Replace("[BULK]", "").Trim()
                email_sub = email_sub.Replace("[Spam]", "").Trim()
                email_sub = email_sub.Replace("[SPAM]", "").Trim()
                ' Words are split on single spaces, so the positions used next assume exactly one
                ' space between words. A double space adds an empty entry and moves the PAN to
                ' another index. A subject of fewer than six words raises on AckArray(5).
                AckArray = Split(email_sub, " ")
                ' The masked PAN is the sixth word. Its run of five X characters becomes one SQL
                ' wildcard, so ABCXXXXX9Z becomes ABC%9Z, keeping the three leading and two
                ' trailing visible characters.
                PAN_No_Pos = Replace(AckArray(5).ToUpper, "XXXXX", "%")
                ' AY is the first four characters of the last seven of the cleaned subject, so a
                ' subject ending in 1234-56 gives 1234. ToFileNamePart is applied because AY
                ' becomes part of folder and file names below.
                AY = ToFileNamePart((Microsoft.VisualBasic.Right(email_sub, 7)).Substring(0, 4))
                strData = msgBody
                ' This takes six characters from index 5 of the body. A body shorter than eleven
                ' characters raises here, and the mail is not filed.
                IntimationNo = strData.ToString.Substring(5, 6)
                ' The send date as dd-MM-yyyy text is both the ReceiptDate value compared and
                ' stored in SQL and the date part of the final file name. Two mails of one kind
                ' for the same PAN on one day therefore map to the same row and the same file.
                ReceipDate = msg.SentOn.ToString("dd-MM-yyyy")
                ' For ABC%9Z, Substring(0,3) is ABC and Substring(4,2) is 9Z, giving PAN Like
                ' 'ABC%' And PAN Like '%9Z' for DataTable.Select. Several assessees can share
                ' those five characters, and each match is processed in turn. A masked PAN shorter
                ' than six characters raises here.
                strSearchString = "PAN Like '" + PAN_No_Pos.Substring(0, 3) + "%' And PAN Like '%" + PAN_No_Pos.Substring(4, 2) + "'"
                Dim dr As DataRow
                ' Select runs once to test for any match and again to drive the loop. When nothing
                ' matches, the mail is still recorded under AssesseeNo -1 in the Else part.
                If dtAssessee.Select(strSearchString).Length > 0 Then
                    For Each dr In dtAssessee.Select(strSearchString)
                        ' Val reads the leading number of AssesseeNo, so a non-numeric value gives
                        ' 0. This number prefixes every file name written for the assessee.
                        AssesseeNo = Val(dr.Item("AssesseeNo"))
                        ' From here on the full PAN from the master replaces the masked one, so
                        ' the row, the file names and the password all use it.
                        PAN_No = dr.Item("PAN")
                        ' A null Date_of_Birth becomes an empty string, and the test below then
                        ' skips that assessee entirely. No row and no file are written for a
                        ' matched assessee without a birth date.
                        strDOB = IIf(IsDBNull(dr.Item("Date_of_Birth")) = True, "", dr.Item("Date_of_Birth"))
                        AssesseeName = dr.Item("Assessee_Name")
                        If strDOB <> "" Then
                            ' When AY comes out empty, the duplicate check drops the AY condition.
                            ' A row for any AY on the same PAN, date and kind then counts as
                            ' already filed.
                            If AY <> "" Then
                                ' MailType here is the first 21 characters of the cleaned subject,
                                ' not a fixed label, so a subject shorter than 21 characters
                                ' raises. Quotes in the values are doubled to keep each literal
                                ' intact. ReceipDate is added as it stands because its dd-MM-yyyy
                                ' form cannot contain a quote.
                                strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = '" & Replace(email_sub.Substring(0, 21).ToString, "'", "''") & "' And AY ='" & Replace(AY, "'", "''") & "'"
                            Else
                                strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = '" & Replace(email_sub.Substring(0, 21).ToString, "'", "''") & "'"
                            End If
                            ' cnAssessee must already be open. Each matched assessee gets its own
                            ' command and reader, and the reader is only used for HasRows.
                            objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                            objReader = objCmd1.ExecuteReader()
                            ' A row is inserted and attachments are saved only when no matching
                            ' row exists. Running the search again over the same mailbox therefore
                            ' neither duplicates rows nor rewrites files.
                            If objReader.HasRows = False Then
                                ' The row is inserted before any file is written. If saving or
                                ' protecting the file then raises, err_Handler relies on this
                                ' order to take the row back.
                                strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','" & Replace(email_sub.Substring(0, 21).ToString, "'", "''") & "','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "' )"
                                objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                                objCmd.ExecuteNonQuery()
                                FN = ""
                                ' Each folder level is checked and created in turn, so the AY
                                ' folder exists before any attachment is saved into it.
                                If System.IO.Directory.Exists(DBPath & "Document Manager") = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "Document Manager")
                                End If
                                If System.IO.Directory.Exists(DBPath & "Document Manager\Intimation") = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Intimation")
                                End If
                                If System.IO.Directory.Exists(DBPath & "Document Manager\Intimation\AY-" & AY) = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Intimation\AY-" & AY)
                                End If
                                ' FN is a staging copy named by AY, and IM is the final file named
                                ' by the send date. For AssesseeNo 17 the final name is
                                ' 17-Intimation-, then the PAN, a dash, the dd-MM-yyyy date and
                                ' .pdf. The staging copy stays in the folder, so the next mail for
                                ' the same assessee and AY overwrites it.
                                FN = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNo.ToString & "-Intimation-" + PAN_No + "-" + AY + ".pdf"
                                IM = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNo.ToString & "-Intimation-" + PAN_No + "-" + ReceipDate + ".pdf"
                                ' Dir returns an empty string when no file matches. An existing
                                ' final file is therefore never overwritten, even when the row was
                                ' just inserted.
                                If Dir(IM) = "" Then
                                    If msg.Attachments.Count > 0 Then
                                        ' Only the first attachment's extension picks the branch.
                                        ' EndsWith is case-sensitive, so a name ending in .PDF
                                        ' matches none of the three branches: nothing is saved,
                                        ' but the row stays.
                                        If msg.Attachments(1).FileName.EndsWith(".pdf") Then
                                            ' Every attachment is written to the same staging
                                            ' path. With several attachments, the last one written
                                            ' is the one that gets protected.
                                            For Each olAttachmentItem In msg.Attachments
                                                olAttachmentItem.SaveToFile(FN)
                                            Next
                                            ' A protected copy at IM is produced only when
                                            ' Date_of_Birth parses as a date. Otherwise IM is
                                            ' never written, and reading the FileInfo length below
                                            ' raises, which reaches err_Handler.
                                            If IsDate(strDOB) = True Then
                                                strUserPassword = ""
                                                strPassword = ""
                                                ' The open password is the PAN in lower case
                                                ' followed by the birth date as eight digits in day,
                                                ' month, year order. For example, the PAN ABCDE1234F
                                                ' gives abcde1234f followed by those eight digits.
                                                strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(FN, IM, strUserPassword, strPassword)
                                            End If
                                            ' A non-empty IM counts as filed: the reader is closed
                                            ' and Exit For leaves the assessee loop, not the
                                            ' finished attachment loop. Further assessees matching
                                            ' the same masked PAN get nothing from this mail. An
                                            ' empty IM is deleted instead, and the loop moves on
                                            ' to the next match.
                                            Dim pdfFileInfo As New FileInfo(IM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(IM)
                                            End If

                                        ElseIf msg.Attachments(1).FileName.EndsWith(".zip") Then
                                            For Each olAttachmentItem In msg.Attachments
                                                ' Archives are saved in the AY folder under their
                                                ' own cleaned names and extracted there.
                                                olAttachmentItem.SaveToFile(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName))
                                                ' After the call, FN is prefixed with the folder, so
                                                ' the code treats FN as holding a bare file name at
                                                ' that point. The prefixed path is the staging PDF
                                                ' that AddPassword reads.
                                                ZIP.UnZip(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName), DBPath & "Document Manager\Intimation\AY-" & AY & "\", FN)
                                                FN = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & FN
                                            Next
                                            If IsDate(strDOB) = True Then
                                                strUserPassword = ""
                                                strPassword = ""
                                                strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(FN, IM, strUserPassword, strPassword)
                                            End If
                                            ' The saved archive copy is removed after protection.
                                            ' The extracted staging PDF stays in the folder.
                                            File.Delete(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName))
                                            Dim pdfFileInfo As New FileInfo(IM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(IM)
                                            End If
                                        ElseIf msg.Attachments(1).FileName.EndsWith(".dat") Then
                                            For Each olAttachmentItem In msg.Attachments
                                                ' A .dat attachment is saved with its extension
                                                ' changed to .zip and then extracted exactly as an
                                                ' archive would be.
                                                olAttachmentItem.SaveToFile(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName).Replace(".dat", ".zip"))
                                                ZIP.UnZip(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName).Replace(".dat", ".zip"), DBPath & "Document Manager\Intimation\AY-" & AY & "\", FN)
                                                FN = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & FN
                                            Next
                                            If IsDate(strDOB) = True Then
                                                strUserPassword = ""
                                                strPassword = ""
                                                strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(FN, IM, strUserPassword, strPassword)
                                            End If
                                            File.Delete(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName).Replace(".dat", ".zip"))
                                            Dim pdfFileInfo As New FileInfo(IM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(IM)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' This is reached whether or not a row was inserted. It closes this
                            ' assessee's reader before the next matched row opens a new one. The
                            ' successful filing path closes the reader earlier and leaves the
                            ' loop, so it skips this.
                            objReader.Close()
                            objCmd1 = Nothing
                        End If
                    Next
                Else
                    ' No assessee matched, so the mail is recorded against AssesseeNo -1 with a
                    ' placeholder name. The PAN is taken exactly as the subject shows it, mask
                    ' characters included, which keeps such mails apart from matched ones in the
                    ' duplicate check.
                    AssesseeNo = -1
                    PAN_No = ToFileNamePart(AckArray(5))
                    strDOB = ""
                    AssesseeName = "Unknown - Not Present In Master"
                    If AY <> "" Then
                        strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = '" & Replace(email_sub.Substring(0, 21).ToString, "'", "''") & "' And AY ='" & Replace(AY, "'", "''") & "'"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = '" & Replace(email_sub.Substring(0, 21).ToString, "'", "''") & "'"
                    End If
                    objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                    objReader = objCmd1.ExecuteReader()
                    If objReader.HasRows = False Then
                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','" & Replace(email_sub.Substring(0, 21).ToString, "'", "''") & "','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "' )"
                        objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                        ' The insert runs before the attachments are saved, so the row exists even
                        ' when saving fails. Cleaning up after such a failure is left to
                        ' err_Handler.
                        objCmd.ExecuteNonQuery()
                        FN = ""
                        If System.IO.Directory.Exists(DBPath & "Document Manager") = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "Document Manager")
                        End If
                        If System.IO.Directory.Exists(DBPath & "Document Manager\Intimation") = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Intimation")
                        End If
                        If System.IO.Directory.Exists(DBPath & "Document Manager\Intimation\AY-" & AY) = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Intimation\AY-" & AY)
                        End If
                        ' An unmatched mail has no birth date to build a password from. Its
                        ' attachments are saved straight to the final dated name, without a
                        ' staging copy, and the last one written remains.
                        FN = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNo.ToString & "-Intimation-" + PAN_No + "-" + ReceipDate + ".pdf"
                        If Dir(FN) = "" Then
                            If msg.Attachments.Count > 0 Then
                                For Each olAttachmentItem In msg.Attachments
                                    olAttachmentItem.SaveToFile(FN)
                                Next
                            End If
                        End If
                    End If
                    objReader.Close()
                    objCmd1 = Nothing
                End If
            ElseIf (Microsoft.VisualBasic.Left(msg.Subject.ToUpper.Replace("FW:", "").Trim, txtIntimation.Text.Trim.Length) = txtIntimation.Text.Trim.ToUpper Or Microsoft.VisualBasic.Left(msg.Subject.ToUpper.Replace("FWD:", "").Trim, txtIntimation.Text.Trim.Length) = txtIntimation.Text.Trim.ToUpper) And msg.Subject.Contains("245") Then
                ' Cleaning is the same as above. Here the cleaned subject is only stored as
                ' MailSubject, because nothing is split out of it.
                email_sub = msg.Subject.ToString.Replace("FW:", "").Trim()
                email_sub = email_sub.Replace("Fw:", "").Trim()
                email_sub = email_sub.Replace("FWD:", "").Trim()
                email_sub = email_sub.Replace("Fwd:", "").Trim()
                email_sub = email_sub.Replace("[Bulk]", "").Trim()
                email_sub = email_sub.Replace("[BULK]", "").Trim()
                email_sub = email_sub.Replace("[Spam]", "").Trim()
                email_sub = email_sub.Replace("[SPAM]", "").Trim()
                strData = msgBody
                Dim xxxPos As Integer
                ' IndexOf is case-sensitive and finds the first lowercase xxxxx in the body. When
                ' there is none it returns -1, and the Substring below raises with a negative
                ' start.
                xxxPos = strData.ToString.IndexOf("xxxxx")
                ' Ten characters starting three before the mask, such as ABCxxxxx9Z, become
                ' ABC%9Z. This is the same shape the subject-based branch produces, so the same
                ' filter build works below.
                PAN_No_Pos = Replace(strData.ToString.Substring(xxxPos - 3, 10), "xxxxx", "%")
                Dim txtposition As Integer
                ' AY is the four characters that start five after the first Year, so Year 1234-56
                ' gives 1234. A body without Year gives an index of -1, and the four characters at
                ' index 4 are taken instead.
                txtposition = strData.ToString.IndexOf("Year")
                AY = ToFileNamePart(strData.ToString.Substring(txtposition + 5, 4))
                IntimationNo = strData.ToString.Substring(5, 6)
                ReceipDate = msg.SentOn.ToString("dd-MM-yyyy")
                strSearchString = "PAN Like '" + PAN_No_Pos.Substring(0, 3) + "%' And PAN Like '%" + PAN_No_Pos.Substring(4, 2) + "'"
                Dim dr As DataRow
                If dtAssessee.Select(strSearchString).Length > 0 Then
                    For Each dr In dtAssessee.Select(strSearchString)
                        AssesseeNo = Val(dr.Item("AssesseeNo"))
                        PAN_No = dr.Item("PAN")
                        strDOB = IIf(IsDBNull(dr.Item("Date_of_Birth")) = True, "", dr.Item("Date_of_Birth"))
                        AssesseeName = dr.Item("Assessee_Name")
                        If strDOB <> "" Then
                            If AY <> "" Then
                                ' MailType is the fixed label Intimation U/S 245 here, so
                                ' duplicates are judged by PAN, date and that label alone.
                                strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = 'Intimation U/S 245' And AY ='" & Replace(AY, "'", "''") & "'"
                            Else
                                strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = 'Intimation U/S 245'"
                            End If
                            objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                            objReader = objCmd1.ExecuteReader()
                            If objReader.HasRows = False Then
                                strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','Intimation U/S 245','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "' )"
                                objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                                objCmd.ExecuteNonQuery()
                                FN = ""
                                If System.IO.Directory.Exists(DBPath & "Document Manager") = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "Document Manager")
                                End If
                                If System.IO.Directory.Exists(DBPath & "Document Manager\Intimation") = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Intimation")
                                End If
                                If System.IO.Directory.Exists(DBPath & "Document Manager\Intimation\AY-" & AY) = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Intimation\AY-" & AY)
                                End If
                                ' File names carry Intimation245, so these documents sit in the
                                ' same AY folder as the 143 ones without clashing with them.
                                FN = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNo.ToString & "-Intimation245-" + PAN_No + "-" + AY + ".pdf"
                                IM = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNo.ToString & "-Intimation245-" + PAN_No + "-" + ReceipDate + ".pdf"
                                ' As in the 143 branch, an existing dated file stops any writing
                                ' for this mail.
                                If Dir(IM) = "" Then
                                    If msg.Attachments.Count > 0 Then
                                        If msg.Attachments(1).FileName.EndsWith(".pdf") Then
                                            For Each olAttachmentItem In msg.Attachments
                                                olAttachmentItem.SaveToFile(FN)
                                            Next
                                            If IsDate(strDOB) = True Then
                                                strUserPassword = ""
                                                strPassword = ""
                                                strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(FN, IM, strUserPassword, strPassword)
                                            End If
                                            Dim pdfFileInfo As New FileInfo(IM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(IM)
                                            End If

                                        ElseIf msg.Attachments(1).FileName.EndsWith(".zip") Then
                                            For Each olAttachmentItem In msg.Attachments
                                                olAttachmentItem.SaveToFile(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName))
                                                ZIP.UnZip(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName), DBPath & "Document Manager\Intimation\AY-" & AY & "\", FN)
                                                FN = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & FN
                                            Next
                                            If IsDate(strDOB) = True Then
                                                strUserPassword = ""
                                                strPassword = ""
                                                strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(FN, IM, strUserPassword, strPassword)
                                            End If
                                            File.Delete(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName))
                                            Dim pdfFileInfo As New FileInfo(IM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(IM)
                                            End If
                                        ElseIf msg.Attachments(1).FileName.EndsWith(".dat") Then
                                            For Each olAttachmentItem In msg.Attachments
                                                olAttachmentItem.SaveToFile(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName).Replace(".dat", ".zip"))
                                                ZIP.UnZip(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName).Replace(".dat", ".zip"), DBPath & "Document Manager\Intimation\AY-" & AY & "\", FN)
                                                FN = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & FN
                                            Next
                                            If IsDate(strDOB) = True Then
                                                strUserPassword = ""
                                                strPassword = ""
                                                strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(FN, IM, strUserPassword, strPassword)
                                            End If
                                            File.Delete(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName).Replace(".dat", ".zip"))
                                            Dim pdfFileInfo As New FileInfo(IM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(IM)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            objReader.Close()
                            objCmd1 = Nothing
                        End If
                    Next
                Else
                    AssesseeNo = -1
                    ' The PAN stored for an unmatched mail keeps the % wildcard of the masked
                    ' form. ToFileNamePart is applied because the PAN also becomes part of the
                    ' file name.
                    PAN_No = ToFileNamePart(PAN_No_Pos)
                    strDOB = ""
                    AssesseeName = "Unknown - Not Present In Master"
                    If AY <> "" Then
                        strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = 'Intimation U/S 245' And AY ='" & Replace(AY, "'", "''") & "'"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = 'Intimation U/S 245'"
                    End If
                    objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                    objReader = objCmd1.ExecuteReader()
                    If objReader.HasRows = False Then
                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','Intimation U/S 245','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "' )"
                        objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                        objCmd.ExecuteNonQuery()
                        FN = ""
                        If System.IO.Directory.Exists(DBPath & "Document Manager") = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "Document Manager")
                        End If
                        If System.IO.Directory.Exists(DBPath & "Document Manager\Intimation") = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Intimation")
                        End If
                        If System.IO.Directory.Exists(DBPath & "Document Manager\Intimation\AY-" & AY) = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Intimation\AY-" & AY)
                        End If
                        ' Saved without a password, since there is no birth date for an unmatched
                        ' mail.
                        FN = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNo.ToString & "-Intimation245-" + PAN_No + "-" + ReceipDate + ".pdf"
                        If Dir(FN) = "" Then
                            If msg.Attachments.Count > 0 Then
                                For Each olAttachmentItem In msg.Attachments
                                    olAttachmentItem.SaveToFile(FN)
                                Next
                            End If
                        End If
                    End If
                    objReader.Close()
                    objCmd1 = Nothing
                End If
            ElseIf Microsoft.VisualBasic.Left(msg.Subject.ToUpper.Replace("FW:", "").Trim, 43).ToUpper = Microsoft.VisualBasic.Left(txtITRV.Text.Trim, 43).ToUpper Or Microsoft.VisualBasic.Left(msg.Subject.ToUpper.Replace("FWD:", "").Trim, 43).ToUpper = Microsoft.VisualBasic.Left(txtITRV.Text.Trim, 43).ToUpper Then
                email_sub = msg.Subject.ToString.Replace("FW:", "").Trim()
                email_sub = email_sub.Replace("Fw:", "").Trim()
                email_sub = email_sub.Replace("FWD:", "").Trim()
                email_sub = email_sub.Replace("Fwd:", "").Trim()
                email_sub = email_sub.Replace("[Bulk]", "").Trim()
                email_sub = email_sub.Replace("[BULK]", "").Trim()
                email_sub = email_sub.Replace("[Spam]", "").Trim()
                email_sub = email_sub.Replace("[SPAM]", "").Trim()
                AckArray = Split(email_sub, " ")
                ' The acknowledgement number is the tenth word. Its last six characters are read
                ' as ddMMyy and rebuilt with 20 in front of the year, so an ending of 112233 gives
                ' 11/22/2033. The text is only rearranged, never checked as a date, before it goes
                ' into ReturnDate.
                ackNo = AckArray(9)
                AckDate = Microsoft.VisualBasic.Right(ackNo, 6)
                AckDate = AckDate.Substring(0, 2) + "/" + AckDate.Substring(2, 2) + "/" + "20" + AckDate.Substring(4, 2)

                ' The masked PAN is the thirteenth word. Runs of three X become % first, then each
                ' remaining X does, so ABCXXXXX9Z becomes ABC%%%9Z. MaskedPanFilter turns that
                ' into the Select filter.
                PAN_No_Pos = Replace(Replace(AckArray(12).ToUpper, "XXX", "%"), "X", "%")
                ' AY is the first four of the last nine characters of the subject, so a subject
                ' ending in 1234-5678 gives 1234.
                AY = ToFileNamePart((Microsoft.VisualBasic.Right(email_sub, 9)).Substring(0, 4))
                strData = msgBody
                ReceipDate = msg.SentOn.ToString("dd-MM-yyyy")
                strSearchString = MaskedPanFilter(PAN_No_Pos)
                Dim dr As DataRow
                If dtAssessee.Select(strSearchString).Length > 0 Then
                    For Each dr In dtAssessee.Select(strSearchString)
                        AssesseeNo = Val(dr.Item("AssesseeNo"))
                        PAN_No = dr.Item("PAN")
                        strDOB = IIf(IsDBNull(dr.Item("Date_of_Birth")) = True, "", dr.Item("Date_of_Birth"))
                        AssesseeName = dr.Item("Assessee_Name")
                        If strDOB <> "" Then
                            If AY <> "" Then
                                ' For acknowledgements, the duplicate check also compares AckNo.
                                ' Two acknowledgements with different numbers for one PAN on one
                                ' day are therefore both filed.
                                strSql = "Select  * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType ='ITR-V (e-Return Ack)' And AckNo ='" & Replace(ackNo, "'", "''") & "' And AY ='" & Replace(AY, "'", "''") & "'"
                            Else
                                strSql = "Select  * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType ='ITR-V (e-Return Ack)' And AckNo ='" & Replace(ackNo, "'", "''") & "'"
                            End If

                            objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                            objReader = objCmd1.ExecuteReader()
                            If objReader.HasRows = False Then
                                ' This insert also fills AckNo and ReturnDate with the number and
                                ' the rebuilt date taken from the subject.
                                strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','ITR-V (e-Return Ack)','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "','" & Replace(ackNo, "'", "''") & "','" & Replace(AckDate, "'", "''") & "')"
                                objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                                objCmd.ExecuteNonQuery()
                                FM = ""
                                If System.IO.Directory.Exists(DBPath & "e-Return Ack") = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "e-Return Ack")
                                End If
                                If System.IO.Directory.Exists(DBPath & "e-Return Ack\AY-" & AY) = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "e-Return Ack\AY-" & AY)
                                End If
                                ' FW is the name handed to ZIP.UnZip and then the staging PDF. FM
                                ' is the protected final file named by the send date.
                                FW = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNo.ToString & "-Ack-" + PAN_No + ".pdf"
                                FM = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNo.ToString & "-Ack-" + PAN_No + "-" + ReceipDate + ".pdf"
                                If Dir(FM) = "" Then
                                    If msg.Attachments.Count > 0 Then
                                        ' In this branch every attachment is treated as an
                                        ' archive, whatever its extension: it is saved in the AY
                                        ' folder and extracted there.
                                        For Each olAttachmentItem In msg.Attachments
                                            olAttachmentItem.SaveToFile(DBPath & "e-Return Ack\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName))
                                            ' FW is handled as FN is in the intimation branches:
                                            ' it is prefixed with the folder after extraction.
                                            ZIP.UnZip(DBPath & "e-Return Ack\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName), DBPath & "e-Return Ack\AY-" & AY & "\", FW)
                                            FW = DBPath & "e-Return Ack\AY-" & AY & "\" & FW
                                        Next
                                        ' Without a birth date that parses, FM is never written,
                                        ' and the FileInfo read below raises into err_Handler.
                                        If IsDate(strDOB) = True Then
                                            strUserPassword = ""
                                            strPassword = ""
                                            strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(FW, FM, strUserPassword, strPassword)
                                        End If
                                        File.Delete(DBPath & "e-Return Ack\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName))
                                        ' As in the other branches, a non-empty FM ends the
                                        ' assessee loop, and a zero-length FM is deleted.
                                        Dim pdfFileInfo As New FileInfo(FM)
                                        If pdfFileInfo.Length > 0 Then
                                            objReader.Close()
                                            objCmd1 = Nothing
                                            Exit For
                                        Else
                                            File.Delete(FM)
                                        End If
                                    End If
                                End If
                            End If
                            objReader.Close()
                            objCmd1 = Nothing
                        End If
                    Next
                Else
                    AssesseeNo = -1
                    PAN_No = ToFileNamePart(AckArray(12))
                    strDOB = ""
                    AssesseeName = "Unknown - Not Present In Master"
                    If AY <> "" Then
                        ' Unlike the matched case, this check leaves out AckNo. A second
                        ' acknowledgement for the same unmatched PAN on the same day is therefore
                        ' skipped.
                        strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType ='ITR-V (e-Return Ack)' And AY ='" & Replace(AY, "'", "''") & "'"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType ='ITR-V (e-Return Ack)'"
                    End If
                    objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                    objReader = objCmd1.ExecuteReader()
                    If objReader.HasRows = False Then
                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','ITR-V (e-Return Ack)','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "','" & Replace(ackNo, "'", "''") & "','" & Replace(AckDate, "'", "''") & "')"
                        objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                        objCmd.ExecuteNonQuery()
                        FW = ""
                        If System.IO.Directory.Exists(DBPath & "e-Return Ack") = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "e-Return Ack")
                        End If
                        If System.IO.Directory.Exists(DBPath & "e-Return Ack\AY-" & AY) = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "e-Return Ack\AY-" & AY)
                        End If
                        ' Unmatched acknowledgements are kept as the raw attachment under a .zip
                        ' name, neither extracted nor protected.
                        FW = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNo.ToString & "-Ack-" + PAN_No + "-" + ReceipDate + ".zip"
                        If Dir(FW) = "" Then
                            If msg.Attachments.Count > 0 Then
                                For Each olAttachmentItem In msg.Attachments
                                    olAttachmentItem.SaveToFile(FW)
                                Next
                            End If
                        End If

                    End If
                    objReader.Close()
                    objCmd1 = Nothing
                End If
            ElseIf msg.Subject.ToUpper.Replace("[SPAM]", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper Or msg.Subject.ToUpper.Replace("[Spam]", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper Or msg.Subject.ToUpper.Replace("[BULK]", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper Or msg.Subject.ToUpper.Replace("[Bulk]", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper Or msg.Subject.ToUpper.Replace("FW:", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper Or msg.Subject.ToUpper.Replace("FWD:", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper Then
                If msg.Attachments.Count > 0 Then
                    email_sub = msg.Subject.ToString()
                    ' The details come from the first attachment's file name split on underscores.
                    ' The first part gives the date, the third part holds the masked PAN, and the
                    ' acknowledgement number is left empty.
                    strAttachName = msg.Attachments(1).FileName
                    AckArray = Split(strAttachName, "_")
                    ackNo = ""
                    ' The first eight characters are read as ddMMyyyy and only rearranged, so a
                    ' name starting 11223344_ gives 11/22/3344.
                    AckDate = Microsoft.VisualBasic.Left(AckArray(0), 8)
                    AckDate = AckDate.Substring(0, 2) + "/" + AckDate.Substring(2, 2) + "/" + AckDate.Substring(4, 4)
                    PAN_No_Pos = Replace(Replace(AckArray(2).ToUpper, "XXX", "%"), "X", "%")
                    strData = msgBody.ToString

                    Dim txtposition As Integer
                    ' AY is the four characters starting five before has been, so body text
                    ' reading 1234 has been gives 1234. Without has been, the index is -1 and the
                    ' Substring raises.
                    txtposition = strData.ToString.IndexOf("has been")
                    AY = ToFileNamePart(strData.ToString.Substring(txtposition - 5, 4))

                    ReceipDate = msg.SentOn.ToString("dd-MM-yyyy")
                    ' The PAN from the attachment name is widened by the same X replacement and
                    ' MaskedPanFilter as in the subject-based acknowledgement branch.
                    strSearchString = MaskedPanFilter(PAN_No_Pos)
                    Dim dr As DataRow
                    If dtAssessee.Select(strSearchString).Length > 0 Then
                        For Each dr In dtAssessee.Select(strSearchString)
                            AssesseeNo = Val(dr.Item("AssesseeNo"))
                            PAN_No = dr.Item("PAN")
                            strDOB = IIf(IsDBNull(dr.Item("Date_of_Birth")) = True, "", dr.Item("Date_of_Birth"))
                            AssesseeName = dr.Item("Assessee_Name")
                            If strDOB <> "" Then
                                If AY <> "" Then
                                    ' ackNo is set empty at the start of this branch, so the check
                                    ' matches ITR-V rows with an empty AckNo for this PAN and
                                    ' date. Rows filed by the subject-based branch carry a number
                                    ' and do not count.
                                    strSql = "Select  * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType ='ITR-V (e-Return Ack)' And AckNo ='" & Replace(ackNo, "'", "''") & "' And AY ='" & Replace(AY, "'", "''") & "'"
                                Else
                                    strSql = "Select  * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType ='ITR-V (e-Return Ack)' And AckNo ='" & Replace(ackNo, "'", "''") & "'"
                                End If
                                objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                                objReader = objCmd1.ExecuteReader()
                                If objReader.HasRows = False Then
                                    ' The date from the attachment name goes into ReturnDate, and
                                    ' AckNo is stored empty.
                                    strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','ITR-V (e-Return Ack)','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "','" & Replace(ackNo, "'", "''") & "','" & Replace(AckDate, "'", "''") & "')"
                                    objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                                    objCmd.ExecuteNonQuery()
                                    FM = ""
                                    If System.IO.Directory.Exists(DBPath & "e-Return Ack") = False Then
                                        System.IO.Directory.CreateDirectory(DBPath & "e-Return Ack")
                                    End If
                                    If System.IO.Directory.Exists(DBPath & "e-Return Ack\AY-" & AY) = False Then
                                        System.IO.Directory.CreateDirectory(DBPath & "e-Return Ack\AY-" & AY)
                                    End If
                                    FW = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNo.ToString & "-Ack-" + PAN_No + ".pdf"
                                    FM = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNo.ToString & "-Ack-" + PAN_No + "-" + ReceipDate + ".pdf"
                                    If Dir(FM) = "" Then
                                        ' The first attachment's extension decides between
                                        ' extracting an archive and saving a PDF directly. Any
                                        ' other ending leaves the row in place with no file.
                                        If msg.Attachments(1).FileName.EndsWith(".zip") Then
                                            If msg.Attachments.Count > 0 Then
                                                For Each olAttachmentItem In msg.Attachments
                                                    olAttachmentItem.SaveToFile(DBPath & "e-Return Ack\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName))
                                                    ZIP.UnZip(DBPath & "e-Return Ack\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName), DBPath & "e-Return Ack\AY-" & AY & "\", FW)
                                                    FW = DBPath & "e-Return Ack\AY-" & AY & "\" & FW
                                                Next
                                                If IsDate(strDOB) = True Then
                                                    strUserPassword = ""
                                                    strPassword = ""
                                                    strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                    TPPDF.AddPassword(FW, FM, strUserPassword, strPassword)
                                                End If
                                                File.Delete(DBPath & "e-Return Ack\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName))
                                                Dim pdfFileInfo As New FileInfo(FM)
                                                If pdfFileInfo.Length > 0 Then
                                                    objReader.Close()
                                                    objCmd1 = Nothing
                                                    Exit For
                                                Else
                                                    File.Delete(FM)
                                                End If
                                            End If
                                        ElseIf msg.Attachments(1).FileName.EndsWith(".pdf") Then
                                            ' A PDF attachment is saved straight to the staging
                                            ' name FW and then protected into FM.
                                            If msg.Attachments.Count > 0 Then
                                                For Each olAttachmentItem In msg.Attachments
                                                    olAttachmentItem.SaveToFile(FW)
                                                Next
                                                If IsDate(strDOB) = True Then
                                                    strPassword = ""
                                                    strUserPassword = ""
                                                    strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                    TPPDF.AddPassword(FW, FM, strUserPassword, strPassword)
                                                End If
                                            End If
                                            Dim pdfFileInfo As New FileInfo(FM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(FM)
                                            End If
                                        End If

                                    End If
                                End If
                                objReader.Close()
                                objCmd1 = Nothing
                            End If
                        Next
                    Else
                        AssesseeNo = -1
                        PAN_No = ToFileNamePart(AckArray(2))
                        strDOB = ""
                        AssesseeName = "Unknown - Not Present In Master"
                        If AY <> "" Then
                            strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType ='ITR-V (e-Return Ack)' And AY='" & Replace(AY, "'", "''") & "'"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType ='ITR-V (e-Return Ack)'"
                        End If
                        objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                        objReader = objCmd1.ExecuteReader()
                        If objReader.HasRows = False Then
                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','ITR-V (e-Return Ack)','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "','" & Replace(ackNo, "'", "''") & "','" & Replace(AckDate, "'", "''") & "')"
                            objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                            objCmd.ExecuteNonQuery()
                            FM = ""
                            If System.IO.Directory.Exists(DBPath & "e-Return Ack") = False Then
                                System.IO.Directory.CreateDirectory(DBPath & "e-Return Ack")
                            End If
                            If System.IO.Directory.Exists(DBPath & "e-Return Ack\AY-" & AY) = False Then
                                System.IO.Directory.CreateDirectory(DBPath & "e-Return Ack\AY-" & AY)
                            End If
                            ' Unmatched confirmations are saved as the raw attachment under a .zip
                            ' name.
                            FM = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNo.ToString & "-Ack-" + PAN_No + "-" + ReceipDate + ".zip"
                            If Dir(FM) = "" Then
                                If msg.Attachments.Count > 0 Then
                                    For Each olAttachmentItem In msg.Attachments
                                        olAttachmentItem.SaveToFile(FM)
                                    Next
                                End If
                            End If
                        End If
                        objReader.Close()
                        objCmd1 = Nothing
                    End If
                End If
            ElseIf (Microsoft.VisualBasic.Left(msg.Subject.ToUpper.Replace("FW:", "").Trim, txtITRVReceipt.Text.Trim.Length) = txtITRVReceipt.Text.Trim.ToUpper Or Microsoft.VisualBasic.Left(msg.Subject.ToUpper.Replace("FWD:", "").Trim, txtITRVReceipt.Text.Trim.Length) = txtITRVReceipt.Text.Trim.ToUpper) And msg.Subject.Contains("Receipt") Then
                email_sub = msg.Subject.ToString.Replace("FW:", "").Trim()
                email_sub = email_sub.Replace("Fw:", "").Trim()
                email_sub = email_sub.Replace("FWD:", "").Trim()
                email_sub = email_sub.Replace("Fwd:", "").Trim()
                email_sub = email_sub.Replace("[Bulk]", "").Trim()
                email_sub = email_sub.Replace("[BULK]", "").Trim()
                email_sub = email_sub.Replace("[Spam]", "").Trim()
                email_sub = email_sub.Replace("[SPAM]", "").Trim()
                ' The PAN is the sixth word, and AY is the first four characters of the eighth
                ' word, so 1234-56 gives 1234.
                AckArray = Split(email_sub, " ")
                PAN_No_Pos = Replace(AckArray(5).ToUpper, "XXXXX", "%")
                AY = ToFileNamePart((AckArray(7)).Substring(0, 4))
                ' This branch reads msg.TextBody instead of the msgBody argument.
                strData = msg.TextBody.ToString
                ReceipDate = msg.SentOn.ToString("dd-MM-yyyy")
                strSearchString = "PAN Like '" + PAN_No_Pos.Substring(0, 3) + "%' And PAN Like '%" + PAN_No_Pos.Substring(4, 2) + "'"
                Dim dr As DataRow
                If dtAssessee.Select(strSearchString).Length > 0 Then
                    For Each dr In dtAssessee.Select(strSearchString)
                        AssesseeNo = Val(dr.Item("AssesseeNo"))
                        PAN_No = dr.Item("PAN")
                        strDOB = IIf(IsDBNull(dr.Item("Date_of_Birth")) = True, "", dr.Item("Date_of_Birth"))
                        AssesseeName = dr.Item("Assessee_Name")
                        If strDOB <> "" Then
                            If AY <> "" Then
                                strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = 'E-Receipt of ITR-V' And AY ='" & Replace(AY, "'", "''") & "'"
                            Else
                                strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = 'E-Receipt of ITR-V'"
                            End If
                            objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                            objReader = objCmd1.ExecuteReader()
                            If objReader.HasRows = False Then
                                ' Receipts carry no acknowledgement number or return date, so both
                                ' are stored empty.
                                strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','E-Receipt of ITR-V','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "','','')"
                                objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                                objCmd.ExecuteNonQuery()
                                FM = ""
                                If System.IO.Directory.Exists(DBPath & "e-Return Ack") = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "e-Return Ack")
                                End If
                                If System.IO.Directory.Exists(DBPath & "e-Return Ack\AY-" & AY) = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "e-Return Ack\AY-" & AY)
                                End If
                                ' Receipts go to the e-Return Ack folder with Receipt in the file
                                ' name. FN is the staging copy and FM the protected final file.
                                FN = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNo.ToString & "-Receipt-" + PAN_No + ".pdf"
                                FM = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNo.ToString & "-Receipt-" + PAN_No + "-" + ReceipDate + ".pdf"
                                If Dir(FM) = "" Then
                                    If msg.Attachments.Count > 0 Then
                                        If msg.Attachments(1).FileName.EndsWith(".pdf") Then
                                            For Each olAttachmentItem In msg.Attachments
                                                ' As in the intimation branches, all attachments go
                                                ' to the one staging name, and the last one written
                                                ' is protected.
                                                olAttachmentItem.SaveToFile(FN)
                                            Next
                                            If IsDate(strDOB) = True Then
                                                strPassword = ""
                                                strUserPassword = ""
                                                strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(FN, FM, strUserPassword, strPassword)
                                            End If
                                            Dim pdfFileInfo As New FileInfo(FM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(FM)
                                            End If

                                        ElseIf msg.Attachments(1).FileName.EndsWith(".zip") Then
                                            For Each olAttachmentItem In msg.Attachments
                                                olAttachmentItem.SaveToFile(DBPath & "e-Return Ack\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName))
                                                ZIP.UnZip(DBPath & "e-Return Ack\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName), DBPath & "e-Return Ack\AY-" & AY & "\", FN)
                                                FN = DBPath & "e-Return Ack\AY-" & AY & "\" & FN
                                            Next
                                            If IsDate(strDOB) = True Then
                                                strUserPassword = ""
                                                strPassword = ""
                                                strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(FN, FM, strUserPassword, strPassword)
                                            End If
                                            File.Delete(DBPath & "e-Return Ack\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName))
                                            Dim pdfFileInfo As New FileInfo(FM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(FM)
                                            End If
                                        ElseIf msg.Attachments(1).FileName.EndsWith(".dat") Then
                                            For Each olAttachmentItem In msg.Attachments
                                                olAttachmentItem.SaveToFile(DBPath & "e-Return Ack\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName).Replace(".dat", ".zip"))
                                                ZIP.UnZip(DBPath & "e-Return Ack\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName).Replace(".dat", ".zip"), DBPath & "e-Return Ack\AY-" & AY & "\", FN)
                                                FN = DBPath & "e-Return Ack\AY-" & AY & "\" & FN
                                            Next
                                            If IsDate(strDOB) = True Then
                                                strUserPassword = ""
                                                strPassword = ""
                                                strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(FN, FM, strUserPassword, strPassword)
                                            End If
                                            File.Delete(DBPath & "e-Return Ack\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName).Replace(".dat", ".zip"))
                                            Dim pdfFileInfo As New FileInfo(FM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(FM)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            objReader.Close()
                            objCmd1 = Nothing
                        End If
                    Next
                Else
                    AssesseeNo = -1
                    PAN_No = ToFileNamePart(AckArray(5))
                    strDOB = ""
                    AssesseeName = "Unknown - Not Present In Master"
                    If AY <> "" Then
                        strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = 'E-Receipt of ITR-V' And AY ='" & Replace(AY, "'", "''") & "'"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = 'E-Receipt of ITR-V'"
                    End If
                    objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                    objReader = objCmd1.ExecuteReader()
                    If objReader.HasRows = False Then
                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','E-Receipt of ITR-V','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "','','')"
                        objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                        objCmd.ExecuteNonQuery()
                        FM = ""
                        If System.IO.Directory.Exists(DBPath & "e-Return Ack") = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "e-Return Ack")
                        End If
                        If System.IO.Directory.Exists(DBPath & "e-Return Ack\AY-" & AY) = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "e-Return Ack\AY-" & AY)
                        End If
                        ' Unmatched receipts are saved to the final dated name without protection.
                        FM = DBPath & "e-Return Ack\AY-" & AY & "\" & AssesseeNo.ToString & "-Receipt-" + PAN_No + "-" + ReceipDate + ".pdf"
                        If Dir(FM) = "" Then
                            If msg.Attachments.Count > 0 Then
                                For Each olAttachmentItem In msg.Attachments
                                    olAttachmentItem.SaveToFile(FM)
                                Next
                            End If
                        End If
                    End If
                    objReader.Close()
                    objCmd1 = Nothing
                End If
            ElseIf Microsoft.VisualBasic.Left(msg.Subject.ToUpper.Replace("FW:", "").Trim, txtITRVReceipt.Text.Trim.Length) = txtITRVReceipt.Text.Trim.ToUpper Or Microsoft.VisualBasic.Left(msg.Subject.ToUpper.Replace("FWD:", "").Trim, txtITRVReceipt.Text.Trim.Length) = txtITRVReceipt.Text.Trim.ToUpper Then
                email_sub = msg.Subject.ToString.Replace("FW:", "").Trim()
                email_sub = email_sub.Replace("Fw:", "").Trim()
                email_sub = email_sub.Replace("FWD:", "").Trim()
                email_sub = email_sub.Replace("Fwd:", "").Trim()
                email_sub = email_sub.Replace("[Bulk]", "").Trim()
                email_sub = email_sub.Replace("[BULK]", "").Trim()
                email_sub = email_sub.Replace("[Spam]", "").Trim()
                email_sub = email_sub.Replace("[SPAM]", "").Trim()
                Dim xxxPos As Int16
                ' The mask is searched for in the cleaned subject, in lowercase only. IndexOf
                ' gives -1 when it is absent, and the Substring below then raises.
                xxxPos = CType(email_sub.IndexOf("xxxxx"), Int16)
                PAN_No_Pos = Replace(email_sub.Substring(xxxPos - 3, 10).ToUpper, "XXXXX", "%")
                AY = ToFileNamePart((Microsoft.VisualBasic.Right(email_sub, 7)).Substring(0, 4))
                strData = msg.TextBody.ToString
                ReceipDate = msg.SentOn.ToString("dd-MM-yyyy")
                ' For ABC%9Z, Substring(0,4) is ABC% and Substring(3,3) is %9Z. That gives PAN
                ' Like 'ABC%' And PAN Like '%9Z', the same filter the other branches build with
                ' explicit wildcards.
                strSearchString = "PAN Like '" + PAN_No_Pos.Substring(0, 4) + "' And PAN Like '" + PAN_No_Pos.Substring(3, 3) + "'"
                Dim dr As DataRow
                If dtAssessee.Select(strSearchString).Length > 0 Then
                    For Each dr In dtAssessee.Select(strSearchString)
                        AssesseeNo = Val(dr.Item("AssesseeNo"))
                        PAN_No = dr.Item("PAN")
                        strDOB = IIf(IsDBNull(dr.Item("Date_of_Birth")) = True, "", dr.Item("Date_of_Birth"))
                        AssesseeName = dr.Item("Assessee_Name")
                        If strDOB <> "" Then
                            If AY <> "" Then
                                strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = 'Rectification Order u/s 154' And AY ='" & Replace(AY, "'", "''") & "'"
                            Else
                                strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = 'Rectification Order u/s 154'"
                            End If
                            objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                            objReader = objCmd1.ExecuteReader()
                            If objReader.HasRows = False Then
                                strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','Rectification Order u/s 154','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "','','')"
                                objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                                objCmd.ExecuteNonQuery()
                                FN = ""
                                If System.IO.Directory.Exists(DBPath & "Document Manager") = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "Document Manager")
                                End If
                                If System.IO.Directory.Exists(DBPath & "Document Manager\Intimation") = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Intimation")
                                End If
                                If System.IO.Directory.Exists(DBPath & "Document Manager\Intimation\AY-" & AY) = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Intimation\AY-" & AY)
                                End If
                                ' Intimation154 in the file names keeps these documents apart from
                                ' the 143 and 245 files in the same AY folder.
                                FN = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNo.ToString & "-Intimation154-" + PAN_No + "-" + AY + ".pdf"
                                IM = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNo.ToString & "-Intimation154-" + PAN_No + "-" + ReceipDate + ".pdf"
                                If Dir(IM) = "" Then
                                    If msg.Attachments.Count > 0 Then
                                        If msg.Attachments(1).FileName.EndsWith(".pdf") Then
                                            For Each olAttachmentItem In msg.Attachments
                                                olAttachmentItem.SaveToFile(FN)
                                            Next
                                            If IsDate(strDOB) = True Then
                                                strPassword = ""
                                                strUserPassword = ""
                                                strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(FN, IM, strUserPassword, strPassword)
                                            End If
                                            Dim pdfFileInfo As New FileInfo(IM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(IM)
                                            End If

                                        ElseIf msg.Attachments(1).FileName.EndsWith(".zip") Then
                                            For Each olAttachmentItem In msg.Attachments
                                                olAttachmentItem.SaveToFile(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName))
                                                ZIP.UnZip(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName), DBPath & "Document Manager\Intimation\AY-" & AY & "\", FN)
                                                FN = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & FN
                                            Next
                                            If IsDate(strDOB) = True Then
                                                strUserPassword = ""
                                                strPassword = ""
                                                strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(FN, IM, strUserPassword, strPassword)
                                            End If
                                            File.Delete(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName))
                                            Dim pdfFileInfo As New FileInfo(IM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(IM)
                                            End If
                                        ElseIf msg.Attachments(1).FileName.EndsWith(".dat") Then
                                            For Each olAttachmentItem In msg.Attachments
                                                olAttachmentItem.SaveToFile(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName).Replace(".dat", ".zip"))
                                                ZIP.UnZip(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName).Replace(".dat", ".zip"), DBPath & "Document Manager\Intimation\AY-" & AY & "\", FN)
                                                FN = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & FN
                                            Next
                                            If IsDate(strDOB) = True Then
                                                strUserPassword = ""
                                                strPassword = ""
                                                strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(FN, IM, strUserPassword, strPassword)
                                            End If
                                            File.Delete(DBPath & "Document Manager\Intimation\AY-" & AY & "\" & ToFileNamePart(olAttachmentItem.FileName).Replace(".dat", ".zip"))
                                            Dim pdfFileInfo As New FileInfo(IM)
                                            If pdfFileInfo.Length > 0 Then
                                                objReader.Close()
                                                objCmd1 = Nothing
                                                Exit For
                                            Else
                                                File.Delete(IM)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            objReader.Close()
                            objCmd1 = Nothing
                        End If
                    Next
                Else
                    AssesseeNo = -1
                    ' The stored PAN is the ten subject characters uppercased, with the X mask
                    ' kept rather than replaced by %.
                    PAN_No = ToFileNamePart(email_sub.Substring(xxxPos - 3, 10).ToUpper)
                    strDOB = ""
                    AssesseeName = "Unknown - Not Present In Master"
                    If AY <> "" Then
                        strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = 'Rectification Order u/s 154' And AY ='" & Replace(AY, "'", "''") & "'"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType = 'Rectification Order u/s 154'"
                    End If
                    objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                    objReader = objCmd1.ExecuteReader()
                    If objReader.HasRows = False Then
                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','Rectification Order u/s 154','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "','','')"
                        objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                        objCmd.ExecuteNonQuery()
                        FN = ""
                        If System.IO.Directory.Exists(DBPath & "Document Manager") = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "Document Manager")
                        End If
                        If System.IO.Directory.Exists(DBPath & "Document Manager\Intimation") = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Intimation")
                        End If
                        If System.IO.Directory.Exists(DBPath & "Document Manager\Intimation\AY-" & AY) = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Intimation\AY-" & AY)
                        End If
                        FN = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNo.ToString & "-Intimation154-" + PAN_No + "-" + AY + ".pdf"
                        ' Unmatched rectification attachments go straight to the dated final name
                        ' IM, without protection.
                        IM = DBPath & "Document Manager\Intimation\AY-" & AY & "\" & AssesseeNo.ToString & "-Intimation154-" + PAN_No + "-" + ReceipDate + ".pdf"
                        If Dir(IM) = "" Then
                            If msg.Attachments.Count > 0 Then
                                For Each olAttachmentItem In msg.Attachments
                                    olAttachmentItem.SaveToFile(IM)
                                Next
                            End If
                        End If
                    End If
                    objReader.Close()
                    objCmd1 = Nothing
                End If
            ElseIf InStr(msg.Subject.ToString.Replace("FW:", "").Trim, "PAN") Then
                email_sub = msg.Subject.ToString.Replace("FW:", "").Trim()
                email_sub = email_sub.Replace("Fw:", "").Trim()
                email_sub = email_sub.Replace("FWD:", "").Trim()
                email_sub = email_sub.Replace("Fwd:", "").Trim()
                email_sub = email_sub.Replace("[Bulk]", "").Trim()
                email_sub = email_sub.Replace("[BULK]", "").Trim()
                email_sub = email_sub.Replace("[Spam]", "").Trim()
                email_sub = email_sub.Replace("[SPAM]", "").Trim()
                ' InStr is 1-based, so InStr + 2 used as a 0-based start is the character just
                ' after PAN. The eleven characters from there are trimmed, so PAN ABCxxxxx9Z gives
                ' ABCxxxxx9Z and then ABC%9Z. Only a lowercase mask is replaced.
                PAN_No_Pos = Replace(email_sub.Substring(InStr(email_sub, "PAN") + 2, 11).Trim, "xxxxx", "%")
                strData = msgBody
                ' Assessment Year with its trailing space is 16 characters. InStr + 14 used as a
                ' 0-based start lands on that trailing space, so the five characters taken are a
                ' space and four more. Assessment Year 1234-56 gives 1234 after Trim. Colons and
                ' dashes are dropped before the numeric test.
                AY = strData.Substring(InStr(strData, "Assessment Year ") + 14, 5).Trim
                AY = AY.Replace(":", "")
                AY = AY.Replace("-", "")
                If Not IsNumeric(AY) Then
                    ' The fallback looks for Year followed by a space. InStr + 3 again lands on
                    ' that space, so Year 1234 gives 1234. If neither attempt yields a number, AY
                    ' becomes the literal Unkonwn, which then names the folder and is stored as
                    ' the AY.
                    AY = strData.Substring(InStr(strData, "Year ") + 3, 5).Trim
                    AY = AY.Replace(":", "")
                    AY = AY.Replace("-", "")
                End If
                If Not IsNumeric(AY) Then
                    AY = "Unkonwn"
                End If
                ReceipDate = msg.SentOn.ToString("dd-MM-yyyy")
                ' Right takes the last two characters, so the trailing part of the filter does not
                ' depend on the masked PAN being exactly six characters long.
                strSearchString = "PAN Like '" + PAN_No_Pos.Substring(0, 3) + "%' And PAN Like '%" + Microsoft.VisualBasic.Right(PAN_No_Pos, 2) + "'"
                Dim dr As DataRow
                If dtAssessee.Select(strSearchString).Length > 0 Then
                    For Each dr In dtAssessee.Select(strSearchString)
                        AssesseeNo = Val(dr.Item("AssesseeNo"))
                        PAN_No = dr.Item("PAN")
                        strDOB = IIf(IsDBNull(dr.Item("Date_of_Birth")) = True, "", dr.Item("Date_of_Birth"))
                        AssesseeName = dr.Item("Assessee_Name")
                        If strDOB <> "" Then
                            If AY <> "" Then
                                ' MailType is the fixed label Others, so duplicates are judged by
                                ' PAN, date and, when set, AY.
                                strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType ='Others' And AY ='" & Replace(AY, "'", "''") & "'"
                            Else
                                strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType ='Others'"
                            End If
                            objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                            objReader = objCmd1.ExecuteReader()
                            If objReader.HasRows = False Then
                                strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','Others','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "','','')"
                                objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                                objCmd.ExecuteNonQuery()
                                FN = ""
                                If System.IO.Directory.Exists(DBPath & "Document Manager") = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "Document Manager")
                                End If
                                If System.IO.Directory.Exists(DBPath & "Document Manager\Others") = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Others")
                                End If
                                If System.IO.Directory.Exists(DBPath & "Document Manager\Others\AY-" & AY) = False Then
                                    System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Others\AY-" & AY)
                                End If
                                ' FN is the staging copy and IM the dated final file, both in the
                                ' Others folder for the AY.
                                FN = DBPath & "Document Manager\Others\AY-" & AY & "\" & AssesseeNo.ToString & "-Others-" + PAN_No + ".pdf"
                                IM = DBPath & "Document Manager\Others\AY-" & AY & "\" & AssesseeNo.ToString & "-Others-" + PAN_No + "-" + ReceipDate + ".pdf"
                                If Dir(IM) = "" Then
                                    If msg.Attachments.Count > 0 Then
                                        ' In this branch every attachment is saved to the staging
                                        ' name, whatever its extension. It is then protected into
                                        ' IM when the birth date parses.
                                        For Each olAttachmentItem In msg.Attachments
                                            olAttachmentItem.SaveToFile(FN)
                                        Next
                                        If IsDate(strDOB) = True Then
                                            strUserPassword = ""
                                            strPassword = ""
                                            strUserPassword = LCase(PAN_No) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(FN, IM, strUserPassword, strPassword)
                                        End If
                                        Dim pdfFileInfo As New FileInfo(IM)
                                        If pdfFileInfo.Length > 0 Then
                                            objReader.Close()
                                            objCmd1 = Nothing
                                            Exit For
                                        Else
                                            File.Delete(IM)
                                        End If
                                    End If
                                End If
                            End If
                            objReader.Close()
                            objCmd1 = Nothing
                        End If
                    Next
                Else
                    AssesseeNo = -1
                    PAN_No = ToFileNamePart(email_sub.Substring(InStr(email_sub, "PAN") + 2, 11).Trim)
                    strDOB = ""
                    AssesseeName = "Unknown - Not Present In Master"
                    If AY <> "" Then
                        strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType ='Others' And AY ='" & Replace(AY, "'", "''") & "'"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where PAN ='" & Replace(PAN_No, "'", "''") & "' And ReceiptDate ='" & ReceipDate & "' And MailType ='Others'"
                    End If
                    ' This is the same duplicate check as for matched assessees, keyed on the PAN
                    ' taken from the subject.
                    objCmd1 = New OleDb.OleDbCommand(strSql, cnAssessee)
                    objReader = objCmd1.ExecuteReader()
                    If objReader.HasRows = False Then
                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (" & AssesseeNo.ToString + ",'" & Replace(PAN_No, "'", "''") & "','" & Replace(AssesseeName, "'", "''") & "','" & ReceipDate & "','Others','" & Replace(email_sub.ToString, "'", "''") & "','','" & Replace(AY, "'", "''") & "','','')"
                        objCmd = New OleDb.OleDbCommand(strSql, cnAssessee)
                        objCmd.ExecuteNonQuery()
                        FN = ""
                        If System.IO.Directory.Exists(DBPath & "Document Manager") = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "Document Manager")
                        End If
                        If System.IO.Directory.Exists(DBPath & "Document Manager\Others") = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Others")
                        End If
                        If System.IO.Directory.Exists(DBPath & "Document Manager\Others\AY-" & AY) = False Then
                            System.IO.Directory.CreateDirectory(DBPath & "Document Manager\Others\AY-" & AY)
                        End If
                        ' Unmatched documents go to the dated final name without protection.
                        IM = DBPath & "Document Manager\Others\AY-" & AY & "\" & AssesseeNo.ToString & "-Others-" + PAN_No + "-" + ReceipDate + ".pdf"
                        If Dir(IM) = "" Then
                            If msg.Attachments.Count > 0 Then
                                For Each olAttachmentItem In msg.Attachments
                                    olAttachmentItem.SaveToFile(IM)
                                Next
                            End If
                            ' File.Delete does nothing when the file is absent, so this call
                            ' succeeds whether or not a Test.eml exists in the Others folder.
                            File.Delete(DBPath & "Document Manager\Others\Test.eml")
                        End If
                    End If
                    objReader.Close()
                    objCmd1 = Nothing
                End If
            End If
        End If
        ' Keeps the success path from falling through into err_Handler.
        Exit Sub
err_Handler:
        ' The mail is not filed: a manual run says why, the search is closed and a row already
        ' inserted for this mail is taken back, so that a later run files the mail again.
        If blnManualRun = True Then MsgBox(Err.Description)
        ' The reader may still be open if the error came between ExecuteReader and its Close.
        If Not IsNothing(objReader) Then objReader.Close()
        ' A non-empty CommandText means an insert was built earlier in this call, possibly for an
        ' earlier matched assessee in the loop. TakeBackDocumentRow receives the PAN, date,
        ' subject and AY as they stood when the error happened. A mail that failed before reaching
        ' any insert skips this call.
        If objCmd.CommandText <> "" Then TakeBackDocumentRow(PAN_No, ReceipDate, email_sub, AY)
    End Sub

End Class
