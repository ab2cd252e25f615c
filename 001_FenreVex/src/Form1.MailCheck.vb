' Reads install settings from the registry and mail settings from the first DocumentSetting row of
' the Assessee database during Form1_Load. It copies those settings into the form's text boxes,
' then starts one mail check, chosen by SettingFlag, UseSSL and UseIMAP. Each check reads its
' server settings back from those text boxes and uses the shared blnManualRun and DBPath values.
' It keeps only messages from fixed sender addresses or from the comma-separated AdditionalEmail
' list, and passes each match to the CheckIntimationAndAcknowledgement routine for its client
' library. The POP3 and IMAP checks shown here end the whole process with End once a run completes
' or an error occurs.
#Region " Imports "

Imports FenreVex.RegistryAccess
Imports FenreVex.GetOpenedAssessee
Imports FenreVex.fileOperations
Imports ADODB
Imports CDO
Imports System.Net.Mail
Imports System.Data
Imports OleDb
Imports System.IO
Imports OpenPop
Imports SmtPop
Imports ImapX
Imports ImapX.Enums
Imports ImapX.MailBuilder
Imports System.Threading.Thread
Imports Microsoft.Office.Interop


#End Region


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Global Declarations "

#End Region

#Region " Form1_Load "
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo err_Handler
        ' The count includes the current process, so a result above 1 means another copy with the
        ' same process name is running; End then closes this copy at once.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            MsgBox("Another Instance of " & Application.ProductName & " (For Checking Mails from Outlook/Pop3)  is already running." & vbNewLine & " Please wait untill the process is completed", MsgBoxStyle.Exclamation)
            End
        End If


        Dim LocalMachineName As String = My.Computer.Name
        ' Index 0 of this array is the executable path. The code below reads index 1 as the user,
        ' 2 as the mode, 3 as the trigger and 4 as the machine name.
        Dim CommandLineArgs As Object = System.Environment.GetCommandLineArgs 'To check that this application is executed by query string or not
        strTPITPath = RegistryAccess.GetKeyValue("Software\JalviDex\Shared", "TPIT Path")

        optOutlook.Checked = True
        blnClient = False
        ' A "Client" installation reads the database folder from the server path key, and any
        ' other value reads the local key. Both branches add a trailing backslash so that file
        ' names can be appended directly.
        Dim InstallationType As String = RegistryAccess.GetKeyValue("Software\JalviDex\GalreRen IT", "IT Installation")
        If InstallationType = "Client" Then
            blnClient = True
        End If
        If blnClient Then
            DBPath = RegistryAccess.GetKeyValue("Software\JalviDex\Shared", "TPDBPathServer") & "\"
        Else
            DBPath = RegistryAccess.GetKeyValue("Software\JalviDex\Shared", "TPDBPath") & "\"
        End If
        strCnAssessee = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath & "Assessee.mdb;Jet OLEDB:Database Password=YOUR_DATABASE_PASSWORD"
        cnAssessee = New OleDbConnection(strCnAssessee)
        ' The data adapters below are built from the connection string rather than from
        ' cnAssessee, so each Fill opens and closes its own connection.
        cnAssessee.Open()
        strSql = "Select * From AssesseeInfo"
        daAssessee = New OleDb.OleDbDataAdapter(strSql, strCnAssessee)
        daAssessee.Fill(dsAssessee, "AssesseeInfo")
        dtAssessee = dsAssessee.Tables("AssesseeInfo")
        Dim dsFilter As DataSet = New DataSet
        Dim dtFilter As DataTable
        strSql = "Select * From DocumentSetting"
        Dim daFilter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(strSql, strCnAssessee)
        daFilter.Fill(dsFilter, "DocumentSetting")
        dtFilter = dsFilter.Tables("DocumentSetting")


        ' Only the first DocumentSetting row is used later. With no rows there are no settings, so
        ' End stops the application before any mail code runs.
        If dtFilter.Rows.Count = 0 Then
            End
        End If
        Dim blnTrigger As Boolean = False
        ' From here on, errors are skipped. When the program is started with fewer arguments, the
        ' reads of indexes 3 and 4 fail, Trigger stays empty and the trigger checks below do
        ' nothing.
        On Error Resume Next
        Dim Trigger As String = CommandLineArgs(3)
        If Trigger = "1" Then
            blnTrigger = True
        End If
        Dim MachineName As String = CommandLineArgs(4)
        ' The comparison ignores case. Example: arguments "u 1 1 pc01" on a machine named PC01
        ' continue, while the same arguments on PC02 end the process.
        If Not UCase(MachineName) = UCase(LocalMachineName) And blnTrigger = True Then
            End
        End If
        If blnTrigger = True And MachineName = "" Then
            End
        End If
        Dim strITRV As String = ""
        Dim strIntimation As String = ""
        Dim strITRVReceipt As String
        Dim strPop3Host As String
        Dim strPort As String
        Dim strUserPassword As String
        Dim strLoginID As String
        Dim intSettingFlag As Int16 = -1
        Dim intUseSSL As Int16
        Dim intUseIMAP As Int16 = 0
        Dim strGetDate As String = ""

        Dim User As String = CommandLineArgs(1)


        User = "$sampleuser#00"
        If dtFilter.Rows.Count = 0 Then
            Exit Sub
        End If
        If User = "$sampleuser#00" Then
            On Error Resume Next
            If dtFilter.Rows.Count > 0 Then
                ' Each DBNull column becomes "" or 0 so that the text boxes and Val calls below
                ' receive usable values.
                strITRV = IIf(IsDBNull(dtFilter.Rows(0).Item("ITRVSearchText")), "", dtFilter.Rows(0).Item("ITRVSearchText"))
                strIntimation = IIf(IsDBNull(dtFilter.Rows(0).Item("IntimationSearchText")), "", dtFilter.Rows(0).Item("IntimationSearchText"))
                strGetDate = IIf(IsDBNull(dtFilter.Rows(0).Item("SearchDate")), "", dtFilter.Rows(0).Item("SearchDate"))
                strITRVReceipt = IIf(IsDBNull(dtFilter.Rows(0).Item("ITRVReceipt")), "", dtFilter.Rows(0).Item("ITRVReceipt"))
                strPop3Host = IIf(IsDBNull(dtFilter.Rows(0).Item("Pop3Host")), "", dtFilter.Rows(0).Item("Pop3Host"))
                strPort = IIf(IsDBNull(dtFilter.Rows(0).Item("PortNumber")), "", dtFilter.Rows(0).Item("PortNumber"))
                strLoginID = IIf(IsDBNull(dtFilter.Rows(0).Item("LoginID")), "", dtFilter.Rows(0).Item("LoginID"))
                strUserPassword = IIf(IsDBNull(dtFilter.Rows(0).Item("UserPassword")), "", dtFilter.Rows(0).Item("UserPassword"))
                ' A null SettingFlag becomes Val("") = 0, which selects the Outlook route. The
                ' initial -1 survives only if this assignment itself raises an error, which is
                ' skipped.
                intSettingFlag = Val(IIf(IsDBNull(dtFilter.Rows(0).Item("SettingFlag")), "", dtFilter.Rows(0).Item("SettingFlag")))
                intUseSSL = Val(IIf(IsDBNull(dtFilter.Rows(0).Item("UseSSL")), 0, dtFilter.Rows(0).Item("UseSSL")))
                intUseIMAP = Val(IIf(IsDBNull(dtFilter.Rows(0).Item("UseIMAP")), 0, dtFilter.Rows(0).Item("UseIMAP")))
                txtAdditionalEmail.Text = IIf(IsDBNull(dtFilter.Rows(0).Item("AdditionalEmail")), "", dtFilter.Rows(0).Item("AdditionalEmail"))
            End If

            Dim Mode As String = CommandLineArgs(2) 'To check the Mode
            ' The string argument is compared with the number 1 by implicit conversion. Mode "1"
            ' turns on blnManualRun, which makes the checks show start and finish message boxes.
            If Mode = 1 Then
                blnManualRun = True
            End If

            ' Empty stored values fall back to built-in search texts and a built-in search date,
            ' so the text boxes are never empty when a check starts.
            If Not strITRV = "" Then
                txtITRV.Text = strITRV
            Else
                txtITRV.Text = "Confirmation message for Successful Efiling ReturnReference :ITRV"
            End If
            If Not strIntimation = "" Then
                txtIntimation.Text = strIntimation
            Else
                txtIntimation.Text = "Intimation U/S"
            End If
            If Not strGetDate = "" Then
                mskSearchDate.Text = strGetDate
            Else
                mskSearchDate.Text = "01/04/2011"
            End If
            If Not strITRVReceipt = "" Then
                txtITRVReceipt.Text = strITRVReceipt
            Else
                txtITRVReceipt.Text = "Income Tax Return for PAN"
            End If
            ' -1 means no settings, 0 calls CheckOutlookMail, and 1 uses the server fields filled in
            ' just below.
            If intSettingFlag = -1 Then
                MsgBox("Please Provide the Setting for the mail checking of Intimation and Acknwledgement from CPC", MsgBoxStyle.Information)
                Exit Sub
            ElseIf intSettingFlag = 0 Then
                DeleteZeroSizeFile()
                CheckOutlookMail()
            ElseIf intSettingFlag = 1 Then
                If Not strPop3Host = "" Then
                    txtPop3Host.Text = strPop3Host
                End If
                If Not strPort = "" Then
                    txtPort.Text = strPort
                End If
                If Not strLoginID = "" Then
                    txtUserID.Text = strLoginID
                End If
                If Not strUserPassword = "" Then
                    txtPassword.Text = strUserPassword
                End If
                ' IMAP is used only when both UseSSL and UseIMAP are 1. Example: UseSSL 0 with
                ' UseIMAP 1 still goes to CheckMailPop3SSL, which then connects without SSL
                ' because 0 <> 1.
                If intUseSSL = 1 Then
                    If intUseIMAP = 1 Then
                        DeleteZeroSizeFile()
                        CheckMailIMAPSSL(intUseSSL)
                    Else
                        DeleteZeroSizeFile()
                        CheckMailPop3SSL(intUseSSL)
                    End If
                Else
                    DeleteZeroSizeFile()
                    CheckMailPop3SSL(intUseSSL)
                End If

            End If
        End If
        Exit Sub
