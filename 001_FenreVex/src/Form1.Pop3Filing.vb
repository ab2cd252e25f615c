Imports System.IO
Imports System.IO.File
Imports System.Data
Imports System.Data.SqlClient
Imports OleDb
Imports System.Net.Mail
Imports System.IO.Directory
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports iTextSharp.text
Imports System.Threading.Timer
Imports System.Timers.Timer
Imports OpenPop
Imports SmtPop

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Preconditions: msg has a header whose second ';'-separated field starts with a 17-character
    ''' date CDate can read, cnAssessee is open, and dtAssessee holds AssesseeNo, PAN, Date_of_Birth
    ''' and Assessee_Name. DBPath is joined to folder names with no separator, so it must end with
    ''' one. The ElseIf chain is tested in order and the first match wins: a subject that fits the
    ''' intimation prefix and holds both "143" and "245" goes only through the first branch.
    ''' </summary>
    Private Sub CheckIntimationAndAcknowledgementPop3(ByVal msg As SmtPop.MimeMessage)
        ' Any runtime error in any branch jumps to ErrHandler: a short subject, a missing marker
        ' in the body or a date CDate cannot read. A row inserted before the error is taken back;
        ' files written stay as they are.
        On Error GoTo ErrHandler
        Dim lngAssesseeNo As Long
        ' Holds the body as an Object, so in the last branch the Substring calls made on it are
        ' bound at run time.
        Dim varTemp As Object
        Dim cmd As New OleDbCommand
        Dim cmdSearch As OleDbCommand
        Dim drSearch As OleDbDataReader
        Dim strMailSubject As String
        Dim strURN As String
        Dim strBirthDate As String
        Dim strPAN As String
        Dim strAY As String
        Dim strInfo As String
        Dim strDOB As String
        Dim strFilePath As String
        Dim strFilePathTemp As String
        Dim parts() As String
        Dim strAssesseeName As String
        ' Passed as the last argument of every TPPDF.AddPassword call below, and set to "" again
        ' before each call.
        Dim strTitle As String = ""
        Dim strPassword As String
        Dim strReceiptDate As String
        Dim strReturnDate As String
        Dim strAttachName As String
        Dim intIndex As Integer
        Dim intRow As Integer
        ' A Short counter: the receipt, confirmation and "Income Tax Return for PAN" loops cannot
        ' run past 32767 candidates.
        Dim intLoop As Short
        Dim intPos As Short
        Dim strSearchString As String

        ' Each save path below has its own stream and file pair. Each pair is closed right after
        ' its WriteTo, and no pair is used by a second path.
        Dim myStream As System.IO.MemoryStream
        Dim fs As System.IO.FileStream
        Dim infP As System.IO.FileInfo
        Dim ZP As SmtPop.MimeAttachment
        Dim myzStream As System.IO.MemoryStream
        Dim zs As System.IO.FileStream
        Dim infZ As System.IO.FileInfo
        Dim DP As SmtPop.MimeAttachment
        Dim myDStream As System.IO.MemoryStream
        Dim Ds As System.IO.FileStream
        Dim infD As System.IO.FileInfo
        Dim myPBStream As System.IO.MemoryStream
        Dim PBs As System.IO.FileStream

        Dim BS As System.IO.MemoryStream
        Dim BFS As System.IO.FileStream
        Dim infBL As System.IO.FileInfo
        Dim ZFP As SmtPop.MimeAttachment
        Dim ZFS As System.IO.MemoryStream
        Dim ZFSS As System.IO.FileStream
        Dim infZF As System.IO.FileInfo
        Dim DVP As SmtPop.MimeAttachment
        Dim DVS As System.IO.MemoryStream
        Dim DVSS As System.IO.FileStream
        Dim infDV As System.IO.FileInfo
        Dim IMS As System.IO.MemoryStream
        Dim IFS As System.IO.FileStream

        Dim ZAP As SmtPop.MimeAttachment
        Dim ZACKS As System.IO.MemoryStream
        Dim ZACKSS As System.IO.FileStream
        Dim infZAP As System.IO.FileInfo
        Dim myACKAStream As System.IO.MemoryStream
        Dim ACKAs As System.IO.FileStream

        Dim CAP As SmtPop.MimeAttachment
        Dim CZS As System.IO.MemoryStream
        Dim CZFS As System.IO.FileStream
        Dim infCZ As System.IO.FileInfo
        Dim CPS As System.IO.MemoryStream
        Dim CPFS As System.IO.FileStream
        Dim infCP As System.IO.FileInfo
        Dim CES As System.IO.MemoryStream
        Dim CEFS As System.IO.FileStream

        Dim RPS As System.IO.MemoryStream
        Dim RPFS As System.IO.FileStream
        Dim infRP As System.IO.FileInfo
        Dim RZP As SmtPop.MimeAttachment
        Dim RZS As System.IO.MemoryStream
        Dim RZFS As System.IO.FileStream
        Dim infRZ As System.IO.FileInfo
        Dim RDP As SmtPop.MimeAttachment
        Dim RDS As System.IO.MemoryStream
        Dim RDFS As System.IO.FileStream
        Dim infRD As System.IO.FileInfo
        Dim RES As System.IO.MemoryStream
        Dim REFS As System.IO.FileStream

        Dim RCS As System.IO.MemoryStream
        Dim RCFS As System.IO.FileStream
        Dim infRC As System.IO.FileInfo
        Dim RCZP As SmtPop.MimeAttachment
        Dim RCZS As System.IO.MemoryStream
        Dim RCZFS As System.IO.FileStream
        Dim infRCZ As System.IO.FileInfo
        Dim RCDP As SmtPop.MimeAttachment
        Dim RCDS As System.IO.MemoryStream
        Dim RCDFS As System.IO.FileStream
        Dim infRCD As System.IO.FileInfo
        Dim RCES As System.IO.MemoryStream
        Dim RCEFS As System.IO.FileStream

        Dim OTS As System.IO.MemoryStream
        Dim OTFS As System.IO.FileStream
        Dim infOT As System.IO.FileInfo
        Dim OTES As System.IO.MemoryStream
        Dim OTEFS As System.IO.FileStream

        ' m_header is the raw header text of the SmtPop message, split on ';'. With no ';' the
        ' array has a single element, so index 1 raises an error before anything is written or
        ' inserted.
        Dim arrHeaderParts As String() = msg.m_header.Split(New Char() {";"c})

        ' The first 17 characters after the first ';' are read as the receipt time, so that field
        ' must be at least 17 long. Every branch builds strReceiptDate from this value.
        strInfo = arrHeaderParts(1).Substring(0, 17)

        ' The test is strictly later: a mail stamped exactly at the mskSearchDate value is skipped
        ' silently, like every older mail. A mskSearchDate text that CDate cannot read raises an
        ' error here.
        If CDate(strInfo) > CDate(mskSearchDate.Text) Then

            ' After upper-casing, a "FW:" or a "FWD:" tag is removed, and the start is compared
            ' with txtIntimation, case aside. Both removals are tried because "FW:" is not part of
            ' "FWD:". The [Bulk] and [Spam] tags stay in the text for this test. The "143" check
            ' runs on the original subject.
            If ((Strings.Left(msg.Subject.ToUpper.Replace("FW:", "").Trim, txtIntimation.Text.Trim.Length) = txtIntimation.Text.Trim.ToUpper) Or (Strings.Left(msg.Subject.ToUpper.Replace("FWD:", "").Trim, txtIntimation.Text.Trim.Length) = txtIntimation.Text.Trim.ToUpper)) And (msg.Subject.Contains("143")) Then
                ' String.Replace is case-sensitive, so each spelling of a tag is removed
                ' separately. Other spellings, such as "fw:", stay in the stored subject.
                strMailSubject = msg.Subject.ToString.Replace("FW:", "").Trim
                strMailSubject = strMailSubject.Replace("Fw:", "").Trim
                strMailSubject = strMailSubject.Replace("Fwd:", "").Trim
                strMailSubject = strMailSubject.Replace("FWD:", "").Trim
                strMailSubject = strMailSubject.Replace("[Bulk]", "").Trim
                strMailSubject = strMailSubject.Replace("[BULK]", "").Trim
                strMailSubject = strMailSubject.Replace("[Spam]", "").Trim
                strMailSubject = strMailSubject.Replace("[SPAM]", "").Trim

                ' Split on a single space: two spaces in a row give an empty word and shift every
                ' index used below, such as parts(5).
                parts = Split(strMailSubject, " ")

                ' The sixth word is the masked PAN: "ABCXXXXX4F" becomes "ABC%4F". A subject with
                ' fewer than six words raises an error here, before any insert, so nothing is
                ' taken back.
                strPAN = Microsoft.VisualBasic.Replace(parts(5).ToUpper, "XXXXX", "%")

                ' The AY is the four characters that start seven from the end of the cleaned
                ' subject, so a subject ending "1234-56" gives "1234".
                strAY = Microsoft.VisualBasic.Right(strMailSubject, 7).Substring(0, 4)
                ' Cleaned because the AY becomes a folder name and a file-name part below.
                ' ToFileNamePart keeps the length, so four characters stay four.
                strAY = ToFileNamePart(strAY)

                varTemp = msg.Body.Trim

                strBirthDate = varTemp.ToString.Substring(5, 6)

                ' The receipt time is rewritten as dd-MM-yyyy text. The same text is the
                ' ReceiptDate of the duplicate check and of the insert, and it ends the protected
                ' file names.
                strReceiptDate = CDate(strInfo).ToString("dd-MM-yyyy")

                ' For "ABC%4F" this gives "PAN Like 'ABC%' And PAN Like '%4F'". Substring(4, 2)
                ' takes the two characters after the '%', so the mask must have three characters,
                ' then one '%', then two more.
                strSearchString = "PAN Like '" + strPAN.Substring(0, 3) + "%' And PAN Like '%" + strPAN.Substring(4, 2) + "'"
                ' Select runs again for every field read in the loop below, so the index points at
                ' the same row only while dtAssessee stays unchanged. When the filter finds
                ' nothing, control goes to the unknown-PAN branch further down.
                If dtAssessee.Select(strSearchString).Length > 0 Then
                    ' Candidates are visited in the order Select returns them, and the loop stops
                    ' at the first one that gets a non-empty protected copy.
                    For intIndex = 0 To (dtAssessee.Select(strSearchString).Length - 1)
                        ' Val returns 0 for an AssesseeNo that does not start with a number.
                        lngAssesseeNo = Val(dtAssessee.Select(strSearchString)(intIndex)("AssesseeNo"))
                        ' The full PAN from the master replaces the mask from here on, so the row,
                        ' the file names and the password all use it.
                        strPAN = dtAssessee.Select(strSearchString)(intIndex)("PAN")

                        ' IIf evaluates both arms, and reading a DBNull cell does not fail, so a
                        ' missing birth date becomes "". A DBNull Assessee_Name cannot be assigned
                        ' to a String on the next line and raises an error.
                        strDOB = IIf(IsDBNull(dtAssessee.Select(strSearchString)(intIndex)("Date_of_Birth")), "", dtAssessee.Select(strSearchString)(intIndex)("Date_of_Birth"))
                        strAssesseeName = dtAssessee.Select(strSearchString)(intIndex)("Assessee_Name")
                        ' A candidate with no birth date gets no row and no file. If every
                        ' candidate lacks one, the mail is not filed at all, because the
                        ' unknown-PAN branch runs only when the filter finds no row.
                        If strDOB = "" Then Continue For
                        If strAY <> "" Then
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType =? And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType =? "
                        End If

                        ' OleDb binds each ? by position and ignores the names given to
                        ' AddWithValue, so parameters must be added in the order of the
                        ' placeholders. The AY parameter is added only when its placeholder is in
                        ' the text.
                        cmdSearch = New OleDbCommand(strSql, cnAssessee)
                        cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                        cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        ' The first 21 characters of the cleaned subject serve as MailType. A
                        ' cleaned subject shorter than 21 characters raises an error here.
                        cmdSearch.Parameters.AddWithValue("@MailType", strMailSubject.Substring(0, 21))
                        If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                        ' The reader is used only to test for rows. It is closed at the end of the
                        ' iteration, or just before Exit For.
                        drSearch = cmdSearch.ExecuteReader

                        ' If a row already exists for this candidate, the table and the files are
                        ' left alone and the next candidate is tried.
                        If Not drSearch.HasRows Then

                            ' Remark is written as an empty literal. The seven ? take AssesseeNo,
                            ' PAN, Assessee_Name, ReceiptDate, MailType, MailSubject and AY, in
                            ' the order of the AddWithValue calls below.
                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY) Values (?,?,?,?,?,?,'',? )"

                            cmd = New OleDbCommand(strSql, cnAssessee)
                            cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                            cmd.Parameters.AddWithValue("@PAN", strPAN)
                            cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                            cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                            cmd.Parameters.AddWithValue("@MailType", strMailSubject.Substring(0, 21))
                            cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                            cmd.Parameters.AddWithValue("@AY", strAY)
                            ' From here on cmd.CommandText holds this insert, and that is how
                            ' ErrHandler knows a row may exist for the mail.
                            cmd.ExecuteNonQuery()
                            strFilePath = ""
                            ' With no attachment the row stays, no file is written and the loop
                            ' goes on, so every dated candidate gets its own row.
                            If msg.Attachments.Count > 0 Then
                                ' CreateDirectory does nothing on a folder that already exists and
                                ' creates missing parents, so the Exists tests only skip the call.
                                If Not System.IO.Directory.Exists(DBPath + "Document Manager") Then
                                    System.IO.Directory.CreateDirectory(DBPath + "Document Manager")
                                End If
                                If Not System.IO.Directory.Exists(DBPath + "Document Manager\Intimation") Then
                                    System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Intimation")
                                End If
                                ' The last folder level is "AY-" followed by the cleaned AY, for
                                ' example "AY-1234".
                                If Not System.IO.Directory.Exists(DBPath + "Document Manager\Intimation\AY-" + strAY) Then
                                    System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Intimation\AY-" + strAY)
                                End If
                                ' Each candidate has two names. strFilePath, named by AY, receives
                                ' the plain attachment and is rewritten by each later mail for
                                ' that PAN and AY. strFilePathTemp, named by receipt date,
                                ' receives the protected copy.
                                strFilePath = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Intimation-" + strPAN + "-" + strAY + ".pdf"
                                strFilePathTemp = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Intimation-" + strPAN + "-" + strReceiptDate + ".pdf"
                                ' Dir returns "" when the file is absent. Only an existing
                                ' protected copy for this receipt date stops the attachment from
                                ' being written; a plain copy of an earlier mail is written over.
                                If Dir(strFilePathTemp) = "" Then
                                    ' Only the attachment at index 1 is examined, and EndsWith is
                                    ' case-sensitive: a name ending ".PDF" fails every test here,
                                    ' so the row is kept with no file.
                                    If (msg.Attachments(1)).Filename.EndsWith(".pdf") Then

                                        ' WriteTo copies the whole buffer of the MemoryStream,
                                        ' whatever its current position.
                                        myStream = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                        'open the file at location specified
                                        fs = System.IO.File.Create(strFilePath)
                                        myStream.WriteTo(fs) 'write the stream to file
                                        myStream.Close()
                                        fs.Close()
                                        ' If IsDate rejects the stored birth date, no protected
                                        ' copy is made. FileInfo.Length then finds no file and
                                        ' raises FileNotFoundException, which sends the mail to
                                        ' ErrHandler.
                                        If IsDate(strDOB) Then

                                            strPassword = ""
                                            strTitle = ""

                                            ' The password is the lower-cased master PAN followed
                                            ' by the birth date as ddMMyyyy. For PAN "AAAAA0000A"
                                            ' it starts with "aaaaa0000a" and is 18 characters
                                            ' long.
                                            strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                            ' AddPassword reads the plain file at strFilePath. The
                                            ' code judges the outcome only by the size of
                                            ' strFilePathTemp afterwards, and the plain file is
                                            ' not removed.
                                            TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                        End If
                                        infP = New System.IO.FileInfo(strFilePathTemp)
                                        ' The reader is closed here because Exit For skips the
                                        ' closing lines at the end of the loop body.
                                        If infP.Length > 0 Then
                                            drSearch.Close()
                                            cmdSearch = Nothing
                                            Exit For
                                        Else
                                            ' The empty copy is removed and the next candidate is
                                            ' tried. The row inserted for this candidate stays.
                                            File.Delete(strFilePathTemp)
                                        End If
                                    ElseIf (msg.Attachments(1)).Filename.EndsWith(".zip") Then
                                        ZP = msg.Attachments(1) 'get the first attachment

                                        myzStream = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                        'open the file at location specified
                                        zs = System.IO.File.OpenWrite(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(ZP.Filename))
                                        ' The archive is written into the AY folder under its own
                                        ' name, cleaned by ToFileNamePart. OpenWrite does not
                                        ' truncate an existing file, and the archive is deleted
                                        ' after unzipping.
                                        myzStream.WriteTo(zs)
                                        myzStream.Close()
                                        zs.Close()

                                        ' strFilePath, still the AY-named path, is the third
                                        ' argument of UnZip. The next line joins whatever
                                        ' strFilePath then holds to the AY folder, so the file
                                        ' named there is the one that gets protected.
                                        ZIP.UnZip(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(ZP.Filename), DBPath + "Document Manager\Intimation\AY-" + strAY + "\", strFilePath)
                                        ' From here strFilePath names the extracted file. It stays
                                        ' in the folder, unprotected, next to the protected copy.
                                        strFilePath = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + strFilePath
                                        If IsDate(strDOB) Then

                                            strPassword = ""
                                            strTitle = ""

                                            strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                        End If
                                        ' Only the saved archive is deleted. The extracted file
                                        ' stays where UnZip put it.
                                        File.Delete(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(ZP.Filename))
                                        infZ = New System.IO.FileInfo(strFilePathTemp)
                                        If infZ.Length > 0 Then
                                            drSearch.Close()
                                            cmdSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(strFilePathTemp)
                                        End If
                                    ElseIf (msg.Attachments(1)).Filename.EndsWith(".dat") Then

                                        DP = msg.Attachments(1) 'get the first attachment

                                        myDStream = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                        'open the file at location specified
                                        Ds = System.IO.File.OpenWrite(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(DP.Filename).Replace(".dat", ".zip"))
                                        ' A .dat attachment is saved with ".dat" changed to ".zip"
                                        ' and then handled as an archive. Replace changes every
                                        ' ".dat" in the cleaned name, not only the ending.
                                        myDStream.WriteTo(Ds)
                                        myDStream.Close()
                                        Ds.Close()

                                        ZIP.UnZip(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(DP.Filename).Replace(".dat", ".zip"), DBPath + "Document Manager\Intimation\AY-" + strAY + "\", strFilePath)
                                        strFilePath = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + strFilePath
                                        If IsDate(strDOB) Then

                                            strPassword = ""
                                            strTitle = ""

                                            strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                        End If
                                        ' Removes the renamed .zip copy of the .dat attachment.
                                        ' The extracted file is kept.
                                        File.Delete(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(DP.Filename).Replace(".dat", ".zip"))
                                        infD = New System.IO.FileInfo(strFilePathTemp)
                                        If infD.Length > 0 Then
                                            drSearch.Close()
                                            cmdSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(strFilePathTemp)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Reached when a row already exists, when the attachment type is not
                        ' handled, when there is no attachment, or after an empty copy. It closes
                        ' this candidate's reader before the next candidate opens its own.
                        drSearch.Close()
                        cmdSearch = Nothing
                    Next
                Else
                    ' No master row fits the mask. The mail is recorded once, under AssesseeNo -1
                    ' and a fixed name that marks it as unknown.
                    lngAssesseeNo = -1
                    ' The stored PAN is the sixth subject word as the mail wrote it, mask letters
                    ' included, not the '%' form used for the filter.
                    strPAN = parts(5)
                    strDOB = ""
                    strAssesseeName = "Unknown - Not Present In Master"
                    If strAY <> "" Then
                        strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType =? And AY =?"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType =?"
                    End If

                    ' The same duplicate check as for known PANs, now keyed on the PAN as written
                    ' in the mail.
                    cmdSearch = New OleDbCommand(strSql, cnAssessee)
                    cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                    cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                    cmdSearch.Parameters.AddWithValue("@MailType", strMailSubject.Substring(0, 21))
                    If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                    drSearch = cmdSearch.ExecuteReader

                    ' A repeat of the same mail on the same receipt date finds this row and is
                    ' left alone.
                    If Not drSearch.HasRows Then

                        ' The same insert as for a master row, with -1 and the fixed name in place
                        ' of master values.
                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY) Values (?,?,?,?,?,?,'',? )"

                        cmd = New OleDbCommand(strSql, cnAssessee)
                        cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                        cmd.Parameters.AddWithValue("@PAN", strPAN)
                        cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                        cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        cmd.Parameters.AddWithValue("@MailType", strMailSubject.Substring(0, 21))
                        cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                        cmd.Parameters.AddWithValue("@AY", strAY)
                        cmd.ExecuteNonQuery()
                        strFilePath = ""
                        If msg.Attachments.Count > 0 Then
                            If Not System.IO.Directory.Exists(DBPath + "Document Manager") Then
                                System.IO.Directory.CreateDirectory(DBPath + "Document Manager")
                            End If
                            If Not System.IO.Directory.Exists(DBPath + "Document Manager\Intimation") Then
                                System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Intimation")
                            End If
                            If Not System.IO.Directory.Exists(DBPath + "Document Manager\Intimation\AY-" + strAY) Then
                                System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Intimation\AY-" + strAY)
                            End If
                            ' The file is named by receipt date, and the PAN goes through
                            ' ToFileNamePart because it comes straight from the mail. No password
                            ' is set, since there is no birth date.
                            strFilePath = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Intimation-" + ToFileNamePart(strPAN) + "-" + strReceiptDate + ".pdf"

                            ' An existing file with this name is kept. The attachment is saved
                            ' with a .pdf name whatever its real type.
                            If Dir(strFilePath) = "" Then

                                myPBStream = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                'open the file at location specified
                                PBs = System.IO.File.OpenWrite(strFilePath)
                                myPBStream.WriteTo(PBs) 'write the stream to file
                                myPBStream.Close()
                                PBs.Close()
                            End If
                        End If
                    End If
                    drSearch.Close()
                    cmdSearch = Nothing
                End If
            ElseIf ((Strings.Left(msg.Subject.ToUpper.Replace("FW:", "").Trim, txtIntimation.Text.Trim.Length) = txtIntimation.Text.Trim.ToUpper) Or (Strings.Left(msg.Subject.ToUpper.Replace("FWD:", "").Trim, txtIntimation.Text.Trim.Length) = txtIntimation.Text.Trim.ToUpper)) And (msg.Subject.Contains("245")) Then
                ' The same prefix test as the branch above, this time with "245" in the subject.
                ' MailType is the fixed text 'Intimation U/S 245', not the start of the subject.
                strMailSubject = msg.Subject.ToString.Replace("FW:", "").Trim
                strMailSubject = strMailSubject.Replace("Fw:", "").Trim
                strMailSubject = strMailSubject.Replace("Fwd:", "").Trim
                strMailSubject = strMailSubject.Replace("FWD:", "").Trim
                strMailSubject = strMailSubject.Replace("[Bulk]", "").Trim
                strMailSubject = strMailSubject.Replace("[BULK]", "").Trim
                strMailSubject = strMailSubject.Replace("[Spam]", "").Trim
                strMailSubject = strMailSubject.Replace("[SPAM]", "").Trim

                varTemp = msg.Body.Trim

                ' The mask comes from the body: the ten characters that start three before the
                ' first lowercase "xxxxx". So "ABCxxxxx4F" gives "ABC%4F". A body without that run
                ' makes the start negative and raises an error before any insert.
                intIndex = (varTemp.ToString.IndexOf("xxxxx")) - 3
                strPAN = Microsoft.VisualBasic.Replace(varTemp.ToString.Substring(intIndex, 10), "xxxxx", "%")
                ' The AY is the four characters after "Year" and one more character, as in "Year
                ' 1234".
                intIndex = varTemp.ToString.IndexOf("Year") + 5
                strAY = varTemp.ToString.Substring(intIndex, 4)
                strAY = ToFileNamePart(strAY)

                strBirthDate = varTemp.ToString.Substring(5, 6)

                strReceiptDate = CDate(strInfo).ToString("dd-MM-yyyy")

                strSearchString = "PAN Like '" + strPAN.Substring(0, 3) + "%' And PAN Like '%" + strPAN.Substring(4, 2) + "'"
                If dtAssessee.Select(strSearchString).Length > 0 Then
                    ' intRow is an Integer, unlike the Short counters of the later branches.
                    For intRow = 0 To (dtAssessee.Select(strSearchString).Length - 1)
                        lngAssesseeNo = Val(dtAssessee.Select(strSearchString)(intRow)("AssesseeNo"))
                        strPAN = dtAssessee.Select(strSearchString)(intRow)("PAN")

                        strDOB = IIf(IsDBNull(dtAssessee.Select(strSearchString)(intRow)("Date_of_Birth")), "", dtAssessee.Select(strSearchString)(intRow)("Date_of_Birth"))
                        strAssesseeName = dtAssessee.Select(strSearchString)(intRow)("Assessee_Name")
                        If strDOB = "" Then Continue For
                        If strAY <> "" Then
                            ' MailType is a literal in this SQL, so the search takes only PAN,
                            ' ReceiptDate and, when set, AY, in that order.
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='Intimation U/S 245' And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='Intimation U/S 245' "
                        End If

                        cmdSearch = New OleDbCommand(strSql, cnAssessee)
                        cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                        cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                        drSearch = cmdSearch.ExecuteReader

                        If Not drSearch.HasRows Then

                            ' The six ? take AssesseeNo, PAN, Assessee_Name, ReceiptDate,
                            ' MailSubject and AY, in the order of the AddWithValue calls below.
                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY) Values (?,?,?,?,'Intimation U/S 245',?,'',? )"

                            cmd = New OleDbCommand(strSql, cnAssessee)
                            cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                            cmd.Parameters.AddWithValue("@PAN", strPAN)
                            cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                            cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                            cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                            cmd.Parameters.AddWithValue("@AY", strAY)
                            cmd.ExecuteNonQuery()
                            strFilePath = ""
                            If msg.Attachments.Count > 0 Then
                                If Not System.IO.Directory.Exists(DBPath + "Document Manager") Then
                                    System.IO.Directory.CreateDirectory(DBPath + "Document Manager")
                                End If
                                If Not System.IO.Directory.Exists(DBPath + "Document Manager\Intimation") Then
                                    System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Intimation")
                                End If
                                If Not System.IO.Directory.Exists(DBPath + "Document Manager\Intimation\AY-" + strAY) Then
                                    System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Intimation\AY-" + strAY)
                                End If
                                ' Names carry the "-Intimation245-" tag in the same AY folder, so
                                ' they do not clash with the names from the first branch.
                                strFilePath = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Intimation245-" + strPAN + "-" + strAY + ".pdf"
                                strFilePathTemp = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Intimation245-" + strPAN + "-" + strReceiptDate + ".pdf"
                                If Dir(strFilePathTemp) = "" Then
                                    If (msg.Attachments(1)).Filename.EndsWith(".pdf") Then

                                        BS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                        'open the file at location specified
                                        BFS = System.IO.File.Create(strFilePath)
                                        BS.WriteTo(BFS) 'write the stream to file
                                        BS.Close()
                                        BFS.Close()
                                        ' The same protection step as in the first branch: plain
                                        ' file by AY, protected copy by receipt date, and the
                                        ' password from the master PAN and birth date.
                                        If IsDate(strDOB) Then

                                            strPassword = ""
                                            strTitle = ""

                                            strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                        End If
                                        infBL = New System.IO.FileInfo(strFilePathTemp)
                                        ' A non-empty copy ends the candidate loop. An empty one
                                        ' is deleted, and the row made for that candidate stays.
                                        If infBL.Length > 0 Then
                                            drSearch.Close()
                                            cmdSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(strFilePathTemp)
                                        End If
                                    ElseIf (msg.Attachments(1)).Filename.EndsWith(".zip") Then
                                        ZFP = msg.Attachments(1) 'get the first attachment

                                        ZFS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                        'open the file at location specified
                                        ZFSS = System.IO.File.OpenWrite(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(ZFP.Filename))
                                        ' The archive is saved under its cleaned attachment name
                                        ' in the AY folder. It is deleted once AddPassword has
                                        ' been tried.
                                        ZFS.WriteTo(ZFSS)
                                        ZFS.Close()
                                        ZFSS.Close()

                                        ' Files are extracted into the same AY folder that holds
                                        ' the files of other candidates and earlier mails.
                                        ZIP.UnZip(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(ZFP.Filename), DBPath + "Document Manager\Intimation\AY-" + strAY + "\", strFilePath)
                                        strFilePath = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + strFilePath
                                        If IsDate(strDOB) Then

                                            strPassword = ""
                                            strTitle = ""

                                            strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                        End If
                                        File.Delete(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(ZFP.Filename))
                                        infZF = New System.IO.FileInfo(strFilePathTemp)
                                        If infZF.Length > 0 Then
                                            drSearch.Close()
                                            cmdSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(strFilePathTemp)
                                        End If
                                    ElseIf (msg.Attachments(1)).Filename.EndsWith(".dat") Then

                                        DVP = msg.Attachments(1) 'get the first attachment

                                        DVS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                        'open the file at location specified
                                        DVSS = System.IO.File.OpenWrite(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(DVP.Filename).Replace(".dat", ".zip"))
                                        ' The .dat attachment is saved as a .zip of the same
                                        ' cleaned name, unpacked, and then removed like the .zip
                                        ' case above.
                                        DVS.WriteTo(DVSS)
                                        DVS.Close()
                                        DVSS.Close()

                                        ZIP.UnZip(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(DVP.Filename).Replace(".dat", ".zip"), DBPath + "Document Manager\Intimation\AY-" + strAY + "\", strFilePath)
                                        strFilePath = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + strFilePath
                                        If IsDate(strDOB) Then

                                            strPassword = ""
                                            strTitle = ""

                                            strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                        End If
                                        File.Delete(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(DVP.Filename).Replace(".dat", ".zip"))
                                        infDV = New System.IO.FileInfo(strFilePathTemp)
                                        If infDV.Length > 0 Then
                                            drSearch.Close()
                                            cmdSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(strFilePathTemp)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        drSearch.Close()
                        cmdSearch = Nothing
                    Next
                Else
                    ' No master row. strPAN keeps the body mask with its '%', and that form is
                    ' both stored and used for the file name.
                    lngAssesseeNo = -1
                    strPAN = strPAN
                    strDOB = ""
                    strAssesseeName = "Unknown - Not Present In Master"
                    If strAY <> "" Then
                        strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='Intimation U/S 245' And AY =?"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='Intimation U/S 245'"
                    End If

                    cmdSearch = New OleDbCommand(strSql, cnAssessee)
                    cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                    cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                    If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                    drSearch = cmdSearch.ExecuteReader

                    If Not drSearch.HasRows Then

                        ' The same column order as the known-PAN insert, with -1 and the fixed
                        ' name.
                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY) Values (?,?,?,?,'Intimation U/S 245',?,'',? )"

                        cmd = New OleDbCommand(strSql, cnAssessee)
                        cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                        cmd.Parameters.AddWithValue("@PAN", strPAN)
                        cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                        cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                        cmd.Parameters.AddWithValue("@AY", strAY)
                        cmd.ExecuteNonQuery()
                        strFilePath = ""
                        If msg.Attachments.Count > 0 Then
                            If Not System.IO.Directory.Exists(DBPath + "Document Manager") Then
                                System.IO.Directory.CreateDirectory(DBPath + "Document Manager")
                            End If
                            If Not System.IO.Directory.Exists(DBPath + "Document Manager\Intimation") Then
                                System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Intimation")
                            End If
                            If Not System.IO.Directory.Exists(DBPath + "Document Manager\Intimation\AY-" + strAY) Then
                                System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Intimation\AY-" + strAY)
                            End If
                            ' '%' is a valid file-name character, so ToFileNamePart leaves it, and
                            ' the name holds text such as "-1-Intimation245-ABC%4F-".
                            strFilePath = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Intimation245-" + ToFileNamePart(strPAN) + "-" + strReceiptDate + ".pdf"

                            If Dir(strFilePath) = "" Then

                                IMS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                'open the file at location specified
                                IFS = System.IO.File.OpenWrite(strFilePath)
                                IMS.WriteTo(IFS) 'write the stream to file
                                IMS.Close()
                                IFS.Close()
                            End If
                        End If
                    End If
                    drSearch.Close()
                    cmdSearch = Nothing
                End If
            ElseIf (Strings.Left(msg.Subject.ToUpper.Replace("FW:", "").Trim, 43).ToUpper = Strings.Left(txtITRV.Text.Trim, 43).ToUpper) Or (Strings.Left(msg.Subject.ToUpper.Replace("FWD:", "").Trim, 43).ToUpper = Strings.Left(txtITRV.Text.Trim, 43).ToUpper) Then
                ' Entered when the first 43 characters of the subject, after a FW: or FWD: tag is
                ' dropped, equal the first 43 of txtITRV, case aside. If txtITRV is shorter than
                ' 43 characters, only a subject of exactly that length can match.
                strMailSubject = msg.Subject.ToString.Replace("FW:", "").Trim
                strMailSubject = strMailSubject.Replace("Fw:", "").Trim
                strMailSubject = strMailSubject.Replace("FWD:", "").Trim
                strMailSubject = strMailSubject.Replace("Fwd:", "").Trim
                strMailSubject = strMailSubject.Replace("[Bulk]", "").Trim
                strMailSubject = strMailSubject.Replace("[BULK]", "").Trim
                strMailSubject = strMailSubject.Replace("[Spam]", "").Trim
                strMailSubject = strMailSubject.Replace("[SPAM]", "").Trim

                parts = Split(strMailSubject, " ")
                Dim strURNT As String
                ' The tenth word is the acknowledgement number. It is stored as AckNo and is part
                ' of the duplicate check below.
                strURN = parts(9)
                strURNT = Microsoft.VisualBasic.Right(strURN, 6)

                ' The last six characters of the number are read as day, month and two-digit year:
                ' "123456" gives "12/34/2056". The text is stored as ReturnDate without being
                ' checked as a date.
                strReturnDate = strURNT.Substring(0, 2) + "/" + strURNT.Substring(2, 2) + "/20" + strURNT.Substring(4, 2)

                ' Each "XXX" run becomes '%', then any single X left becomes '%' too: "ABCXXXXX9Z"
                ' gives "ABC%%%9Z". A LIKE filter takes wildcards only at its ends, so the text
                ' before the first '%' and after the last one are matched apart, as in the
                ' two-part filter of the intimation branches.
                strPAN = Microsoft.VisualBasic.Replace(Microsoft.VisualBasic.Replace(parts(12).ToUpper, "XXX", "%"), "X", "%")

                ' The AY is the four characters that start nine from the end of the cleaned
                ' subject, two further back than in the intimation branches.
                strAY = Microsoft.VisualBasic.Right(strMailSubject, 9).Substring(0, 4)
                strAY = ToFileNamePart(strAY)
                varTemp = msg.Body

                strReceiptDate = CDate(strInfo).ToString("dd-MM-yyyy")
                strSearchString = MaskedPanFilter(strPAN)
                If dtAssessee.Select(strSearchString).Length > 0 Then
                    For intRow = 0 To (dtAssessee.Select(strSearchString).Length - 1)
                        lngAssesseeNo = Val(dtAssessee.Select(strSearchString)(intRow)("AssesseeNo"))
                        strPAN = dtAssessee.Select(strSearchString)(intRow)("PAN")

                        strDOB = IIf(IsDBNull(dtAssessee.Select(strSearchString)(intRow)("Date_of_Birth")), "", dtAssessee.Select(strSearchString)(intRow)("Date_of_Birth"))
                        strAssesseeName = dtAssessee.Select(strSearchString)(intRow)("Assessee_Name")
                        If strDOB = "" Then Continue For
                        If strAY <> "" Then
                            ' Here the duplicate check also needs the same AckNo, so a second
                            ' acknowledgement with a different number on the same day gets its own
                            ' row.
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)' And AckNo =? ANd AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)' And AckNo =?"
                        End If

                        ' Parameters go in the order PAN, ReceiptDate, AckNo, then AY, to match
                        ' the ? marks of either SQL text above.
                        cmdSearch = New OleDbCommand(strSql, cnAssessee)
                        cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                        cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        cmdSearch.Parameters.AddWithValue("@AckNo", strURN)
                        If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                        drSearch = cmdSearch.ExecuteReader

                        If Not drSearch.HasRows Then

                            ' The last three ? take AY, AckNo and ReturnDate, matching the order
                            ' of the AddWithValue calls.
                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (?,?,?,?,'ITR-V (e-Return Ack)',?,'',?,?,?)"

                            cmd = New OleDbCommand(strSql, cnAssessee)
                            cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                            cmd.Parameters.AddWithValue("@PAN", strPAN)
                            cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                            cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                            cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                            cmd.Parameters.AddWithValue("@AY", strAY)
                            cmd.Parameters.AddWithValue("@AckNo", strURN)
                            cmd.Parameters.AddWithValue("@ReturnDate", strReturnDate)
                            cmd.ExecuteNonQuery()
                            strFilePath = ""
                            If msg.Attachments.Count > 0 Then

                                ' Acknowledgements go to an "e-Return Ack" folder per AY, directly
                                ' under DBPath rather than under Document Manager.
                                If Not System.IO.Directory.Exists(DBPath + "e-Return Ack") Then
                                    System.IO.Directory.CreateDirectory(DBPath + "e-Return Ack")
                                End If
                                If Not System.IO.Directory.Exists(DBPath + "e-Return Ack\AY-" + strAY) Then
                                    System.IO.Directory.CreateDirectory(DBPath + "e-Return Ack\AY-" + strAY)
                                End If
                                ' The plain file is named only by PAN, with no AY or date in its
                                ' name, and the protected copy adds the receipt date.
                                strFilePath = DBPath + "e-Return Ack\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Ack-" + strPAN + ".pdf"
                                strFilePathTemp = DBPath + "e-Return Ack\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Ack-" + strPAN + "-" + strReceiptDate + ".pdf"
                                If Dir(strFilePathTemp) = "" Then
                                    ' There is no extension test here: the attachment is always
                                    ' saved under its own name and passed to UnZip.
                                    ZAP = msg.Attachments(1) 'get the first attachment

                                    ZACKS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                    'open the file at location specified
                                    ZACKSS = System.IO.File.OpenWrite(DBPath + "e-Return Ack\AY-" + strAY + "\" + ToFileNamePart(ZAP.Filename))
                                    ZACKS.WriteTo(ZACKSS)
                                    ZACKS.Close()
                                    ZACKSS.Close()

                                    ' As in the intimation branches, the protected file is
                                    ' whatever strFilePath names once UnZip returns.
                                    ZIP.UnZip(DBPath + "e-Return Ack\AY-" + strAY + "\" + ToFileNamePart(ZAP.Filename), DBPath + "e-Return Ack\AY-" + strAY + "\", strFilePath)
                                    strFilePath = DBPath + "e-Return Ack\AY-" + strAY + "\" + strFilePath
                                    If IsDate(strDOB) Then

                                        strPassword = ""
                                        strTitle = ""

                                        strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                        TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                    End If
                                    File.Delete(DBPath + "e-Return Ack\AY-" + strAY + "\" + ToFileNamePart(ZAP.Filename))
                                    infZAP = New System.IO.FileInfo(strFilePathTemp)
                                    ' A non-empty protected copy ends the loop. An empty one is
                                    ' deleted and the next candidate is tried, its row kept.
                                    If infZAP.Length > 0 Then
                                        drSearch.Close()
                                        cmdSearch = Nothing
                                        Exit For
                                    Else
                                        File.Delete(strFilePathTemp)
                                    End If
                                End If
                            End If
                        End If

                        drSearch.Close()
                        cmdSearch = Nothing
                    Next
                Else
                    lngAssesseeNo = -1
                    ' For an unknown PAN, the thirteenth subject word is stored as written, mask
                    ' letters included.
                    strPAN = parts(12)
                    strDOB = ""
                    strAssesseeName = "Unknown - Not Present In Master"
                    If strAY <> "" Then
                        ' This search leaves AckNo out, so for an unknown PAN only one
                        ' acknowledgement row is kept per PAN, day and AY. The insert still stores
                        ' the number.
                        strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)' And AY =?"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)'"
                    End If

                    cmdSearch = New OleDbCommand(strSql, cnAssessee)
                    cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                    cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                    If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                    drSearch = cmdSearch.ExecuteReader

                    If Not drSearch.HasRows Then

                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (?,?,?,?,'ITR-V (e-Return Ack)',?,'',?,?,?)"

                        cmd = New OleDbCommand(strSql, cnAssessee)
                        cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                        cmd.Parameters.AddWithValue("@PAN", strPAN)
                        cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                        cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                        cmd.Parameters.AddWithValue("@AY", strAY)
                        cmd.Parameters.AddWithValue("@AckNo", strURN)
                        cmd.Parameters.AddWithValue("@ReturnDate", strReturnDate)
                        cmd.ExecuteNonQuery()
                        strFilePath = ""
                        If msg.Attachments.Count > 0 Then

                            If Not System.IO.Directory.Exists(DBPath + "e-Return Ack") Then
                                System.IO.Directory.CreateDirectory(DBPath + "e-Return Ack")
                            End If
                            If Not System.IO.Directory.Exists(DBPath + "e-Return Ack\AY-" + strAY) Then
                                System.IO.Directory.CreateDirectory(DBPath + "e-Return Ack\AY-" + strAY)
                            End If
                            ' The raw attachment is saved with a .zip name and is neither unpacked
                            ' nor protected.
                            strFilePath = DBPath + "e-Return Ack\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Ack-" + ToFileNamePart(strPAN) + "-" + strReceiptDate + ".zip"

                            If Dir(strFilePath) = "" Then
                                myACKAStream = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                ACKAs = System.IO.File.OpenWrite(strFilePath)
                                myACKAStream.WriteTo(ACKAs)
                                myACKAStream.Close()
                                ACKAs.Close()
                            End If
                        End If
                    End If
                    drSearch.Close()
                    cmdSearch = Nothing
                End If
            ElseIf (msg.Subject.ToUpper.Replace("[BULK]", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper) Or (msg.Subject.ToUpper.Replace("[Bulk]", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper) Or (msg.Subject.ToUpper.Replace("[SPAM]", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper) Or (msg.Subject.ToUpper.Replace("[Spam]", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper) Or (msg.Subject.ToUpper.Replace("FW:", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper) Or (msg.Subject.ToUpper.Replace("FWD:", "").Trim.ToUpper = "Confirmation on submission of IT Return".ToUpper) Then
                ' Entered only when the whole subject, after one tag is removed, equals this fixed
                ' text. The stored subject is the whole subject upper-cased, tags included.
                strMailSubject = msg.Subject.ToUpper.Trim
                ' Without an attachment nothing is done, because the date, the PAN mask and the
                ' filter all come from the attachment name.
                If msg.Attachments.Count > 0 Then
                    CAP = msg.Attachments(1)
                    strAttachName = CAP.Filename
                    ' The attachment name is split on '_'. The first part starts with eight digits
                    ' read as day, month and four-digit year, and the third part is the masked
                    ' PAN. So "12345678_x_ABCXXXXX4F_y.pdf" gives "12/34/5678" and "ABC%%%4F".
                    parts = Split(strAttachName, "_")
                    ' No acknowledgement number is known here, so AckNo is searched for and stored
                    ' as empty text.
                    strURN = ""
                    strReturnDate = Strings.Left(parts(0), 8)
                    strReturnDate = strReturnDate.Substring(0, 2) + "/" + strReturnDate.Substring(2, 2) + "/" + strReturnDate.Substring(4, 4)
                    strPAN = Microsoft.VisualBasic.Replace(Microsoft.VisualBasic.Replace(parts(2).ToUpper, "XXX", "%"), "X", "%")
                    varTemp = msg.Body.ToString
                    ' The AY is the four characters that start five before the first "has been" in
                    ' the body: "1234 has been" gives "1234". A body without that phrase makes the
                    ' start negative and raises an error.
                    strAY = varTemp.ToString.Substring(varTemp.ToString.IndexOf("has been") - 5, 4)
                    strAY = ToFileNamePart(strAY)
                    strReceiptDate = CDate(strInfo).ToString("dd-MM-yyyy")
                    strSearchString = MaskedPanFilter(strPAN)
                    If dtAssessee.Select(strSearchString).Length > 0 Then
                        For intLoop = 0 To (dtAssessee.Select(strSearchString).Length - 1)
                            lngAssesseeNo = Val(dtAssessee.Select(strSearchString)(intLoop)("AssesseeNo"))
                            strPAN = dtAssessee.Select(strSearchString)(intLoop)("PAN")

                            strDOB = IIf(IsDBNull(dtAssessee.Select(strSearchString)(intLoop)("Date_of_Birth")), "", dtAssessee.Select(strSearchString)(intLoop)("Date_of_Birth"))
                            strAssesseeName = dtAssessee.Select(strSearchString)(intLoop)("Assessee_Name")
                            If strDOB = "" Then Continue For
                            If strAY <> "" Then
                                ' The search uses the empty AckNo, so it only finds rows stored
                                ' without a number, such as those this branch inserts.
                                strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)' And AckNo =? And AY =?"
                            Else
                                strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)' And AckNo =?"
                            End If

                            cmdSearch = New OleDbCommand(strSql, cnAssessee)
                            cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                            cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                            cmdSearch.Parameters.AddWithValue("@AckNo", strURN)
                            If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                            drSearch = cmdSearch.ExecuteReader

                            If Not drSearch.HasRows Then

                                ' The stored ReturnDate comes from the attachment name and the
                                ' stored AckNo is empty.
                                strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (?,?,?,?,'ITR-V (e-Return Ack)',?,'',?,?,?)"

                                cmd = New OleDbCommand(strSql, cnAssessee)
                                cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                                cmd.Parameters.AddWithValue("@PAN", strPAN)
                                cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                                cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                                cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                                cmd.Parameters.AddWithValue("@AY", strAY)
                                cmd.Parameters.AddWithValue("@AckNo", strURN)
                                cmd.Parameters.AddWithValue("@ReturnDate", strReturnDate)
                                cmd.ExecuteNonQuery()
                                strFilePath = ""
                                If msg.Attachments.Count > 0 Then
                                    If Not System.IO.Directory.Exists(DBPath + "e-Return Ack") Then
                                        System.IO.Directory.CreateDirectory(DBPath + "e-Return Ack")
                                    End If
                                    If Not System.IO.Directory.Exists(DBPath + "e-Return Ack\AY-" + strAY) Then
                                        System.IO.Directory.CreateDirectory(DBPath + "e-Return Ack\AY-" + strAY)
                                    End If
                                    strFilePath = DBPath + "e-Return Ack\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Ack-" + strPAN + ".pdf"
                                    ' These names match the ones built in the ITR-V branch. On a
                                    ' given day, whichever of the two mails for the same PAN comes
                                    ' second finds the protected copy present and writes no file.
                                    strFilePathTemp = DBPath + "e-Return Ack\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Ack-" + strPAN + "-" + strReceiptDate + ".pdf"
                                    If Dir(strFilePathTemp) = "" Then
                                        ' Archives are unpacked and then protected, and a .pdf is
                                        ' protected directly. Any other extension leaves the row
                                        ' with no file.
                                        If (msg.Attachments(1)).Filename.EndsWith(".zip") Then
                                            CZS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                            'open the file at location specified
                                            CZFS = System.IO.File.OpenWrite(DBPath + "e-Return Ack\AY-" + strAY + "\" + ToFileNamePart(CAP.Filename))
                                            CZS.WriteTo(CZFS)
                                            CZS.Close()
                                            CZFS.Close()

                                            ' The archive name comes from the attachment read at
                                            ' CAP, the same one tested here.
                                            ZIP.UnZip(DBPath + "e-Return Ack\AY-" + strAY + "\" + ToFileNamePart(CAP.Filename), DBPath + "e-Return Ack\AY-" + strAY + "\", strFilePath)
                                            strFilePath = DBPath + "e-Return Ack\AY-" + strAY + "\" + strFilePath
                                            If IsDate(strDOB) Then

                                                strPassword = ""
                                                strTitle = ""

                                                strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                                TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                            End If
                                            File.Delete(DBPath + "e-Return Ack\AY-" + strAY + "\" + ToFileNamePart(CAP.Filename))
                                            infCZ = New System.IO.FileInfo(strFilePathTemp)
                                            If infCZ.Length > 0 Then
                                                drSearch.Close()
                                                cmdSearch = Nothing
                                                Exit For
                                            Else
                                                File.Delete(strFilePathTemp)
                                            End If
                                        ElseIf (msg.Attachments(1)).Filename.EndsWith(".pdf") Then
                                            CPS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                            'open the file at location specified
                                            CPFS = System.IO.File.Create(strFilePath)
                                            ' Create truncates, so the plain file holds only this
                                            ' attachment even if an earlier mail wrote the same
                                            ' name.
                                            CPS.WriteTo(CPFS) 'write the stream to file
                                            CPS.Close()
                                            CPFS.Close()
                                            ' Waits until Dir reports the plain file before TPPDF
                                            ' reads it.
                                            Do
                                            Loop While Dir(strFilePath) = ""
                                            If IsDate(strDOB) Then

                                                strTitle = ""
                                                strPassword = ""

                                                strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                                ' The password is built as elsewhere, from the
                                                ' master PAN and birth date.
                                                TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                            End If
                                            infCP = New System.IO.FileInfo(strFilePathTemp)
                                            If infCP.Length > 0 Then
                                                drSearch.Close()
                                                cmdSearch = Nothing
                                                Exit For
                                            Else
                                                File.Delete(strFilePathTemp)
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            drSearch.Close()
                            cmdSearch = Nothing
                        Next
                    Else
                        ' For an unknown PAN, the third part of the attachment name is stored as
                        ' written, mask letters included.
                        lngAssesseeNo = -1
                        strPAN = parts(2)
                        strDOB = ""
                        strAssesseeName = "Unknown - Not Present In Master"
                        If strAY <> "" Then
                            ' As in the ITR-V branch, this unknown-PAN search leaves AckNo out.
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)' And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='ITR-V (e-Return Ack)'"
                        End If

                        cmdSearch = New OleDbCommand(strSql, cnAssessee)
                        cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                        cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                        drSearch = cmdSearch.ExecuteReader

                        If Not drSearch.HasRows Then

                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (?,?,?,?,'ITR-V (e-Return Ack)',?,'',?,?,?)"

                            cmd = New OleDbCommand(strSql, cnAssessee)
                            cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                            cmd.Parameters.AddWithValue("@PAN", strPAN)
                            cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                            cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                            cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                            cmd.Parameters.AddWithValue("@AY", strAY)
                            cmd.Parameters.AddWithValue("@AckNo", strURN)
                            cmd.Parameters.AddWithValue("@ReturnDate", strReturnDate)
                            cmd.ExecuteNonQuery()
                            strFilePath = ""
                            If msg.Attachments.Count > 0 Then
                                If Not System.IO.Directory.Exists(DBPath + "e-Return Ack") Then
                                    System.IO.Directory.CreateDirectory(DBPath + "e-Return Ack")
                                End If
                                If Not System.IO.Directory.Exists(DBPath + "e-Return Ack\AY-" + strAY) Then
                                    System.IO.Directory.CreateDirectory(DBPath + "e-Return Ack\AY-" + strAY)
                                End If
                                ' The raw attachment is saved with a .zip name whatever its type,
                                ' and is neither unpacked nor protected.
                                strFilePath = DBPath + "e-Return Ack\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Ack-" + ToFileNamePart(strPAN) + "-" + strReceiptDate + ".zip"
                                If Dir(strFilePath) = "" Then
                                    CES = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                    CEFS = System.IO.File.OpenWrite(strFilePath)
                                    CES.WriteTo(CEFS)
                                    CES.Close()
                                    CEFS.Close()
                                End If
                            End If
                        End If
                        drSearch.Close()
                        cmdSearch = Nothing
                    End If
                End If
            ElseIf ((Strings.Left(msg.Subject.ToUpper.Replace("FW:", "").Trim, txtITRVReceipt.Text.Trim.Length) = txtITRVReceipt.Text.Trim.ToUpper) Or (Strings.Left(msg.Subject.ToUpper.Replace("FWD:", "").Trim, txtITRVReceipt.Text.Trim.Length) = txtITRVReceipt.Text.Trim.ToUpper)) And (msg.Subject.ToString.Contains("Receipt")) Then
                ' Entered when the subject starts with txtITRVReceipt, case aside, and also
                ' contains "Receipt" in exactly that case.
                strMailSubject = msg.Subject.ToString.Replace("FW:", "").Trim
                strMailSubject = strMailSubject.Replace("Fw:", "").Trim
                strMailSubject = strMailSubject.Replace("Fwd:", "").Trim
                strMailSubject = strMailSubject.Replace("FWD:", "").Trim
                strMailSubject = strMailSubject.Replace("[Bulk]", "").Trim
                strMailSubject = strMailSubject.Replace("[BULK]", "").Trim
                strMailSubject = strMailSubject.Replace("[Spam]", "").Trim
                strMailSubject = strMailSubject.Replace("[SPAM]", "").Trim

                parts = Split(strMailSubject, " ")
                ' The sixth word holds the mask, and the eighth word begins with the AY, of which
                ' the first four characters are taken. A subject with fewer than eight words
                ' raises an error.
                strPAN = Microsoft.VisualBasic.Replace(parts(5).ToUpper, "XXXXX", "%")
                strAY = parts(7).Substring(0, 4)
                strAY = ToFileNamePart(strAY)
                varTemp = msg.Body
                strReceiptDate = CDate(strInfo).ToString("dd-MM-yyyy")
                strSearchString = "PAN Like '" + strPAN.Substring(0, 3) + "%' And PAN Like '%" + strPAN.Substring(4, 2) + "'"
                If dtAssessee.Select(strSearchString).Length > 0 Then
                    For intLoop = 0 To (dtAssessee.Select(strSearchString).Length - 1)
                        lngAssesseeNo = Val(dtAssessee.Select(strSearchString)(intLoop)("AssesseeNo"))
                        strPAN = dtAssessee.Select(strSearchString)(intLoop)("PAN")

                        strDOB = IIf(IsDBNull(dtAssessee.Select(strSearchString)(intLoop)("Date_of_Birth")), "", dtAssessee.Select(strSearchString)(intLoop)("Date_of_Birth"))
                        strAssesseeName = dtAssessee.Select(strSearchString)(intLoop)("Assessee_Name")
                        If strDOB = "" Then Continue For
                        If strAY <> "" Then
                            ' MailType is the literal 'E-Receipt of ITR-V', and AckNo plays no
                            ' part in the check.
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='E-Receipt of ITR-V' And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='E-Receipt of ITR-V'"
                        End If

                        cmdSearch = New OleDbCommand(strSql, cnAssessee)
                        cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                        cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                        drSearch = cmdSearch.ExecuteReader

                        If Not drSearch.HasRows Then

                            ' AckNo and ReturnDate are stored as empty literals. The six ? take
                            ' AssesseeNo, PAN, Assessee_Name, ReceiptDate, MailSubject and AY.
                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (?,?,?,?,'E-Receipt of ITR-V',?,'',?,'','')"

                            cmd = New OleDbCommand(strSql, cnAssessee)
                            cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                            cmd.Parameters.AddWithValue("@PAN", strPAN)
                            cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                            cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                            cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                            cmd.Parameters.AddWithValue("@AY", strAY)
                            cmd.ExecuteNonQuery()
                            strFilePath = ""
                            If msg.Attachments.Count > 0 Then
                                If Not System.IO.Directory.Exists(DBPath + "e-Return Ack") Then
                                    System.IO.Directory.CreateDirectory(DBPath + "e-Return Ack")
                                End If
                                If Not System.IO.Directory.Exists(DBPath + "e-Return Ack\AY-" + strAY) Then
                                    System.IO.Directory.CreateDirectory(DBPath + "e-Return Ack\AY-" + strAY)
                                End If
                                ' Receipts share the e-Return Ack AY folders with
                                ' acknowledgements, but their names carry "-Receipt-", so they do
                                ' not clash.
                                strFilePath = DBPath + "e-Return Ack\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Receipt-" + strPAN + ".pdf"
                                strFilePathTemp = DBPath + "e-Return Ack\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Receipt-" + strPAN + "-" + strReceiptDate + ".pdf"
                                If Dir(strFilePathTemp) = "" Then
                                    If (msg.Attachments(1)).Filename.EndsWith(".pdf") Then
                                        RPS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                        'open the file at location specified
                                        RPFS = System.IO.File.Create(strFilePath)
                                        ' The plain receipt is written with Create. The wait loop
                                        ' below checks that Dir sees it before AddPassword reads
                                        ' it.
                                        RPS.WriteTo(RPFS) 'write the stream to file
                                        RPS.Close()
                                        RPFS.Close()
                                        Do
                                        Loop While Dir(strFilePath) = ""
                                        If IsDate(strDOB) Then

                                            strTitle = ""
                                            strPassword = ""

                                            strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                        End If
                                        infRP = New System.IO.FileInfo(strFilePathTemp)
                                        If infRP.Length > 0 Then
                                            drSearch.Close()
                                            cmdSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(strFilePathTemp)
                                        End If
                                    ElseIf (msg.Attachments(1)).Filename.EndsWith(".zip") Then
                                        RZP = msg.Attachments(1) 'get the first attachment

                                        RZS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                        'open the file at location specified
                                        RZFS = System.IO.File.OpenWrite(DBPath + "e-Return Ack\AY-" + strAY + "\" + ToFileNamePart(RZP.Filename))
                                        ' As in the other branches, the archive is written under
                                        ' its cleaned name, unpacked, and then deleted.
                                        RZS.WriteTo(RZFS)
                                        RZS.Close()
                                        RZFS.Close()

                                        ZIP.UnZip(DBPath + "e-Return Ack\AY-" + strAY + "\" + ToFileNamePart(RZP.Filename), DBPath + "e-Return Ack\AY-" + strAY + "\", strFilePath)
                                        strFilePath = DBPath + "e-Return Ack\AY-" + strAY + "\" + strFilePath
                                        If IsDate(strDOB) Then

                                            strPassword = ""
                                            strTitle = ""

                                            strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                        End If
                                        File.Delete(DBPath + "e-Return Ack\AY-" + strAY + "\" + ToFileNamePart(RZP.Filename))
                                        infRZ = New System.IO.FileInfo(strFilePathTemp)
                                        If infRZ.Length > 0 Then
                                            drSearch.Close()
                                            cmdSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(strFilePathTemp)
                                        End If
                                    ElseIf (msg.Attachments(1)).Filename.EndsWith(".dat") Then
                                        RDP = msg.Attachments(1) 'get the first attachment

                                        RDS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                        'open the file at location specified
                                        RDFS = System.IO.File.OpenWrite(DBPath + "e-Return Ack\AY-" + strAY + "\" + ToFileNamePart(RDP.Filename).Replace(".dat", ".zip"))
                                        ' The .dat attachment is saved and unpacked as a .zip, as
                                        ' in the intimation branches.
                                        RDS.WriteTo(RDFS)
                                        RDS.Close()
                                        RDFS.Close()

                                        ZIP.UnZip(DBPath + "e-Return Ack\AY-" + strAY + "\" + ToFileNamePart(RDP.Filename).Replace(".dat", ".zip"), DBPath + "e-Return Ack\AY-" + strAY + "\", strFilePath)
                                        strFilePath = DBPath + "e-Return Ack\AY-" + strAY + "\" + strFilePath
                                        If IsDate(strDOB) Then

                                            strPassword = ""
                                            strTitle = ""

                                            strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                        End If
                                        File.Delete(DBPath + "e-Return Ack\AY-" + strAY + "\" + ToFileNamePart(RDP.Filename).Replace(".dat", ".zip"))
                                        infRD = New System.IO.FileInfo(strFilePathTemp)
                                        If infRD.Length > 0 Then
                                            drSearch.Close()
                                            cmdSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(strFilePathTemp)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        drSearch.Close()
                        cmdSearch = Nothing
                    Next
                Else
                    ' No master row: the row and the file use AssesseeNo -1 and the sixth subject
                    ' word as written.
                    lngAssesseeNo = -1
                    strPAN = parts(5)
                    strDOB = ""
                    strAssesseeName = "Unknown - Not Present In Master"
                    If strAY <> "" Then
                        strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='E-Receipt of ITR-V' And AY =?"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='E-Receipt of ITR-V'"
                    End If

                    cmdSearch = New OleDbCommand(strSql, cnAssessee)
                    cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                    cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                    If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                    drSearch = cmdSearch.ExecuteReader

                    If Not drSearch.HasRows Then

                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (?,?,?,?,'E-Receipt of ITR-V',?,'',?,'','')"

                        cmd = New OleDbCommand(strSql, cnAssessee)
                        cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                        cmd.Parameters.AddWithValue("@PAN", strPAN)
                        cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                        cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                        cmd.Parameters.AddWithValue("@AY", strAY)
                        cmd.ExecuteNonQuery()
                        strFilePath = ""
                        If msg.Attachments.Count > 0 Then
                            If Not System.IO.Directory.Exists(DBPath + "e-Return Ack") Then
                                System.IO.Directory.CreateDirectory(DBPath + "e-Return Ack")
                            End If
                            If Not System.IO.Directory.Exists(DBPath + "e-Return Ack\AY-" + strAY) Then
                                System.IO.Directory.CreateDirectory(DBPath + "e-Return Ack\AY-" + strAY)
                            End If
                            strFilePath = DBPath + "e-Return Ack\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Receipt-" + ToFileNamePart(strPAN) + "-" + strReceiptDate + ".pdf"
                            ' The raw attachment is saved with a .pdf name, unprotected, unless a
                            ' file with this name already exists.
                            If Dir(strFilePath) = "" Then
                                RES = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                'open the file at location specified
                                REFS = System.IO.File.OpenWrite(strFilePath)
                                RES.WriteTo(REFS) 'write the stream to file
                                RES.Close()
                                REFS.Close()
                            End If
                        End If
                    End If
                    drSearch.Close()
                    cmdSearch = Nothing
                End If
            ElseIf (Strings.Left(msg.Subject.ToUpper.Replace("FW:", "").Trim, "Income Tax Return for PAN".Trim.Length) = "Income Tax Return for PAN".Trim.ToUpper) Or (Strings.Left(msg.Subject.ToUpper.Replace("FWD:", "").Trim, "Income Tax Return for PAN".Trim.Length) = "Income Tax Return for PAN".Trim.ToUpper) Then
                ' Entered when the upper-cased subject, after a FW: or FWD: tag is dropped, starts
                ' with "INCOME TAX RETURN FOR PAN". Rows get the type 'Rectification Order u/s
                ' 154', and files use the "-Intimation154-" tag in the Intimation folders.
                strMailSubject = msg.Subject.ToString.Replace("FW:", "").Trim
                strMailSubject = strMailSubject.Replace("Fw:", "").Trim
                strMailSubject = strMailSubject.Replace("Fwd:", "").Trim
                strMailSubject = strMailSubject.Replace("FWD:", "").Trim
                strMailSubject = strMailSubject.Replace("[Bulk]", "").Trim
                strMailSubject = strMailSubject.Replace("[BULK]", "").Trim
                strMailSubject = strMailSubject.Replace("[Spam]", "").Trim
                strMailSubject = strMailSubject.Replace("[SPAM]", "").Trim

                ' The mask sits in the subject: ten characters from three before the first
                ' lowercase "xxxxx". Upper-casing comes after the cut, so the search needs the
                ' lowercase run, and a subject without it makes the start negative and raises an
                ' error.
                intPos = strMailSubject.IndexOf("xxxxx") - 3
                strPAN = Microsoft.VisualBasic.Replace(strMailSubject.Substring(intPos, 10).ToUpper, "XXXXX", "%")
                ' The AY is taken seven characters from the end, as in the first intimation
                ' branch.
                strAY = Microsoft.VisualBasic.Right(strMailSubject, 7).Substring(0, 4)
                strAY = ToFileNamePart(strAY)
                varTemp = msg.Body
                strReceiptDate = CDate(strInfo).ToString("dd-MM-yyyy")
                strSearchString = "PAN Like '" + strPAN.Substring(0, 4) + "' And PAN Like '" + strPAN.Substring(3, 3) + "'"
                If dtAssessee.Select(strSearchString).Length > 0 Then
                    For intLoop = 0 To (dtAssessee.Select(strSearchString).Length - 1)
                        lngAssesseeNo = Val(dtAssessee.Select(strSearchString)(intLoop)("AssesseeNo"))
                        strPAN = dtAssessee.Select(strSearchString)(intLoop)("PAN")

                        strDOB = IIf(IsDBNull(dtAssessee.Select(strSearchString)(intLoop)("Date_of_Birth")), "", dtAssessee.Select(strSearchString)(intLoop)("Date_of_Birth"))
                        strAssesseeName = dtAssessee.Select(strSearchString)(intLoop)("Assessee_Name")
                        If strDOB = "" Then Continue For
                        If strAY <> "" Then
                            ' The duplicate check has a literal MailType and no AckNo.
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='Rectification Order u/s 154' And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='Rectification Order u/s 154'"
                        End If

                        cmdSearch = New OleDbCommand(strSql, cnAssessee)
                        cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                        cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                        drSearch = cmdSearch.ExecuteReader

                        If Not drSearch.HasRows Then

                            ' The six ? take AssesseeNo, PAN, Assessee_Name, ReceiptDate,
                            ' MailSubject and AY, and AckNo and ReturnDate are empty.
                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (?,?,?,?,'Rectification Order u/s 154',?,'',?,'','')"

                            cmd = New OleDbCommand(strSql, cnAssessee)
                            cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                            cmd.Parameters.AddWithValue("@PAN", strPAN)
                            cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                            cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                            cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                            cmd.Parameters.AddWithValue("@AY", strAY)
                            cmd.ExecuteNonQuery()
                            strFilePath = ""
                            If msg.Attachments.Count > 0 Then
                                If Not System.IO.Directory.Exists(DBPath + "Document Manager") Then
                                    System.IO.Directory.CreateDirectory(DBPath + "Document Manager")
                                End If
                                If Not System.IO.Directory.Exists(DBPath + "Document Manager\Intimation") Then
                                    System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Intimation")
                                End If
                                If Not System.IO.Directory.Exists(DBPath + "Document Manager\Intimation\AY-" + strAY) Then
                                    System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Intimation\AY-" + strAY)
                                End If
                                ' The plain file is named by AY and the protected copy by receipt
                                ' date, as in the other intimation branches.
                                strFilePath = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Intimation154-" + strPAN + "-" + strAY + ".pdf"
                                strFilePathTemp = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Intimation154-" + strPAN + "-" + strReceiptDate + ".pdf"
                                If Dir(strFilePathTemp) = "" Then
                                    ' A .pdf is protected directly, while a .zip or .dat is
                                    ' unpacked first. Other types leave the row with no file.
                                    If (msg.Attachments(1)).Filename.EndsWith(".pdf") Then
                                        RCS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                        'open the file at location specified
                                        RCFS = System.IO.File.Create(strFilePath)
                                        RCS.WriteTo(RCFS) 'write the stream to file
                                        RCS.Close()
                                        RCFS.Close()
                                        Do
                                        Loop While Dir(strFilePath) = ""
                                        If IsDate(strDOB) Then

                                            strTitle = ""
                                            strPassword = ""

                                            strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                        End If
                                        infRC = New System.IO.FileInfo(strFilePathTemp)
                                        If infRC.Length > 0 Then
                                            drSearch.Close()
                                            cmdSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(strFilePathTemp)
                                        End If
                                    ElseIf (msg.Attachments(1)).Filename.EndsWith(".zip") Then
                                        RCZP = msg.Attachments(1) 'get the first attachment

                                        RCZS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                        'open the file at location specified
                                        RCZFS = System.IO.File.OpenWrite(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(RCZP.Filename))
                                        RCZS.WriteTo(RCZFS)
                                        RCZS.Close()
                                        RCZFS.Close()

                                        ' The protected file is whatever strFilePath names after
                                        ' UnZip, joined to the AY folder.
                                        ZIP.UnZip(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(RCZP.Filename), DBPath + "Document Manager\Intimation\AY-" + strAY + "\", strFilePath)
                                        strFilePath = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + strFilePath
                                        If IsDate(strDOB) Then

                                            strPassword = ""
                                            strTitle = ""

                                            strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                        End If
                                        File.Delete(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(RCZP.Filename))
                                        infRCZ = New System.IO.FileInfo(strFilePathTemp)
                                        If infRCZ.Length > 0 Then
                                            drSearch.Close()
                                            cmdSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(strFilePathTemp)
                                        End If
                                    ElseIf (msg.Attachments(1)).Filename.EndsWith(".dat") Then
                                        RCDP = msg.Attachments(1) 'get the first attachment

                                        RCDS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                        'open the file at location specified
                                        RCDFS = System.IO.File.OpenWrite(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(RCDP.Filename).Replace(".dat", ".zip"))
                                        RCDS.WriteTo(RCDFS)
                                        RCDS.Close()
                                        RCDFS.Close()

                                        ' The renamed .zip copy of the .dat attachment is unpacked
                                        ' here and deleted after AddPassword.
                                        ZIP.UnZip(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(RCDP.Filename).Replace(".dat", ".zip"), DBPath + "Document Manager\Intimation\AY-" + strAY + "\", strFilePath)
                                        strFilePath = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + strFilePath
                                        If IsDate(strDOB) Then

                                            strPassword = ""
                                            strTitle = ""

                                            strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                            TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                        End If
                                        File.Delete(DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + ToFileNamePart(RCDP.Filename).Replace(".dat", ".zip"))
                                        infRCD = New System.IO.FileInfo(strFilePathTemp)
                                        If infRCD.Length > 0 Then
                                            drSearch.Close()
                                            cmdSearch = Nothing
                                            Exit For
                                        Else
                                            File.Delete(strFilePathTemp)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        drSearch.Close()
                        cmdSearch = Nothing
                    Next
                Else
                    lngAssesseeNo = -1
                    ' For an unknown PAN, the same ten subject characters are stored upper-cased,
                    ' with the mask letters left in.
                    strPAN = strMailSubject.Substring(intPos, 10).ToUpper
                    strDOB = ""
                    strAssesseeName = "Unknown - Not Present In Master"
                    If strAY <> "" Then
                        strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='Rectification Order u/s 154' And AY =?"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='Rectification Order u/s 154'"
                    End If

                    cmdSearch = New OleDbCommand(strSql, cnAssessee)
                    cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                    cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                    If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                    drSearch = cmdSearch.ExecuteReader

                    If Not drSearch.HasRows Then

                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (?,?,?,?,'Rectification Order u/s 154',?,'',?,'','')"

                        cmd = New OleDbCommand(strSql, cnAssessee)
                        cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                        cmd.Parameters.AddWithValue("@PAN", strPAN)
                        cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                        cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                        cmd.Parameters.AddWithValue("@AY", strAY)
                        cmd.ExecuteNonQuery()
                        strFilePath = ""
                        If msg.Attachments.Count > 0 Then
                            If Not System.IO.Directory.Exists(DBPath + "Document Manager") Then
                                System.IO.Directory.CreateDirectory(DBPath + "Document Manager")
                            End If
                            If Not System.IO.Directory.Exists(DBPath + "Document Manager\Intimation") Then
                                System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Intimation")
                            End If
                            If Not System.IO.Directory.Exists(DBPath + "Document Manager\Intimation\AY-" + strAY) Then
                                System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Intimation\AY-" + strAY)
                            End If
                            ' Both names are built, but only strFilePathTemp, named by receipt
                            ' date, is written, and it is left unprotected.
                            strFilePath = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Intimation154-" + ToFileNamePart(strPAN) + "-" + strAY + ".pdf"
                            strFilePathTemp = DBPath + "Document Manager\Intimation\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Intimation154-" + ToFileNamePart(strPAN) + "-" + strReceiptDate + ".pdf"
                            If Dir(strFilePathTemp) = "" Then
                                RCES = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                'open the file at location specified
                                RCEFS = System.IO.File.OpenWrite(strFilePathTemp)
                                RCES.WriteTo(RCEFS) 'write the stream to file
                                RCES.Close()
                                RCEFS.Close()
                            End If
                        End If
                    End If
                    drSearch.Close()
                    cmdSearch = Nothing
                End If
            ElseIf InStr(msg.Subject.ToUpper.Replace("FW:", "").Trim, "PAN") <> 0 Then
                ' The last rule: any subject that still holds "PAN" after upper-casing and
                ' removing "FW:" lands here with type 'Others'. Only FW:, Fw: and the tags are
                ' removed from the stored subject, so "Fwd:" stays.
                strMailSubject = msg.Subject.ToString.Replace("FW:", "").Trim
                strMailSubject = strMailSubject.Replace("Fw:", "").Trim
                strMailSubject = strMailSubject.Replace("[Bulk]", "").Trim
                strMailSubject = strMailSubject.Replace("[BULK]", "").Trim
                strMailSubject = strMailSubject.Replace("[Spam]", "").Trim
                strMailSubject = strMailSubject.Replace("[SPAM]", "").Trim

                ' InStr gives the 1-based position of "PAN", so using it plus 2 as a 0-based index
                ' lands just past the word. From "PAN ABCxxxxx4F" the eleven characters are "
                ' ABCxxxxx4F", and Trim and Replace turn them into "ABC%4F". InStr here is
                ' case-sensitive on the original subject.
                strPAN = Microsoft.VisualBasic.Replace(strMailSubject.Substring(InStr(strMailSubject, "PAN") + 2, 11).Trim, "xxxxx", "%")
                varTemp = msg.Body
                ' InStr is 1-based again, so +14 as a 0-based index lands on the space after
                ' "Assessment Year ". "Assessment Year 1234-56" yields " 1234" and then "1234"
                ' after Trim. ':' and '-' are removed in case the five characters include them.
                strAY = varTemp.Substring(InStr(varTemp, "Assessment Year ") + 14, 5).Trim
                strAY = strAY.Replace(":", "")
                strAY = strAY.Replace("-", "")
                ' If that text is not numeric, the same cut is made after "Year ": +3 on the
                ' 1-based position lands on the space after the word.
                If Not IsNumeric(strAY) Then
                    strAY = varTemp.Substring(InStr(varTemp, "Year ") + 3, 5).Trim
                    strAY = strAY.Replace(":", "")
                    strAY = strAY.Replace("-", "")
                End If
                ' If it is still not numeric, a fixed word is used, so all such mails share one AY
                ' folder and one AY value in the table.
                If Not IsNumeric(strAY) Then
                    strAY = "Unkonwn"
                End If
                strAY = ToFileNamePart(strAY)
                strReceiptDate = CDate(strInfo).ToString("dd-MM-yyyy")
                ' The filter uses the first three and the last two characters of the trimmed mask.
                ' For "ABC%4F" that is 'ABC%' and '%4F'.
                strSearchString = "PAN Like '" + strPAN.Substring(0, 3) + "%' And PAN Like '%" + Microsoft.VisualBasic.Right(strPAN, 2) + "'"
                If dtAssessee.Select(strSearchString).Length > 0 Then
                    For intIndex = 0 To (dtAssessee.Select(strSearchString).Length - 1)
                        lngAssesseeNo = Val(dtAssessee.Select(strSearchString)(intIndex)("AssesseeNo"))
                        strPAN = dtAssessee.Select(strSearchString)(intIndex)("PAN")

                        strDOB = IIf(IsDBNull(dtAssessee.Select(strSearchString)(intIndex)("Date_of_Birth")), "", dtAssessee.Select(strSearchString)(intIndex)("Date_of_Birth"))
                        strAssesseeName = dtAssessee.Select(strSearchString)(intIndex)("Assessee_Name")
                        If strDOB = "" Then Continue For
                        If strAY <> "" Then
                            ' The check uses the literal type 'Others' with no AckNo.
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='Others' And AY =?"
                        Else
                            strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='Others'"
                        End If

                        cmdSearch = New OleDbCommand(strSql, cnAssessee)
                        cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                        cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                        drSearch = cmdSearch.ExecuteReader

                        If Not drSearch.HasRows Then

                            strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (?,?,?,?,'Others',?,'',?,'','')"

                            cmd = New OleDbCommand(strSql, cnAssessee)
                            cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                            cmd.Parameters.AddWithValue("@PAN", strPAN)
                            cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                            cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                            cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                            cmd.Parameters.AddWithValue("@AY", strAY)
                            cmd.ExecuteNonQuery()
                            strFilePath = ""
                            If msg.Attachments.Count > 0 Then
                                If Not System.IO.Directory.Exists(DBPath + "Document Manager") Then
                                    System.IO.Directory.CreateDirectory(DBPath + "Document Manager")
                                End If
                                ' Files go to an Others folder per AY, with names carrying
                                ' "-Others-".
                                If Not System.IO.Directory.Exists(DBPath + "Document Manager\Others") Then
                                    System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Others")
                                End If
                                If Not System.IO.Directory.Exists(DBPath + "Document Manager\Others\AY-" + strAY) Then
                                    System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Others\AY-" + strAY)
                                End If
                                ' There is no extension test: the attachment is always saved as a
                                ' .pdf and then protected.
                                strFilePath = DBPath + "Document Manager\Others\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Others-" + strPAN + ".pdf"
                                strFilePathTemp = DBPath + "Document Manager\Others\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Others-" + strPAN + "-" + strReceiptDate + ".pdf"
                                If Dir(strFilePathTemp) = "" Then
                                    OTS = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                    'open the file at location specified
                                    OTFS = System.IO.File.Create(strFilePath)
                                    OTS.WriteTo(OTFS) 'write the stream to file
                                    OTS.Close()
                                    OTFS.Close()
                                    If IsDate(strDOB) Then

                                        strPassword = ""
                                        strTitle = ""

                                        strPassword = LCase(strPAN) + CDate(strDOB).ToString("ddMMyyyy")
                                        TPPDF.AddPassword(strFilePath, strFilePathTemp, strPassword, strTitle)

                                    End If
                                    infOT = New System.IO.FileInfo(strFilePathTemp)
                                    ' A non-empty copy ends the loop. An empty one is deleted, its
                                    ' row kept, and the next candidate is tried.
                                    If infOT.Length > 0 Then
                                        drSearch.Close()
                                        cmdSearch = Nothing
                                        Exit For
                                    Else
                                        File.Delete(strFilePathTemp)
                                    End If
                                End If
                            End If
                        End If

                        drSearch.Close()
                        cmdSearch = Nothing
                    Next
                Else
                    lngAssesseeNo = -1
                    ' For an unknown PAN, the trimmed subject text is stored, mask letters in the
                    ' case the mail used.
                    strPAN = strMailSubject.Substring(InStr(strMailSubject, "PAN") + 2, 11).Trim
                    strDOB = ""
                    strAssesseeName = "Unknown - Not Present In Master"
                    If strAY <> "" Then
                        strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='Others' And AY =?"
                    Else
                        strSql = "Select * From [Assessee Document Manager] Where  PAN =? And ReceiptDate =? And MailType ='Others'"
                    End If

                    cmdSearch = New OleDbCommand(strSql, cnAssessee)
                    cmdSearch.Parameters.AddWithValue("@PAN", strPAN)
                    cmdSearch.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                    If strAY <> "" Then cmdSearch.Parameters.AddWithValue("@AY", strAY)
                    drSearch = cmdSearch.ExecuteReader

                    If Not drSearch.HasRows Then

                        strSql = "Insert into [Assessee Document Manager] (AssesseeNo,PAN,Assessee_Name,ReceiptDate,MailType,MailSubject,Remark,AY,AckNo,ReturnDate) Values (?,?,?,?,'Others',?,'',?,'','')"

                        cmd = New OleDbCommand(strSql, cnAssessee)
                        cmd.Parameters.Add("@AssesseeNo", OleDbType.Integer).Value = lngAssesseeNo
                        cmd.Parameters.AddWithValue("@PAN", strPAN)
                        cmd.Parameters.AddWithValue("@AssesseeName", strAssesseeName)
                        cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
                        cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
                        cmd.Parameters.AddWithValue("@AY", strAY)
                        cmd.ExecuteNonQuery()
                        strFilePath = ""
                        If msg.Attachments.Count > 0 Then
                            If Not System.IO.Directory.Exists(DBPath + "Document Manager") Then
                                System.IO.Directory.CreateDirectory(DBPath + "Document Manager")
                            End If
                            If Not System.IO.Directory.Exists(DBPath + "Document Manager\Others") Then
                                System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Others")
                            End If
                            If Not System.IO.Directory.Exists(DBPath + "Document Manager\Others\AY-" + strAY) Then
                                System.IO.Directory.CreateDirectory(DBPath + "Document Manager\Others\AY-" + strAY)
                            End If
                            ' The raw attachment is saved under a receipt-date name, with the PAN
                            ' cleaned by ToFileNamePart, and is not protected.
                            strFilePath = DBPath + "Document Manager\Others\AY-" + strAY + "\" + lngAssesseeNo.ToString + "-Others-" + ToFileNamePart(strPAN) + "-" + strReceiptDate + ".pdf"
                            If Dir(strFilePath) = "" Then
                                OTES = msg.Attachments(1).GetStream 'create an IO.Stream to hold the data

                                'open the file at location specified
                                OTEFS = System.IO.File.OpenWrite(strFilePath)
                                OTES.WriteTo(OTEFS) 'write the stream to file
                                OTES.Close()
                                OTEFS.Close()
                            End If
                        End If
                    End If
                    drSearch.Close()
                    cmdSearch = Nothing
                End If
            End If

        End If

        ' Keeps a run without errors from falling into ErrHandler.
        Exit Sub

ErrHandler:
        ' The error is shown, the search closed and a row already inserted for this mail taken
        ' back, so that a later run files the mail again. The caller gets no exception.
        MsgBox(Err.Description)
        ' drSearch is still unset if the error came before the first search, so IsNothing is
        ' checked first.
        If Not IsNothing(drSearch) Then drSearch.Close()
        ' cmd starts with an empty CommandText and gets SQL only where an insert is prepared, so
        ' an error raised earlier, such as a short subject, skips the delete. The four values
        ' passed are those held when the error occurred.
        If cmd.CommandText <> "" Then TakeBackDocumentRow(strPAN, strReceiptDate, strMailSubject, strAY)

    End Sub

    ''' <summary>
    ''' Deletes the [Assessee Document Manager] row that a filing inserted before it failed, so that
    ''' a later run files the mail again.
    ''' </summary>
    Private Sub TakeBackDocumentRow(ByVal strPAN As String, ByVal strReceiptDate As String, ByVal strMailSubject As String, ByVal strAY As String)
        ' The delete matches on the four stored values rather than a key, so every row with the
        ' same PAN, receipt date, subject and AY is removed. This method has no handler of its
        ' own, and since it is called from inside ErrHandler, an error here passes on to the
        ' caller of the filing method.
        Dim cmd As New OleDbCommand("Delete From [Assessee Document Manager] Where PAN =? And ReceiptDate =? And MailSubject =? And AY =?", cnAssessee)
        cmd.Parameters.AddWithValue("@PAN", strPAN)
        cmd.Parameters.AddWithValue("@ReceiptDate", strReceiptDate)
        cmd.Parameters.AddWithValue("@MailSubject", strMailSubject)
        cmd.Parameters.AddWithValue("@AY", strAY)
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' The AssesseeInfo filter for a masked PAN such as "ABC%%%9Z". A LIKE filter takes wildcards
    ''' only at its ends, so the text before the first '%' and the text after the last one are
    ''' matched apart.
    ''' </summary>
    Private Shared Function MaskedPanFilter(ByVal strMask As String) As String
        ' For "ABC%%%9Z", Split gives "ABC" before the first '%', and InStrRev finds the last '%'
        ' at position 6, so Mid from 7 gives "9Z". The result is "PAN Like 'ABC%' And PAN Like
        ' '%9Z'". A mask with no '%' gives its whole text on both sides.
        Return "PAN Like '" + Split(strMask, "%")(0) + "%' And PAN Like '%" + Mid(strMask, InStrRev(strMask, "%") + 1) + "'"
    End Function

    ''' <summary>
    ''' Replaces every character listed by Path.GetInvalidFileNameChars, and '\' (which Mono's list
    ''' leaves out though MONO_IOMAP reads it as a separator), with '_'. A value taken from a mail
    ''' therefore cannot add folders or break a path: "AB/CD" gives "AB_CD". Nothing is returned
    ''' unchanged, and an empty string stays empty.
    ''' </summary>
    Private Shared Function ToFileNamePart(ByVal strName As String) As String
        If strName Is Nothing Then Return strName
        For Each c As Char In System.IO.Path.GetInvalidFileNameChars()
            strName = strName.Replace(c, "_"c)
        Next
        Return strName.Replace("\"c, "_"c)
    End Function

End Class
