<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReminderDetails
    Inherits System.Windows.Forms.Form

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
        Dim TextTipAppearance1 As FarPoint.Win.Spread.TipAppearance = New FarPoint.Win.Spread.TipAppearance
        Dim NumberCellType1 As FarPoint.Win.Spread.CellType.NumberCellType = New FarPoint.Win.Spread.CellType.NumberCellType
        Dim ComboBoxCellType1 As FarPoint.Win.Spread.CellType.ComboBoxCellType = New FarPoint.Win.Spread.CellType.ComboBoxCellType
        Dim ComboBoxCellType2 As FarPoint.Win.Spread.CellType.ComboBoxCellType = New FarPoint.Win.Spread.CellType.ComboBoxCellType
        Dim DateTimeCellType1 As FarPoint.Win.Spread.CellType.DateTimeCellType = New FarPoint.Win.Spread.CellType.DateTimeCellType
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReminderDetails))
        Dim NumberCellType2 As FarPoint.Win.Spread.CellType.NumberCellType = New FarPoint.Win.Spread.CellType.NumberCellType
        Me.sprReminder = New FarPoint.Win.Spread.FpSpread
        Me.sprReminder_Sheet1 = New FarPoint.Win.Spread.SheetView
        Me.btnViewAll = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        CType(Me.sprReminder, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sprReminder_Sheet1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'sprReminder
        '
        Me.sprReminder.About = "3.0.2004.2005"
        Me.sprReminder.AccessibleDescription = "sprReminder, Sheet1, Row 0, Column 0, "
        Me.sprReminder.BackColor = System.Drawing.SystemColors.Control
        Me.sprReminder.EditModeReplace = True
        Me.sprReminder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sprReminder.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        Me.sprReminder.Location = New System.Drawing.Point(2, 41)
        Me.sprReminder.Name = "sprReminder"
        Me.sprReminder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.sprReminder.Sheets.AddRange(New FarPoint.Win.Spread.SheetView() {Me.sprReminder_Sheet1})
        Me.sprReminder.Size = New System.Drawing.Size(834, 427)
        Me.sprReminder.TabIndex = 0
        TextTipAppearance1.BackColor = System.Drawing.SystemColors.Info
        TextTipAppearance1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TextTipAppearance1.ForeColor = System.Drawing.SystemColors.InfoText
        Me.sprReminder.TextTipAppearance = TextTipAppearance1
        Me.sprReminder.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        '
        'sprReminder_Sheet1
        '
        Me.sprReminder_Sheet1.Reset()
        Me.sprReminder_Sheet1.SheetName = "Sheet1"
        'Formulas and custom names must be loaded with R1C1 reference style
        Me.sprReminder_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1
        Me.sprReminder_Sheet1.ColumnCount = 6
        Me.sprReminder_Sheet1.RowCount = 50
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 0).Value = "ReminderID"
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 1).Value = "AssesseeNo"
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 2).Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 2).Value = "Assessee Name"
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 2).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 3).Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 3).Value = "Message to Disply"
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 3).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 4).Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 4).Value = "Date"
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 4).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 5).Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 5).Value = "Message display befor days"
        Me.sprReminder_Sheet1.ColumnHeader.Cells.Get(0, 5).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
        Me.sprReminder_Sheet1.ColumnHeader.DefaultStyle.BackColor = System.Drawing.Color.MintCream
        Me.sprReminder_Sheet1.ColumnHeader.DefaultStyle.Parent = "HeaderDefault"
        Me.sprReminder_Sheet1.ColumnHeader.Rows.Get(0).Height = 34.0!
        Me.sprReminder_Sheet1.Columns.Get(0).Label = "ReminderID"
        Me.sprReminder_Sheet1.Columns.Get(0).Visible = False
        Me.sprReminder_Sheet1.Columns.Get(0).Width = 32.0!
        NumberCellType1.DecimalPlaces = 0
        NumberCellType1.FixedPoint = False
        NumberCellType1.MaximumValue = 99999999999999.0R
        NumberCellType1.MinimumValue = 0.0R
        Me.sprReminder_Sheet1.Columns.Get(1).CellType = NumberCellType1
        Me.sprReminder_Sheet1.Columns.Get(1).Label = "AssesseeNo"
        Me.sprReminder_Sheet1.Columns.Get(1).Visible = False
        Me.sprReminder_Sheet1.Columns.Get(1).Width = 43.0!
        ComboBoxCellType1.ButtonAlign = FarPoint.Win.ButtonAlign.Right
        Me.sprReminder_Sheet1.Columns.Get(2).CellType = ComboBoxCellType1
        Me.sprReminder_Sheet1.Columns.Get(2).Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sprReminder_Sheet1.Columns.Get(2).Label = "Assessee Name"
        Me.sprReminder_Sheet1.Columns.Get(2).Width = 301.0!
        ComboBoxCellType2.ButtonAlign = FarPoint.Win.ButtonAlign.Right
        ComboBoxCellType2.Editable = True
        Me.sprReminder_Sheet1.Columns.Get(3).CellType = ComboBoxCellType2
        Me.sprReminder_Sheet1.Columns.Get(3).Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sprReminder_Sheet1.Columns.Get(3).Label = "Message to Disply"
        Me.sprReminder_Sheet1.Columns.Get(3).Width = 278.0!
        DateTimeCellType1.Calendar = CType(resources.GetObject("DateTimeCellType1.Calendar"), System.Globalization.Calendar)
        DateTimeCellType1.CalendarDayFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DateTimeCellType1.CalendarSurroundingDaysColor = System.Drawing.SystemColors.GrayText
        DateTimeCellType1.DateDefault = New Date(2014, 2, 10, 17, 48, 19, 0)
        DateTimeCellType1.TimeDefault = New Date(2014, 2, 10, 17, 48, 19, 0)
        Me.sprReminder_Sheet1.Columns.Get(4).CellType = DateTimeCellType1
        Me.sprReminder_Sheet1.Columns.Get(4).Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sprReminder_Sheet1.Columns.Get(4).Label = "Date"
        Me.sprReminder_Sheet1.Columns.Get(4).Width = 72.0!
        NumberCellType2.DecimalPlaces = 0
        NumberCellType2.FixedPoint = False
        NumberCellType2.MaximumValue = 99999999999999.0R
        NumberCellType2.MinimumValue = 0.0R
        Me.sprReminder_Sheet1.Columns.Get(5).CellType = NumberCellType2
        Me.sprReminder_Sheet1.Columns.Get(5).Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sprReminder_Sheet1.Columns.Get(5).Label = "Message display befor days"
        Me.sprReminder_Sheet1.Columns.Get(5).Width = 122.0!
        Me.sprReminder_Sheet1.GrayAreaBackColor = System.Drawing.Color.MintCream
        Me.sprReminder_Sheet1.RowHeader.Columns.Default.Resizable = True
        Me.sprReminder_Sheet1.RowHeader.DefaultStyle.BackColor = System.Drawing.Color.MintCream
        Me.sprReminder_Sheet1.RowHeader.DefaultStyle.Parent = "RowHeaderDefault"
        Me.sprReminder_Sheet1.SheetCornerStyle.BackColor = System.Drawing.Color.MintCream
        Me.sprReminder_Sheet1.SheetCornerStyle.Parent = "CornerDefault"
        Me.sprReminder_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1
        '
        'btnViewAll
        '
        Me.btnViewAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewAll.Location = New System.Drawing.Point(2, 8)
        Me.btnViewAll.Name = "btnViewAll"
        Me.btnViewAll.Size = New System.Drawing.Size(87, 26)
        Me.btnViewAll.TabIndex = 1
        Me.btnViewAll.Text = "View All"
        Me.btnViewAll.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Location = New System.Drawing.Point(190, 8)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(89, 26)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.Location = New System.Drawing.Point(92, 8)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(96, 26)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Save Details"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'frmReminderDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.ClientSize = New System.Drawing.Size(837, 480)
        Me.Controls.Add(Me.sprReminder)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnViewAll)
        Me.Name = "frmReminderDetails"
        Me.Text = "GalreRen Reminder"
        CType(Me.sprReminder, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sprReminder_Sheet1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents sprReminder As FarPoint.Win.Spread.FpSpread
    Friend WithEvents sprReminder_Sheet1 As FarPoint.Win.Spread.SheetView
    Friend WithEvents btnViewAll As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
End Class