' Any error that was not skipped during load closes the application without a message.
err_Handler:
        End
    End Sub
#End Region
    ''' <summary>
    ''' This POP3 check uses the server fields the form already holds, keeps only messages newer
    ''' than mskSearchDate, and passes matching MimeMessage objects to
    ''' CheckIntimationAndAcknowledgementPop3.
    ''' </summary>
    Private Sub CheckMailPop3()
        On Error GoTo err_Handler
        Dim Pop3 As New POP3Client
        If blnManualRun = True Then
            ' The message box result is not read, so OK and Cancel both let the check go on.
            MsgBox("Mail checking startted ...Please wait or you can continue your other work untill you will get message like Checking Mail Completed Successfully", MsgBoxStyle.OkCancel + MsgBoxStyle.Information)
        End If
        Pop3.ReceiveTimeout = 0
        Pop3.Open(txtPop3Host.Text, txtPort.Text, txtUserID.Text, txtPassword.Text)
        Dim strAdditionalEmail() As String
        If Not txtAdditionalEmail.Text.Trim = "" Then
            strAdditionalEmail = txtAdditionalEmail.Text.Split(",")
        End If
        Dim IDs() As POPMessageId = Pop3.GetMailList()
        ' Reversing the list makes the loop walk messages in the opposite order to the server's
        ' listing.
        Array.Reverse(IDs)
        Dim flag As Boolean = True
        Dim k As Int16
        On Error Resume Next
        If Not IsDBNull(IDs) Then
            For Each MessID As POPMessageId In IDs
                'Read a message
                On Error Resume Next
                Dim TheReader As POPReader = Pop3.GetMailReader(MessID)
                'Get the message object from the reader
                Dim TheMessage As MimeMessage = New MimeMessage
                TheMessage.Read(TheReader)
                ' The date is taken from the first 17 characters of the second ';'-separated part
                ' of the raw header. Only messages later than the search date go on to the sender
                ' test.
                If Not TheMessage.m_header.ToString = "" Then
                    Dim strHD() As String = TheMessage.m_header.Split(";")
                    Dim strDate As String = strHD(1).Substring(0, 17)
                    If CDate(strDate) > CDate(mskSearchDate.Text) Then
                        ' The mailbox value includes angle brackets, so the fixed addresses are
                        ' compared with brackets and in lower case. The "incometax" substring test
                        ' is case-sensitive because it does not lowercase the mailbox.
                        If TheMessage.AddressFrom(0).Mailbox.ToLower = "<intimations@cpc.gov.in>" Or TheMessage.AddressFrom(0).Mailbox.ToLower = "<donotreply@incometaxindiaefiling.gov.in>" Or TheMessage.AddressFrom(0).Mailbox.ToLower = "<donotreply@incometaxindia.gov.in>" Or TheMessage.AddressFrom(0).Mailbox.Contains("incometax") Then
                            CheckIntimationAndAcknowledgementPop3(TheMessage)
                        ElseIf Not IsNothing(strAdditionalEmail) Then
                            ' An address that appears twice in the list sends the same message to
                            ' the handler twice.
                            For k = 0 To strAdditionalEmail.Length - 1
                                If TheMessage.AddressFrom(0).Mailbox.ToLower = "<" & strAdditionalEmail(k).ToLower & ">" And Not strAdditionalEmail(k).Trim = "" Then
                                    CheckIntimationAndAcknowledgementPop3(TheMessage)
                                End If
                            Next
                        End If
                    End If
                End If
            Next
        End If
        Pop3.Quit()
        If blnManualRun = True Then
            MsgBox("Checking Mail Completed Successfully", MsgBoxStyle.Information)
        End If
' The success path and the error path both arrive here, and End terminates the whole application
' after the check.
exit_Handler:
        End
        Exit Sub
        'Error Handling code
err_Handler:
        ' After showing the error text, Resume jumps to exit_Handler, so any failure that was not
        ' skipped also ends the process.
        MsgBox(Err.Description)
        If flag = False Then
            MsgBox("Can not login to mailserver. Please check the Pop3 setting you have given for mail checking", MsgBoxStyle.Information)
        End If
        Resume exit_Handler
    End Sub
    ''' <summary>
    ''' This check logs in over IMAP and searches each folder that is not on the exclusion list for
    ''' each known sender and each additional address. Every hit becomes a CDO message through a
    ''' temporary .eml file before it is handled.
    ''' </summary>
    Private Sub CheckMailIMAPSSL(ByVal intUseSSLSetting As Int16)
        On Error GoTo err_Handler
        Dim connectResult As String
        Dim loginSucct As Boolean
        Dim objimap As ImapX.ImapClient = New ImapX.ImapClient(txtPop3Host.Text, Val(txtPort.Text), True)
        connectResult = objimap.Connection()
        ' Both failure branches leave with Exit Sub rather than End, so after a failed connection
        ' or login the application keeps running.
        If connectResult Then
            loginSucct = objimap.LogIn(txtUserID.Text, txtPassword.Text)
            If Not loginSucct Then
                MsgBox("Login to Mail Server Unsuccessful. Please check the setting you have given. Also confirm correct ID and Password given", MsgBoxStyle.Information)
                Exit Sub
            End If
        Else
            MsgBox("Login to Mail Server Unsuccessful. Please check the IMAP setting you have given. Also confirm IMAP is enable  in your email a/c", MsgBoxStyle.Information)
            Exit Sub
        End If
        If blnManualRun = True Then
            MsgBox("Mail checking startted ...Please wait or you can continue your other work untill you will get message like Checking Mail Completed Successfully", MsgBoxStyle.OkCancel + MsgBoxStyle.Information)
        End If
        Dim strAdditionalEmail() As String
        If Not txtAdditionalEmail.Text.Trim = "" Then
            strAdditionalEmail = txtAdditionalEmail.Text.Split(",")
        Else
            strAdditionalEmail = Nothing
        End If

        Dim k As Integer
        Dim i As Long
        Dim j As Long
        Dim Items As ImapX.MessageCollection
        Dim m1 As ImapX.Message
        Dim m2 As ImapX.Message
        Dim m3 As ImapX.Message
        Dim mess As CDO.Message
        Dim M1Stream As ADODB.Stream
        Dim mess2 As CDO.Message
        Dim M2Stream As ADODB.Stream
        Dim mess3 As CDO.Message
        Dim M3Stream As ADODB.Stream
        Dim mess4 As CDO.Message
        Dim M4Stream As ADODB.Stream
        Dim m As ImapX.Message
        loginSucct = True
        Dim lfolder As ImapX.FolderCollection = objimap.Folders
        For k = 0 To lfolder.Count - 1
            ' The temporary .eml files are written under this folder, so it must exist before the
            ' first SaveAsEmlToFile.
            If Not Directory.Exists(DBPath & "Document Manager") Then
                Directory.CreateDirectory(DBPath & "Document Manager")
            End If

            ' Folders are skipped by exact name. Every other top-level folder, including unlisted
            ' custom ones, is searched.
            Select Case lfolder(k).Name
                Case "Travel", "Drafts", "Sent Mail", "Starred", "Trash", "All Mail", "Receipts", "Work", "[Gmail]", "Important"
                Case Else
                    Items = objimap.Folders.Item((lfolder(k).Name)).Search("From <donotreply@incometaxindiaefiling.gov.in>", True)
                    ' Each result set is walked from the last index down to 0.
                    For i = Items.Count - 1 To 0 Step -1
                        On Error Resume Next
                        m1 = Items.Item(i)
                        m1.Process()
                        ' Every message is saved under the same name, Test.eml, and deleted after
                        ' it is handled, so only one temporary file exists at a time. Two runs
                        ' sharing DBPath would overwrite each other's file.
                        m1.SaveAsEmlToFile(DBPath & "Document Manager\", "Test")
                        mess = New CDO.MessageClass
                        ' In CDO, changes written to the stream that GetStream returns are applied
                        ' to the message only when Flush is called. Flush must therefore run
                        ' before the message is passed on.
                        M1Stream = mess.GetStream
                        M1Stream.Type = StreamTypeEnum.adTypeText
                        M1Stream.LoadFromFile(DBPath & "Document Manager\Test.eml")
                        M1Stream.Flush()
                        ' The handler receives the parsed CDO message and, separately, the
                        ' plain-text body read through ImapX.
                        CheckIntimationAndAcknowledgementPop3SSLIMAP(mess, m1.TextBody.TextData.ToString)
                        File.Delete(DBPath & "Document Manager\Test.eml")
                    Next


                    Items = objimap.Folders.Item((lfolder(k).Name)).Search("From <donotreply@incometaxindia.gov.in>", True)
                    For i = Items.Count - 1 To 0 Step -1
                        On Error Resume Next
                        m2 = Items.Item(i)
                        m2.Process()
                        m2.SaveAsEmlToFile(DBPath & "Document Manager\", "Test")
                        mess2 = New CDO.MessageClass
                        M2Stream = mess2.GetStream
                        M2Stream.Type = StreamTypeEnum.adTypeText
                        M2Stream.LoadFromFile(DBPath & "Document Manager\Test.eml")
                        M2Stream.Flush()
                        CheckIntimationAndAcknowledgementPop3SSLIMAP(mess2, m2.TextBody.TextData.ToString)
                        File.Delete(DBPath & "Document Manager\Test.eml")
                    Next

                    Items = objimap.Folders.Item((lfolder(k).Name)).Search("From <intimations@cpc.gov.in>", True)
                    For i = Items.Count - 1 To 0 Step -1
                        On Error Resume Next
                        m3 = Items.Item(i)
                        m3.Process()
                        m3.SaveAsEmlToFile(DBPath & "Document Manager\", "Test")
                        mess3 = New CDO.MessageClass
                        M3Stream = mess3.GetStream
                        M3Stream.Type = StreamTypeEnum.adTypeText
                        M3Stream.LoadFromFile(DBPath & "Document Manager\Test.eml")
                        M3Stream.Flush()
                        CheckIntimationAndAcknowledgementPop3SSLIMAP(mess3, m3.TextBody.TextData.ToString)
                        File.Delete(DBPath & "Document Manager\Test.eml")
                    Next

                    If Not IsNothing(strAdditionalEmail) Then
                        For j = 0 To strAdditionalEmail.Length - 1
                            If Not strAdditionalEmail(j) = "" Then
                                ' Additional addresses are searched exactly as entered, without
                                ' trimming. A space after a comma becomes part of the search text.
                                Items = objimap.Folders.Item((lfolder(k).Name)).Search("From <" & strAdditionalEmail(j) & ">", True)
                                For i = Items.Count - 1 To 0 Step -1
                                    On Error Resume Next
                                    m = Items.Item(i)
                                    m.Process()
                                    m.SaveAsEmlToFile(DBPath & "Document Manager\", "Test")
                                    mess4 = New CDO.MessageClass
                                    M4Stream = mess4.GetStream
                                    M4Stream.Type = StreamTypeEnum.adTypeText
                                    M4Stream.LoadFromFile(DBPath & "Document Manager\Test.eml")
                                    M4Stream.Flush()
                                    CheckIntimationAndAcknowledgementPop3SSLIMAP(mess4, m.TextBody.TextData.ToString)
                                    File.Delete(DBPath & "Document Manager\Test.eml")
                                Next
                            End If
                        Next
                    End If
            End Select
        Next
        ' The session is closed before End so that the server sees a logout, not a dropped
        ' connection.
        objimap.LogOut()
        objimap.Disconnect()
        If blnManualRun = True Then
            MsgBox("Checking Mail Completed Successfully", MsgBoxStyle.Information)
        End If
exit_Handler:
        End
        Exit Sub
        'Error Handling code
err_Handler:

        MsgBox(Err.Description)
        If loginSucct = False Then
            MsgBox("Can not login to mailserver. Please check the Pop3 setting you have given for mail checking", MsgBoxStyle.Information)
        End If
        Resume exit_Handler
    End Sub
    ''' <summary>
    ''' This POP3 check uses the OpenPop client, with SSL chosen by the setting, and walks message
    ''' numbers from the highest down. Messages from the fixed senders or from listed additional
    ''' addresses go to CheckIntimationAndAcknowledgementPop3SSL.
    ''' </summary>
    Private Sub CheckMailPop3SSL(ByVal intUseSSLSetting As Int16)

        On Error GoTo err_Handler
        Dim pop3Client As New OpenPop.Pop3.Pop3Client()
        If blnManualRun = True Then
            MsgBox("Mail checking startted ...Please wait or you can continue your other work untill you will get message like Checking Mail Completed Successfully", MsgBoxStyle.OkCancel + MsgBoxStyle.Information)
        End If
        ' The port text is converted to a number implicitly, and the SSL flag is true only for a
        ' setting of exactly 1.
        pop3Client.Connect(txtPop3Host.Text, txtPort.Text, intUseSSLSetting = 1)
        pop3Client.Authenticate(txtUserID.Text, txtPassword.Text)
        Dim strAdditionalEmail() As String
        If Not txtAdditionalEmail.Text.Trim = "" Then
            strAdditionalEmail = txtAdditionalEmail.Text.Split(",")
        End If
        Dim flag As Boolean = True
        Dim count As Int64 = pop3Client.GetMessageCount()
        Dim i As Int64
        Dim j As Int16
        Dim strMessage As OpenPop.Mime.Message
        ' Message numbers start at the current count and go down, so newer messages are handled
        ' first. An error on any number is skipped by Resume Next, and the loop continues.
        For i = count To 0 Step -1

            On Error Resume Next
            If Not IsDBNull(pop3Client.GetMessage(i)) Then
                strMessage = pop3Client.GetMessage(i)
                ' OpenPop gives the bare address without angle brackets, so the fixed senders are
                ' compared in lower case without brackets. This path has no "incometax" substring
                ' rule and no date filter.
                If strMessage.Headers.From.Address.ToLower = "intimations@cpc.gov.in" Or strMessage.Headers.From.Address.ToLower = "donotreply@incometaxindiaefiling.gov.in" Or strMessage.Headers.From.Address.ToLower = "donotreply@incometaxindia.gov.in" Then
                    CheckIntimationAndAcknowledgementPop3SSL(pop3Client.GetMessage(i))
                ElseIf Not IsNothing(strAdditionalEmail) Then
                    For j = 0 To strAdditionalEmail.Length - 1
                        ' Like the other checks, this compares additional entries untrimmed. An
                        ' entry with spaces around it never matches a sender address.
                        If strMessage.Headers.From.Address.ToString.ToLower = strAdditionalEmail(j).ToLower And Not strAdditionalEmail(j).ToLower = "" Then
                            CheckIntimationAndAcknowledgementPop3SSL(pop3Client.GetMessage(i))
                        End If
                    Next
                End If
            End If
        Next
        If blnManualRun = True Then
            MsgBox("Checking Mail Completed Successfully", MsgBoxStyle.Information)
        End If
' Completion and errors both reach End here, so the application exits after this check.
exit_Handler:
        End
        Exit Sub
        'Error Handling code
err_Handler:

        MsgBox(Err.Description)
        If flag = False Then
            MsgBox("Can not login to mailserver. Please check the Pop3 setting you have given for mail checking", MsgBoxStyle.Information)
        End If
        Resume exit_Handler
    End Sub
End Class
