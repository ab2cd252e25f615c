' Scans Outlook for mails received after the date in mskSearchDate, either from three fixed
' tax-department senders or from the comma-separated addresses in txtAdditionalEmail, and files
' each match through the shared CheckIntimationAndAcknowledgementPop3SSLIMAP step.
' CheckOutlookMail logs on to MAPI, walks every top-level store with RecursiveCheckMail, then
' scans the default inbox itself. Each matching mail is saved to a temporary .eml file and loaded
' into a CDO message before it is passed on. After a run with no error, the search date in
' DocumentSetting is set to today and the application ends.
Imports ImapX
Imports ImapX.Enums
Imports OpenPop.Pop3
Imports OpenPop.Mime
Imports System.Net.Mail
Imports System.Globalization
Imports smtpop
Imports System.ComponentModel
Imports OleDb
Imports OleDb.OleDbDataAdapter
Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Security.Cryptography
Imports <xmlns:flickr="flickr.photos.search">
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Text.Encoding
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub RecursiveCheckMail(ByVal oFld As Microsoft.Office.Interop.Outlook.Folder)
        ' An item that is not a MailItem, such as a meeting request, is passed over. Any error ends
        ' the scan of this folder and returns silently to the caller.
        On Error GoTo Err_trap
        ' c counts down over the mail items and is then reused as the subfolder index; Outlook
        ' collections are 1-based.
        Dim c As Long
        Dim ichk As Int16
        Dim strAdd() As String
        Dim oFld1 As Outlook.Folder
        ' The list is split again on every call, once per folder visited; an empty box leaves
        ' strAdd as Nothing, so only the fixed senders are matched.
        If txtAdditionalEmail.Text.Trim <> "" Then
            strAdd = txtAdditionalEmail.Text.Split(",")
        End If
        Dim oitms As Outlook.Items
        ' Only a folder with no subfolders has its own items scanned; a folder that has subfolders
        ' is only descended into, so mails kept directly in it are not checked here.
        If oFld.Folders.Count = 0 Then
            lblStatus.Text = "Checking Mails in Folder " & oFld.Name
            If oFld.Items.Count > 0 Then
                oitms = oFld.Items
                c = oitms.Count
                While c >= 1
                    Dim mail As Outlook.MailItem = TryCast(oitms(c), Outlook.MailItem)
                    ' This date test also accepts mails received exactly at the search date, and
                    ' the additional addresses below are compared with case, unlike the inbox pass
                    ' in CheckOutlookMail.
                    If Not IsNothing(mail) AndAlso mail.ReceivedTime >= CDate(mskSearchDate.Text) Then
                        If mail.SenderEmailAddress.ToLower = "intimations@cpc.gov.in" Or mail.SenderEmailAddress.ToLower = "donotreply@incometaxindiaefiling.gov.in" Or mail.SenderEmailAddress.ToLower = "donotreply@incometaxindia.gov.in" Then
                            CheckIntimationAndAcknowledgement(mail)
                        Else
                            If Not IsNothing(strAdd) Then
                                ' Each matching entry files the mail again, so an address typed
                                ' twice in the list files the same mail twice; blank entries from
                                ' doubled commas never match.
                                For ichk = 0 To strAdd.Length - 1
                                    If mail.SenderEmailAddress.Trim = strAdd(ichk).Trim And strAdd(ichk).Trim <> "" Then
                                        CheckIntimationAndAcknowledgement(mail)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    c = c - 1
                End While
            End If
        Else
            For c = 1 To oFld.Folders.Count
                oFld1 = oFld.Folders.Item(c)
                ' Select Case does not fall through, so folders named in the empty cases,
                ' Suggested Contacts through Drafts, are skipped together with their subfolders,
                ' while Inbox and every other name are descended into.
                Select Case oFld1.Name
                    Case "Suggested Contacts"
                    Case "Deleted Items"
                    Case "Sent Items"
                    Case "Calendar"
                    Case "Contacts"
                    Case "Journal"
                    Case "Notes"
                    Case "Outbox"
                    Case "RSS Feeds"
                    Case "Tasks"
                    Case "Search Folders"
                    Case "Drafts"
                    Case "Inbox"
                        lblStatus.Text = "Checking Folder: " + oFld1.Name
                        RecursiveCheckMail(oFld1)
                    Case Else
                        lblStatus.Text = "Checking Folder: " + oFld1.Name
                        RecursiveCheckMail(oFld1)
                End Select
            Next
        End If
Exit_Proc:
        Exit Sub
