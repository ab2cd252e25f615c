Imports System.Resources
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Drawing
Imports System.Security.Cryptography.X509Certificates
Imports smtpop.MailMessage
Imports System.Net.Mail

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a settings window for checking mail by subject prefix, with a choice between Outlook
    ''' and a POP3 account. InitializeComponent creates every control, then nests the POP3 host,
    ''' port, user, password and provider fields in grpPop3, which itself sits inside GroupBox1.
    ''' Three prefix boxes, an additional email box and a date mask sit above that group, and
    ''' lblStatus sits below it. Layout is suspended for each container while children are added,
    ''' then resumed, so positions settle once. Two radio buttons pick the mail source, and two
    ''' buttons start a check.
    ''' </summary>
    Dim blnManualRun As Boolean

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Controls exist only after InitializeComponent, so any setup that reads them belongs after
    ''' that call.
    ''' </summary>
    Public Sub New()
        ' The base Form is constructed before any child control is created and added to it.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only when called from Dispose, not from the finalizer, because
        ' managed objects may already be finalized on that path.
        If disposing Then
            ' The designer code here never assigns components, so it can still be Nothing at
            ' disposal; this check keeps Dispose from throwing in that case.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form is disposed after the component list, on both the disposing and finalizer
        ' paths.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnCheckMail = New System.Windows.Forms.Button
        Me.lblName = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtAdditionalEmail = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.grpPop3 = New System.Windows.Forms.GroupBox
        Me.cboMailOn = New System.Windows.Forms.ComboBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.txtPop3Host = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtITRVReceipt = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.mskSearchDate = New System.Windows.Forms.MaskedTextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtITRV = New System.Windows.Forms.TextBox
        Me.txtIntimation = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblNote = New System.Windows.Forms.Label
        Me.optOutlook = New System.Windows.Forms.RadioButton
        Me.optPop3 = New System.Windows.Forms.RadioButton
        Me.btnCheckPop3Mail = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.grpPop3.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCheckMail
        '
        Me.btnCheckMail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCheckMail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCheckMail.Location = New System.Drawing.Point(65, 386)
        Me.btnCheckMail.Name = "btnCheckMail"
        Me.btnCheckMail.Size = New System.Drawing.Size(194, 25)
        Me.btnCheckMail.TabIndex = 0
        Me.btnCheckMail.Text = "Check Outlook Mail Items"
        Me.btnCheckMail.UseVisualStyleBackColor = True
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(211, 4)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(0, 13)
        Me.lblName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Navy
        Me.Label1.Location = New System.Drawing.Point(250, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(261, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Will check mail item whose subject start with"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Navy
        Me.Label2.Location = New System.Drawing.Point(137, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Mail Type"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtAdditionalEmail)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.grpPop3)
        Me.GroupBox1.Controls.Add(Me.txtITRVReceipt)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.lblStatus)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.mskSearchDate)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.txtITRV)
        Me.GroupBox1.Controls.Add(Me.txtIntimation)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 20)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(517, 360)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Configuration Setting"
        '
        'txtAdditionalEmail
        '
        Me.txtAdditionalEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAdditionalEmail.Location = New System.Drawing.Point(253, 130)
        Me.txtAdditionalEmail.Name = "txtAdditionalEmail"
        Me.txtAdditionalEmail.Size = New System.Drawing.Size(258, 20)
        Me.txtAdditionalEmail.TabIndex = 20
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.Navy
        Me.Label7.Location = New System.Drawing.Point(14, 130)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(97, 13)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "Additional Email"
        '
        'grpPop3
        '
        Me.grpPop3.Controls.Add(Me.cboMailOn)
        Me.grpPop3.Controls.Add(Me.Label16)
        Me.grpPop3.Controls.Add(Me.txtPassword)
        Me.grpPop3.Controls.Add(Me.txtUserID)
        Me.grpPop3.Controls.Add(Me.txtPort)
        Me.grpPop3.Controls.Add(Me.txtPop3Host)
        Me.grpPop3.Controls.Add(Me.Label15)
        Me.grpPop3.Controls.Add(Me.Label14)
        Me.grpPop3.Controls.Add(Me.Label13)
        Me.grpPop3.Controls.Add(Me.Label12)
        Me.grpPop3.Location = New System.Drawing.Point(6, 198)
        Me.grpPop3.Name = "grpPop3"
        Me.grpPop3.Size = New System.Drawing.Size(504, 132)
        Me.grpPop3.TabIndex = 17
        Me.grpPop3.TabStop = False
        Me.grpPop3.Text = "Pop3 Setting"
        '
        'cboMailOn
        '
        Me.cboMailOn.FormattingEnabled = True
        Me.cboMailOn.Items.AddRange(New Object() {"Yahoo", "Gmail", "MSN", "AOL", "Rediff", "Netscape", "Supanet", "Other"})
        Me.cboMailOn.Location = New System.Drawing.Point(217, 11)
        Me.cboMailOn.Name = "cboMailOn"
        Me.cboMailOn.Size = New System.Drawing.Size(169, 21)
        Me.cboMailOn.TabIndex = 16
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.ForeColor = System.Drawing.Color.Navy
        Me.Label16.Location = New System.Drawing.Point(127, 15)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(61, 13)
        Me.Label16.TabIndex = 15
        Me.Label16.Text = "Email On:"
        '
        'txtPassword
        '
        Me.txtPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPassword.Location = New System.Drawing.Point(217, 106)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(258, 20)
        Me.txtPassword.TabIndex = 14
        '
        'txtUserID
        '
        Me.txtUserID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUserID.Location = New System.Drawing.Point(217, 84)
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(258, 20)
        Me.txtUserID.TabIndex = 13
        '
        'txtPort
        '
        Me.txtPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPort.Location = New System.Drawing.Point(217, 62)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(258, 20)
        Me.txtPort.TabIndex = 12
        '
        'txtPop3Host
        '
        Me.txtPop3Host.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPop3Host.Location = New System.Drawing.Point(217, 38)
        Me.txtPop3Host.Name = "txtPop3Host"
        Me.txtPop3Host.Size = New System.Drawing.Size(258, 20)
        Me.txtPop3Host.TabIndex = 11
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.ForeColor = System.Drawing.Color.Navy
        Me.Label15.Location = New System.Drawing.Point(127, 110)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(61, 13)
        Me.Label15.TabIndex = 10
        Me.Label15.Text = "Password"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.ForeColor = System.Drawing.Color.Navy
        Me.Label14.Location = New System.Drawing.Point(127, 88)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(50, 13)
        Me.Label14.TabIndex = 9
        Me.Label14.Text = "User ID"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.Color.Navy
        Me.Label13.Location = New System.Drawing.Point(127, 66)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(54, 13)
        Me.Label13.TabIndex = 8
        Me.Label13.Text = "Port No."
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.Color.Navy
        Me.Label12.Location = New System.Drawing.Point(127, 42)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(66, 13)
        Me.Label12.TabIndex = 7
        Me.Label12.Text = "Pop3 Host"
        '
        'txtITRVReceipt
        '
        Me.txtITRVReceipt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtITRVReceipt.Location = New System.Drawing.Point(253, 103)
        Me.txtITRVReceipt.Name = "txtITRVReceipt"
        Me.txtITRVReceipt.Size = New System.Drawing.Size(258, 20)
        Me.txtITRVReceipt.TabIndex = 16
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.Navy
        Me.Label11.Location = New System.Drawing.Point(14, 106)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(158, 13)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "3. CPC E-Receipt of ITR-V"
        '
        'lblStatus
        '
        Me.lblStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStatus.Location = New System.Drawing.Point(5, 333)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(506, 22)
        Me.lblStatus.TabIndex = 14
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label10
        '
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Location = New System.Drawing.Point(0, 194)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(517, 1)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Label10"
        '
        'mskSearchDate
        '
        Me.mskSearchDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.mskSearchDate.Location = New System.Drawing.Point(256, 171)
        Me.mskSearchDate.Mask = "##/##/####"
        Me.mskSearchDate.Name = "mskSearchDate"
        Me.mskSearchDate.Size = New System.Drawing.Size(92, 20)
        Me.mskSearchDate.TabIndex = 12
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.Navy
        Me.Label9.Location = New System.Drawing.Point(14, 173)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(194, 13)
        Me.Label9.TabIndex = 11
        Me.Label9.Text = "4. Check outlook items from date"
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Location = New System.Drawing.Point(0, 167)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(517, 1)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "Label8"
        '
        'txtITRV
        '
        Me.txtITRV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtITRV.Location = New System.Drawing.Point(253, 77)
        Me.txtITRV.Name = "txtITRV"
        Me.txtITRV.Size = New System.Drawing.Size(258, 20)
        Me.txtITRV.TabIndex = 9
        '
        'txtIntimation
        '
        Me.txtIntimation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtIntimation.Location = New System.Drawing.Point(253, 50)
        Me.txtIntimation.Name = "txtIntimation"
        Me.txtIntimation.Size = New System.Drawing.Size(258, 20)
        Me.txtIntimation.TabIndex = 8
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.Navy
        Me.Label6.Location = New System.Drawing.Point(14, 79)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(223, 13)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "2. ITR-V (e-Return Acknowledgement)"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.Color.Navy
        Me.Label5.Location = New System.Drawing.Point(14, 53)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(105, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "1. CPC Intimation"
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Location = New System.Drawing.Point(243, 39)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(1, 128)
        Me.Label4.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Location = New System.Drawing.Point(0, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(517, 1)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Label3"
        '
        'lblNote
        '
        Me.lblNote.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNote.ForeColor = System.Drawing.Color.Maroon
        Me.lblNote.Location = New System.Drawing.Point(17, 415)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(530, 37)
        Me.lblNote.TabIndex = 5
        Me.lblNote.Text = "Note : If during checking mail if Outolook will popup msg to Allow access to exte" & _
            "rnal program then allow it for at least 10 Min."
        '
        'optOutlook
        '
        Me.optOutlook.AutoSize = True
        Me.optOutlook.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optOutlook.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optOutlook.Location = New System.Drawing.Point(65, 0)
        Me.optOutlook.Name = "optOutlook"
        Me.optOutlook.Size = New System.Drawing.Size(150, 17)
        Me.optOutlook.TabIndex = 6
        Me.optOutlook.TabStop = True
        Me.optOutlook.Text = "Using Outlook for Mail"
        Me.optOutlook.UseVisualStyleBackColor = True
        '
        'optPop3
        '
        Me.optPop3.AutoSize = True
        Me.optPop3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optPop3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optPop3.Location = New System.Drawing.Point(285, 0)
        Me.optPop3.Name = "optPop3"
        Me.optPop3.Size = New System.Drawing.Size(133, 17)
        Me.optPop3.TabIndex = 7
        Me.optPop3.TabStop = True
        Me.optPop3.Text = "Using Pop3 Setting"
        Me.optPop3.UseVisualStyleBackColor = True
        '
        'btnCheckPop3Mail
        '
        Me.btnCheckPop3Mail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCheckPop3Mail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCheckPop3Mail.Location = New System.Drawing.Point(299, 387)
        Me.btnCheckPop3Mail.Name = "btnCheckPop3Mail"
        Me.btnCheckPop3Mail.Size = New System.Drawing.Size(194, 25)
        Me.btnCheckPop3Mail.TabIndex = 8
        Me.btnCheckPop3Mail.Text = "Check Pop3 Mail Items"
        Me.btnCheckPop3Mail.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(587, 447)
        Me.Controls.Add(Me.btnCheckPop3Mail)
        Me.Controls.Add(Me.optPop3)
        Me.Controls.Add(Me.optOutlook)
        Me.Controls.Add(Me.lblNote)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.btnCheckMail)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "GalreRen Document Manager"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.grpPop3.ResumeLayout(False)
        Me.grpPop3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region
    ''' <summary>
    ''' These fields stay Nothing until InitializeComponent runs. WithEvents lets Handles clauses
    ''' bind to them, so renaming one must match the name the designer code assigns.
    ''' </summary>
    Friend WithEvents btnCheckMail As System.Windows.Forms.Button
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtITRV As System.Windows.Forms.TextBox
    Friend WithEvents txtIntimation As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblNote As System.Windows.Forms.Label
    ''' <summary>
    ''' The "##/##/####" mask accepts only digits in those slots, so the Text holds literal slashes
    ''' and may contain prompt gaps if the user leaves digits unfilled.
    ''' </summary>
    Friend WithEvents mskSearchDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtITRVReceipt As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    ''' <summary>
    ''' Because grpPop3 is a child of GroupBox1, hiding or disabling it affects only the POP3 fields
    ''' and leaves the prefix and date inputs usable.
    ''' </summary>
    Friend WithEvents grpPop3 As System.Windows.Forms.GroupBox
    Friend WithEvents optOutlook As System.Windows.Forms.RadioButton
    Friend WithEvents optPop3 As System.Windows.Forms.RadioButton
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    ''' <summary>
    ''' The drop-down keeps the default editable style, so Text may hold a typed value that is not
    ''' among its eight preset items.
    ''' </summary>
    Friend WithEvents cboMailOn As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    ''' <summary>
    ''' PasswordChar is ChrW(42), an asterisk, which masks only the display; Text still returns the
    ''' typed password.
    ''' </summary>
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents txtPop3Host As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents btnCheckPop3Mail As System.Windows.Forms.Button
    Friend WithEvents txtAdditionalEmail As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
End Class
