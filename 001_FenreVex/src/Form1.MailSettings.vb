' Fills and toggles the form's mail-settings controls. Picking a provider in the combo box puts a
' preset host and port into the text boxes and blanks the user ID and password. The two radio
' buttons swap which check button, settings group and note are visible. The POP3 check button
' calls CheckMailIMAPSSL with 1.
Imports System.Web.Mail
Imports System.Security.Cryptography
Imports OpenPop
Imports OpenPop.Pop3
Imports ImapX
Imports ImapX.Enums
Imports System.Net.Mime.MediaTypeNames
Imports System.Web

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub cboMailOn_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMailOn.SelectedIndexChanged
        Dim strMail As String
        strMail = cboMailOn.Text
        ' Select Case compares strings exactly, and case-sensitively under the default Option
        ' Compare Binary. A text that matches no case, such as a typed-in name, leaves all four
        ' boxes unchanged.
        Select Case strMail
            Case Is = "Yahoo"
                txtPop3Host.Text = "pop.mail.yahoo.co.in"
                txtPort.Text = "110"
                txtUserID.Text = ""
                txtPassword.Text = ""
            Case Is = "Gmail"
                txtPop3Host.Text = "pop.gmail.com"
                txtPort.Text = "995"
                txtUserID.Text = ""
                txtPassword.Text = ""
            Case Is = "MSN"
                txtPop3Host.Text = "pop3.email.msn.com"
                txtPort.Text = ""
                txtUserID.Text = ""
                txtPassword.Text = ""
            Case Is = "AOL"
                txtPop3Host.Text = "imap.aol.com"
                txtPort.Text = "143"
                txtUserID.Text = ""
                txtPassword.Text = ""
            Case Is = "Rediff"
                txtPop3Host.Text = "pop.rediffmail.com"
                txtPort.Text = "110"
                txtUserID.Text = ""
                txtPassword.Text = ""
            Case Is = "Netscape"
                txtPop3Host.Text = "pop.3.isp.netscape.com"
                txtPort.Text = "110"
                txtUserID.Text = ""
                txtPassword.Text = ""
            Case Is = "Supanet"
                txtPop3Host.Text = "pop.supanet.com"
                txtPort.Text = "110"
                txtUserID.Text = ""
                txtPassword.Text = ""
            ' Other also blanks host and port, so both must be typed by hand.
            Case Is = "Other"
                txtPop3Host.Text = ""
                txtPort.Text = ""
                txtUserID.Text = ""
                txtPassword.Text = ""
        End Select
    End Sub

    Private Sub optOutlook_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOutlook.CheckedChanged
        ' CheckedChanged fires on unchecking as well, so the guard lets only a check change the
        ' layout.
        If optOutlook.Checked = True Then
            btnCheckMail.Visible = True
            btnCheckPop3Mail.Visible = False
            grpPop3.Visible = False
            lblNote.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Inverse of the Outlook handler: it shows the POP3 button and group and hides the Outlook
    ''' button and note.
    ''' </summary>
    Private Sub optPop3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPop3.CheckedChanged
        If optPop3.Checked = True Then
            btnCheckMail.Visible = False
            btnCheckPop3Mail.Visible = True
            grpPop3.Visible = True
            lblNote.Visible = False
        End If
    End Sub

    Private Sub btnCheckPop3Mail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckPop3Mail.Click

        CheckMailIMAPSSL(1)

    End Sub
End Class