Err_trap:
        Resume Exit_Proc
    End Sub
    Private Sub CheckOutlookMail()
        On Error GoTo Err_trap
        If blnManualRun = True Then
            MsgBox("Mail checking startted ...Please wait", MsgBoxStyle.Information + MsgBoxStyle.OkCancel)
        End If

        Dim oApp1 As New Outlook.Application
        Dim c As Double
        Dim oNs As Outlook.NameSpace
        Dim oFld As Outlook.Folder
        Dim oItms As Outlook.Items
        Dim ichk As Int16
        Dim strAdd() As String
        oNs = oApp1.GetNamespace("MAPI")

        ' The session is logged on before any folder is read and is logged off on both the success
        ' path and the error path.
        oNs.Logon()

        For c = 1 To oNs.Folders.Count
            oFld = oNs.Folders.Item(c)
            lblStatus.Text = "Checking Folder: " + oFld.Name
            RecursiveCheckMail(oFld)
        Next

        ' The default inbox is scanned again here even when it has subfolders; when it has none,
        ' its mails were already checked by the recursive pass and a match can be filed a second
        ' time.
        oFld = oNs.GetDefaultFolder(OlDefaultFolders.olFolderInbox)
        If txtAdditionalEmail.Text.Trim <> "" Then
            strAdd = txtAdditionalEmail.Text.Split(",")
        End If
        oItms = oFld.Items
        lblStatus.Text = "Checking Mails in Folder " & oFld.Name
        ' An item that is not a mail is passed over; any failing statement, a search date that
        ' reads as no date or a failed update, goes to Err_trap, which says so, and the search
        ' date stays.
        On Error GoTo Err_trap
        c = oItms.Count
        While c >= 1
            Dim mail As Outlook.MailItem = TryCast(oItms(c), Outlook.MailItem)
            ' Only mails received strictly after the search date count here, and additional
            ' addresses match regardless of case.
            If Not IsNothing(mail) AndAlso mail.ReceivedTime > CDate(mskSearchDate.Text) Then
                If mail.SenderEmailAddress.ToLower = "intimations@cpc.gov.in" Or mail.SenderEmailAddress.ToLower = "donotreply@incometaxindiaefiling.gov.in" Or mail.SenderEmailAddress.ToLower = "donotreply@incometaxindia.gov.in" Then
                    CheckIntimationAndAcknowledgement(mail)
                Else
                    If Not IsNothing(strAdd) Then
                        For ichk = 0 To strAdd.Length - 1
                            If mail.SenderEmailAddress.Trim.ToLower = strAdd(ichk).Trim.ToLower And strAdd(ichk).Trim.ToLower <> "" Then
                                CheckIntimationAndAcknowledgement(mail)
                            End If
                        Next
                    End If
                End If
            End If
            c = c - 1
        End While
        lblStatus.Text = "Checking Completed"
        If blnManualRun = True Then
            MsgBox("Checking Mail Completed Successfully", MsgBoxStyle.Information)
        End If
        Dim cmdUpdate As OleDbCommand
        ' The date is written only when every step above succeeded, so after a failed run the next
        ' run starts again from the old date. The format is fixed as day/month/year, while CDate
        ' above reads the masked text by the current culture.
        strSql = "Update DocumentSetting Set SearchDate='" & Date.Today.ToString("dd/MM/yyyy") & "'"
        cmdUpdate = New OleDbCommand(strSql, cnAssessee)
        cmdUpdate.ExecuteNonQuery()

        ' After logoff, End stops the whole application, so Exit Sub is never reached and a
        ' successful run closes the form.
        oNs.Logoff()

        End
        Exit Sub
Err_trap:
        ' The error is shown and the session is logged off if one was opened; SearchDate is left
        ' unchanged and the application keeps running.
        MsgBox(Err.Description)
        If Not IsNothing(oNs) Then oNs.Logoff()
    End Sub
    Private Sub btnCheckMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckMail.Click
        CheckOutlookMail()

    End Sub
    ''' <summary>
    ''' Files an Outlook mail as the IMAP reader files its mail: it is saved as Test.eml, loaded
    ''' into a CDO message and handed to the same filing step, then the file is deleted.
    ''' </summary>
    Private Sub CheckIntimationAndAcknowledgement(ByVal mail As Outlook.MailItem)
        Dim mess As New CDO.MessageClass
        Dim MStream As ADODB.Stream
        ' CreateDirectory does nothing when the folder already exists, so SaveAs always has a
        ' target folder.
        System.IO.Directory.CreateDirectory(DBPath & "Document Manager")
        mail.SaveAs(DBPath & "Document Manager\Test.eml", Outlook.OlSaveAsType.olMHTML)
        MStream = mess.GetStream
        MStream.Type = ADODB.StreamTypeEnum.adTypeText
        ' The saved file is read as text into the message's own stream; after Flush, mess holds
        ' that content when it is passed on together with the plain body.
        MStream.LoadFromFile(DBPath & "Document Manager\Test.eml")
        MStream.Flush()
        CheckIntimationAndAcknowledgementPop3SSLIMAP(mess, mail.Body)
        ' The fixed file name means each call overwrites the previous file; if the filing step
        ' throws, this delete is skipped and the file stays until the next call.
        System.IO.File.Delete(DBPath & "Document Manager\Test.eml")
    End Sub
End Class
