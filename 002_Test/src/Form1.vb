' Builds a combined PDF preview from an XML file whose path comes in as the first command-line
' argument. The load handler hides the form and parses the XML. It then prepares shared state in
' the form's fields (tick image, Times-Bold font, namespace manager) and calls thirty page
' routines in fixed order. Afterwards it merges into "Complete ITR5.pdf" in the startup folder.
' Only when that file exists are the thirty intermediate files named in fileName deleted and the
' result opened.
Imports System.Xml
Imports iTextSharp.text.pdf
Imports iTextSharp.text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Dim xmlFile As String
    Dim xmlDoc As XmlDocument
    ''' <summary>
    ''' Tick image is expected beside the executable; GetInstance in Form1_Load reads it from here.
    ''' </summary>
    Dim imgPath = System.IO.Path.Combine(Application.StartupPath, "tick_mark.png")

    ''' <summary>
    ''' Equals the "ITRForm" prefix registered on nsmgr, followed by the colon.
    ''' </summary>
    Dim strITRForm As String = "ITRForm:"
    Dim nodeList As XmlNodeList
    ''' <summary>
    ''' Thirty names, matching the thirty LoadPage calls; each is deleted from the startup folder
    ''' after a successful merge.
    ''' </summary>
    Dim fileName() As String = {"new1.pdf", "new2.pdf", "new3.pdf", "new4.pdf", "new5.pdf", "new6.pdf", "new7.pdf", "new8.pdf", "new9.pdf", "new10.pdf", _
                                "new11.pdf", "new12.pdf", "new13.pdf", "new14.pdf", "new15.pdf", "new16.pdf", "new17.pdf", "new18.pdf", "new19.pdf", "new20.pdf", _
                                "new21.pdf", "new22.pdf", "new23.pdf", "new24.pdf", "new25.pdf", "new26.pdf", "new27.pdf", "new28.pdf", "new29.pdf", "new30.pdf"}
    Dim nsmgr As XmlNamespaceManager
    Dim fontSize As Integer
    ''' <summary>
    ''' Built-in Times-Bold with the Cp1252 encoding, not embedded in the output.
    ''' </summary>
    Dim bf As BaseFont = BaseFont.CreateFont("Times-Bold", "Cp1252", False)

    Dim img As iTextSharp.text.Image
    Dim text As String
    Dim countryTotal1, countryTotal2, countryTotal3, countryTotal4 As String
    Dim para As Paragraph
    Dim newFile As String
    Dim oldFile As String = Application.StartupPath & "\ITR5.pdf"
    Dim fileStr = Application.StartupPath & "\new"

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(44, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(165, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Generating Preview"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 49)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Hidden at once so only the finished PDF is shown; the form exists just to host this run.
        Me.Hide()

        Dim args As String() = Environment.GetCommandLineArgs

        ' Index 0 is the executable itself, so the XML path must be the first real argument; with
        ' no argument this indexing throws.
        xmlFile = args(1)

        xmlDoc = New XmlDocument
        xmlDoc.Load(xmlFile)

        img = Image.GetInstance(imgPath)
        ' Fits the tick inside an 8 by 8 point box, keeping its aspect ratio.
        img.ScaleToFit(8.0F, 8.0F)
        img.Alignment = Image.MIDDLE_ALIGN
        ' A document without a root element stops the run before any namespace or page work.
        If xmlDoc.DocumentElement Is Nothing Then
            MessageBox.Show("Invalid or Blank XML File, Could not Load File")
            Exit Sub
        Else
            ' XPath queries need these prefixes registered; the prefix names, not the document's
            ' own prefixes, are what queries must use.
            nsmgr = New XmlNamespaceManager(xmlDoc.NameTable)
            nsmgr.AddNamespace("ITRForm", "http://incometaxindiaefiling.gov.in/Corpmaster")
            nsmgr.AddNamespace("ITR5FORM", "http://incometaxindiaefilling.gov.in/ITR5")
        End If

        ' Order matters: the shared fields above must all be set before these calls.
        LoadPage1()
        LoadPage2()
        LoadPage3()
        LoadPage4()
        LoadPage5()
        LoadPage6()
        LoadPage7()
        LoadPage8()
        LoadPage9()
        LoadPage10()
        LoadPage11()
        LoadPage12()
        LoadPage13()
        LoadPage14()
        LoadPage15()
        LoadPage16()
        LoadPage17()
        LoadPage18()
        LoadPage19()
        LoadPage20()
        LoadPage21()
        LoadPage22()
        LoadPage23()
        LoadPage24()
        LoadPage25()
        LoadPage26()
        LoadPage27()
        LoadPage28()
        LoadPage29()
        LoadPage30()

        CombineMultiplePDFs(Application.StartupPath & "\Complete ITR5.pdf")

        ' Cleanup and launch depend on the merged file existing, so a failed merge leaves the
        ' per-page files in place for inspection.
        If System.IO.File.Exists(Application.StartupPath & "\Complete ITR5.pdf") Then

            Dim f As String

            For Each f In fileName
                System.IO.File.Delete(Application.StartupPath & "\" & f)
            Next

            ' Opens the PDF with whatever program the system associates with that file type.
            Process.Start(Application.StartupPath & "\Complete ITR5.pdf")

        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Maps a two-digit state code to its upper-case name. Matching is exact string comparison, so
    ''' "09" gives "DELHI" but "9" falls to Case Else. Unknown codes return the string "99" rather
    ''' than a name, while "99" itself returns "OTHERS".
    ''' </summary>
    Public Function DecodeState(ByVal strStateCode As String) As String
        Select Case strStateCode
            Case "01"
                Return "ANDAMAN AND NICOBAR ISLANDS"
            Case "02"
                Return "ANDHRA PRADESH"
            Case "03"
                Return "ARUNACHAL PRADESH"
            Case "04"
                Return "ASSAM"
            Case "05"
                Return "BIHAR"
            Case "06"
                Return "CHANDIGARH"
            Case "07"
                Return "DADRA AND NAGAR HAVELI"
            Case "08"
                Return "DAMAN AND DIU"
            Case "09"
                Return "DELHI"
            Case "10"
                Return "GOA"
            Case "11"
                Return "GUJARAT"
            Case "12"
                Return "HARYANA"
            Case "13"
                Return "HIMACHAL PRADESH"
            Case "14"
                Return "JAMMU AND KASHMIR"
            Case "15"
                Return "KARNATAKA"
            Case "16"
                Return "KERALA"
            Case "17"
                Return "LAKHSWADEEP"
            Case "18"
                Return "MADHYA PRADESH"
            Case "19"
                Return "MAHARASHTRA"
            Case "20"
                Return "MANIPUR"
            Case "21"
                Return "MEGHALAYA"
            Case "22"
                Return "MIZORAM"
            Case "23"
                Return "NAGALAND"
            Case "24"
                Return "ORISSA"
            Case "25"
                Return "PONDICHERRY"
            Case "26"
                Return "PUNJAB"
            Case "27"
                Return "RAJASTHAN"
            Case "28"
                Return "SIKKIM"
            Case "29"
                Return "TAMILNADU"
            Case "30"
                Return "TRIPURA"
            Case "31"
                Return "UTTAR PRADESH"
            Case "32"
                Return "WEST BENGAL"
            Case "33"
                Return "CHHATTISGARH"
            Case "34"
                Return "UTTARANCHAL"
            Case "35"
                Return "JHARKHAND"
            Case "99"
                Return "OTHERS"
            Case Else
                Return "99"
        End Select
    End Function

End Class
