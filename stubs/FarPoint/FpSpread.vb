' Stand-in for the commercial grid FarPoint.Win.Spread (not to be had here): the grid control
' FpSpread, drawn by a DataGridView in virtual mode. The DataGridView asks the first sheet for
' every cell's text and hands a user's edits back to it; combo cells edit with a drop-down list
' whose closing raises ComboCloseUp.

Namespace FarPoint.Win.Spread

    Public Class SheetViewCollection
        Private ReadOnly owner As FpSpread
        Private ReadOnly list As New List(Of SheetView)

        Friend Sub New(owner As FpSpread)
            Me.owner = owner
        End Sub

        Public Sub AddRange(sheets As SheetView())
            For Each s As SheetView In sheets
                s.Owner = owner
                list.Add(s)
            Next
            owner.ApplyLayout()
        End Sub

        Friend ReadOnly Property First As SheetView
            Get
                Return If(list.Count > 0, list(0), Nothing)
            End Get
        End Property
    End Class

    ''' <summary>The grid control. It shows its first sheet.</summary>
    <DesignerCategory("Code")>
    Public Class FpSpread
        Inherits Control
        Implements ISupportInitialize

        Friend ReadOnly Grid As New SheetGrid
        Private initDepth As Integer

        ''' <summary>Raised when the drop-down list of a combo cell closes, after the cell holds
        ''' the item chosen.</summary>
        Public Event ComboCloseUp As EventHandler(Of EditorNotifyEventArgs)

        Public Sub New()
            Sheets = New SheetViewCollection(Me)
            With Grid
                .Dock = DockStyle.Fill
                .VirtualMode = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToOrderColumns = False
                .EnableHeadersVisualStyles = False
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
                .RowHeadersWidth = 44
                .ScrollBars = ScrollBars.Both
                .ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True
            End With
            AddHandler Grid.CellValueNeeded, AddressOf OnCellValueNeeded
            AddHandler Grid.CellValuePushed, AddressOf OnCellValuePushed
            AddHandler Grid.CellMouseClick, AddressOf OnCellMouseClick
            AddHandler Grid.CellEndEdit, AddressOf OnCellEndEdit
            AddHandler Grid.DataError, AddressOf OnDataError
            AddHandler Grid.RowPostPaint, AddressOf OnRowPostPaint
            AddHandler Grid.CellPainting, AddressOf OnCellPainting
            Controls.Add(Grid)
        End Sub

        Public ReadOnly Property Sheets As SheetViewCollection

        ' Settings kept as they are: the DataGridView already scrolls as needed, replaces a cell's
        ' text when a user starts typing in it, and shows cut-off text in a tip.
        Public Property About As String
        Public Property EditModeReplace As Boolean
        Public Property HorizontalScrollBarPolicy As ScrollBarPolicy
        Public Property VerticalScrollBarPolicy As ScrollBarPolicy
        Public Property TextTipAppearance As TipAppearance

        ''' <summary>
        ''' Only the first sheet added is ever drawn or edited, and every cell event below checks
        ''' against it. FarPoint Spread instead shows its active sheet, which can be changed.
        ''' </summary>
        Friend ReadOnly Property Sheet As SheetView
            Get
                Return Sheets.First
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            initDepth += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If initDepth > 0 Then initDepth -= 1
            ApplyLayout()
        End Sub

        ''' <summary>Makes the DataGridView match the sheet: columns, rows, headers, sizes, colours.</summary>
        Friend Sub ApplyLayout()
            If initDepth > 0 Then Return
            Dim s As SheetView = Sheet
            Dim columns As Integer = If(s Is Nothing, 0, s.ColumnCount)
            If Grid.IsCurrentCellInEditMode Then Grid.EndEdit()
            If columns = 0 Then Grid.Rows.Clear()
            While Grid.Columns.Count > columns
                Grid.Columns.RemoveAt(Grid.Columns.Count - 1)
            End While
            While Grid.Columns.Count < columns
                Dim gc As New DataGridViewColumn(New SpreadCell())
                gc.SortMode = DataGridViewColumnSortMode.NotSortable
                gc.ValueType = GetType(String)
                Grid.Columns.Add(gc)
            End While
            If s Is Nothing Then Return
            If columns > 0 AndAlso Grid.RowCount <> s.RowCount Then Grid.RowCount = s.RowCount

            For c As Integer = 0 To columns - 1
                Dim col As Column = s.Columns(c)
                Dim gc As DataGridViewColumn = Grid.Columns(c)
                gc.HeaderText = col.Label
                gc.Width = Math.Max(gc.MinimumWidth, CInt(col.Width))
                gc.Visible = col.Visible
                gc.DefaultCellStyle.Font = col.Font
                gc.DefaultCellStyle.WrapMode = If(col.Wraps, DataGridViewTriState.True, DataGridViewTriState.False)
                Dim h As HeaderCell = s.FindHeaderCell(0, c)
                gc.HeaderCell.Style.Font = If(h Is Nothing, Nothing, h.Font)
                gc.HeaderCell.Style.Alignment = If(h IsNot Nothing AndAlso h.VerticalAlignment = CellVerticalAlignment.Center,
                                                   DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.NotSet)
            Next

            If s.HeaderHeight > 0 Then Grid.ColumnHeadersHeight = Math.Max(4, CInt(s.HeaderHeight))
            If columns > 0 Then
                For Each pair As KeyValuePair(Of Integer, Single) In s.RowHeights
                    If pair.Key < Grid.RowCount Then Grid.Rows(pair.Key).Height = Math.Max(2, CInt(pair.Value))
                Next
            End If
            Grid.ColumnHeadersDefaultCellStyle.BackColor = s.ColumnHeader.DefaultStyle.BackColor
            Grid.RowHeadersDefaultCellStyle.BackColor = s.RowHeader.DefaultStyle.BackColor
            Grid.TopLeftHeaderCell.Style.BackColor = s.SheetCornerStyle.BackColor
            Grid.BackgroundColor = If(s.GrayAreaBackColor.IsEmpty, SystemColors.AppWorkspace, s.GrayAreaBackColor)
            Grid.RowHeadersWidthSizeMode = If(s.RowHeader.Columns.Default.Resizable,
                                              DataGridViewRowHeadersWidthSizeMode.EnableResizing,
                                              DataGridViewRowHeadersWidthSizeMode.DisableResizing)
            Grid.ReadOnly = (s.OperationMode = OperationMode.ReadOnly)
            Grid.Invalidate()
        End Sub

        Friend Sub SheetCellChanged(s As SheetView, row As Integer, column As Integer)
            If initDepth > 0 OrElse s IsNot Sheet Then Return
            If row < Grid.RowCount AndAlso column < Grid.ColumnCount Then Grid.InvalidateCell(column, row)
        End Sub

        Friend Sub SheetCellsChanged(s As SheetView)
            If initDepth = 0 AndAlso s Is Sheet Then Grid.Invalidate()
        End Sub

        Private Sub OnCellValueNeeded(sender As Object, e As DataGridViewCellValueEventArgs)
            Dim s As SheetView = Sheet
            If s IsNot Nothing AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso e.ColumnIndex < s.ColumnCount Then
                e.Value = s.GetText(e.RowIndex, e.ColumnIndex)
            End If
        End Sub

        Private Sub OnCellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs)
            Dim s As SheetView = Sheet
            If s Is Nothing OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse e.ColumnIndex >= s.ColumnCount Then Return
            s.SetText(e.RowIndex, e.ColumnIndex, If(e.Value Is Nothing OrElse IsDBNull(e.Value), "", e.Value.ToString()), True)
            Grid.InvalidateCell(e.ColumnIndex, e.RowIndex)
        End Sub

        ''' <summary>A click on a combo cell's button starts editing it with the list open.</summary>
        Private Sub OnCellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
            If e.Button <> MouseButtons.Left OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If e.X < Grid.Columns(e.ColumnIndex).Width - SpreadCell.ButtonWidth - 2 Then Return
            OpenCombo(e.ColumnIndex, e.RowIndex)
        End Sub

        ''' <summary>F4 or Alt+Down on a combo cell opens its list.</summary>
        Friend Function ComboKey(keyData As Keys) As Boolean
            If Grid.CurrentCell Is Nothing Then Return False
            If keyData <> Keys.F4 AndAlso keyData <> (Keys.Alt Or Keys.Down) Then Return False
            Return OpenCombo(Grid.CurrentCell.ColumnIndex, Grid.CurrentCell.RowIndex)
        End Function

        Private Function OpenCombo(column As Integer, row As Integer) As Boolean
            If Grid.ReadOnly OrElse Not TypeOf CellTypeOf(column) Is Global.FarPoint.Win.Spread.CellType.ComboBoxCellType Then Return False
            Grid.CurrentCell = Grid(column, row)
            If Not Grid.IsCurrentCellInEditMode Then Grid.BeginEdit(False)
            Dim box As ComboBox = TryCast(Grid.EditingControl, ComboBox)
            If box Is Nothing Then Return False
            box.Focus()
            box.DroppedDown = True
            Return True
        End Function

        Private Sub OnDataError(sender As Object, e As DataGridViewDataErrorEventArgs)
            e.ThrowException = False
        End Sub

        ''' <summary>Draws column header labels wrapped to the header's width.</summary>
        Private Sub OnCellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs)
            If e.RowIndex <> -1 OrElse e.ColumnIndex < 0 Then Return
            e.Paint(e.CellBounds, e.PaintParts And Not DataGridViewPaintParts.ContentForeground)
            Dim area As Rectangle = e.CellBounds
            area.Inflate(-3, -2)
            Dim flags As TextFormatFlags = TextFormatFlags.NoPrefix Or TextFormatFlags.WordBreak Or TextFormatFlags.VerticalCenter
            If e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter Then flags = flags Or TextFormatFlags.HorizontalCenter
            TextRenderer.DrawText(e.Graphics, Grid.Columns(e.ColumnIndex).HeaderText, If(e.CellStyle.Font, Grid.Font), area,
                                  If(e.CellStyle.ForeColor.IsEmpty, SystemColors.ControlText, e.CellStyle.ForeColor), flags)
            e.Handled = True
        End Sub

        ''' <summary>Numbers the rows in the row header, from 1.</summary>
        Private Sub OnRowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs)
            Dim r As New Rectangle(e.RowBounds.Left, e.RowBounds.Top, Grid.RowHeadersWidth, e.RowBounds.Height)
            TextRenderer.DrawText(e.Graphics, (e.RowIndex + 1).ToString(), Grid.Font, r, SystemColors.ControlText,
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub

        Friend Function CellTypeOf(column As Integer) As Global.FarPoint.Win.Spread.CellType.CellTypeBase
            Dim s As SheetView = Sheet
            If s Is Nothing OrElse column < 0 OrElse column >= s.ColumnCount Then Return Nothing
            Return s.Columns(column).CellType
        End Function

        ''' <summary>Called by the combo editor when its list closes: the cell takes the chosen
        ''' item, then ComboCloseUp is raised for that cell.</summary>
        Friend Sub ComboClosed(editor As ComboEditor)
            Dim s As SheetView = Sheet
            If s Is Nothing OrElse editor.Row >= s.RowCount OrElse editor.Column >= s.ColumnCount Then Return
            If editor.EditingControlValueChanged Then s.SetText(editor.Row, editor.Column, editor.Text, True)
            RaiseEvent ComboCloseUp(Me, New EditorNotifyEventArgs(editor.Row, editor.Column))
        End Sub

        ''' <summary>Mono's ComboBox does not report every closing of its list (Enter):
        ''' when the edit ends with the list still counted open, it is closed now.</summary>
        Private Sub OnCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
            If LastCombo IsNot Nothing Then LastCombo.ListClosed()
        End Sub

        Friend LastCombo As ComboEditor
    End Class

    ''' <summary>The DataGridView that draws the sheet; it lets F4 and Alt+Down open a combo list.</summary>
    Friend Class SheetGrid
        Inherits DataGridView

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            Dim spread As FpSpread = TryCast(Parent, FpSpread)
            If spread IsNot Nothing AndAlso spread.ComboKey(keyData) Then Return True
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function
    End Class

    ''' <summary>The DataGridView cell of every column: text, and for combo columns a drop-down
    ''' button and a ComboEditor.</summary>
    Friend Class SpreadCell
        Inherits DataGridViewTextBoxCell

        Friend Const ButtonWidth As Integer = 16

        Private Function Combo() As Global.FarPoint.Win.Spread.CellType.ComboBoxCellType
            Dim spread As FpSpread = If(DataGridView Is Nothing, Nothing, TryCast(DataGridView.Parent, FpSpread))
            If spread Is Nothing Then Return Nothing
            Return TryCast(spread.CellTypeOf(ColumnIndex), Global.FarPoint.Win.Spread.CellType.ComboBoxCellType)
        End Function

        Public Overrides ReadOnly Property EditType As Type
            Get
                If Combo() IsNot Nothing Then Return GetType(ComboEditor)
                Return MyBase.EditType
            End Get
        End Property

        Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialFormattedValue As Object, style As DataGridViewCellStyle)
            Dim editor As ComboEditor = TryCast(DataGridView.EditingControl, ComboEditor)
            If editor Is Nothing Then
                MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, style)
                Dim box As TextBox = TryCast(DataGridView.EditingControl, TextBox)
                If box IsNot Nothing AndAlso Not box.Multiline Then box.Multiline = (style.WrapMode = DataGridViewTriState.True)
            Else
                editor.Load(Combo(), If(initialFormattedValue, "").ToString(), style, rowIndex, ColumnIndex)
                Dim spread As FpSpread = TryCast(DataGridView.Parent, FpSpread)
                If spread IsNot Nothing Then spread.LastCombo = editor
            End If
        End Sub

        ''' <summary>Draws the cell with its text taken as it is (an ampersand is no mnemonic),
        ''' wrapped where the column wraps, and a drop-down button on combo cells.</summary>
        Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer,
                                      cellState As DataGridViewElementStates, value As Object, formattedValue As Object,
                                      errorText As String, cellStyle As DataGridViewCellStyle,
                                      advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText,
                         cellStyle, advancedBorderStyle, paintParts And Not DataGridViewPaintParts.ContentForeground)
            Dim button As Boolean = DataGridView IsNot Nothing AndAlso Not DataGridView.ReadOnly AndAlso Combo() IsNot Nothing
            Dim area As Rectangle = cellBounds
            area.Inflate(-2, -1)
            If button Then area.Width -= ButtonWidth + 2
            Dim text As String = If(formattedValue, "").ToString()
            If (paintParts And DataGridViewPaintParts.ContentForeground) <> 0 AndAlso text <> "" AndAlso area.Width > 0 Then
                Dim selected As Boolean = (cellState And DataGridViewElementStates.Selected) <> 0
                Dim flags As TextFormatFlags = TextFormatFlags.NoPrefix Or TextFormatFlags.Left
                If cellStyle.WrapMode = DataGridViewTriState.True Then
                    flags = flags Or TextFormatFlags.WordBreak Or TextFormatFlags.TextBoxControl
                Else
                    flags = flags Or TextFormatFlags.SingleLine Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis
                End If
                TextRenderer.DrawText(graphics, text, cellStyle.Font, area,
                                      If(selected, cellStyle.SelectionForeColor, cellStyle.ForeColor), flags)
            End If
            If button AndAlso cellBounds.Height > 6 Then
                Dim b As New Rectangle(cellBounds.Right - ButtonWidth - 2, cellBounds.Top + 1, ButtonWidth, Math.Min(cellBounds.Height - 3, 20))
                ControlPaint.DrawComboButton(graphics, b, ButtonState.Normal)
            End If
        End Sub
    End Class

    ''' <summary>Drop-down list editor of a combo cell. Not Editable: choose from the items only.</summary>
    Friend Class ComboEditor
        Inherits ComboBox
        Implements IDataGridViewEditingControl

        Private loading, listOpen As Boolean
        Private original As String = ""
        Friend Row, Column As Integer

        Friend Sub Load(type As Global.FarPoint.Win.Spread.CellType.ComboBoxCellType, text As String, style As DataGridViewCellStyle,
                        row As Integer, column As Integer)
            listOpen = False
            loading = True
            Me.Row = row
            Me.Column = column
            Items.Clear()
            If type IsNot Nothing AndAlso type.Items IsNot Nothing Then Items.AddRange(type.Items)
            DropDownStyle = If(type IsNot Nothing AndAlso type.Editable, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
            ApplyCellStyleToEditingControl(style)
            original = text
            If DropDownStyle = ComboBoxStyle.DropDownList Then
                SelectedIndex = Items.IndexOf(text)
            Else
                Me.Text = text
            End If
            EditingControlValueChanged = False
            loading = False
        End Sub

        Private Sub MarkChanged()
            If loading Then Return
            EditingControlValueChanged = True
            If EditingControlDataGridView IsNot Nothing Then EditingControlDataGridView.NotifyCurrentCellDirty(True)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            MarkChanged()
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            MarkChanged()
        End Sub

        Protected Overrides Sub OnDropDown(e As EventArgs)
            MyBase.OnDropDown(e)
            listOpen = True
        End Sub

        Protected Overrides Sub OnDropDownClosed(e As EventArgs)
            MyBase.OnDropDownClosed(e)
            ListClosed()
        End Sub

        ''' <summary>Once per opening of the list: tells the grid control that it closed.</summary>
        Friend Sub ListClosed()
            If Not listOpen Then Return
            listOpen = False
            Dim spread As FpSpread = If(EditingControlDataGridView Is Nothing, Nothing, TryCast(EditingControlDataGridView.Parent, FpSpread))
            If spread IsNot Nothing Then spread.ComboClosed(Me)
        End Sub

        Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged

        Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
            Get
                Return If(EditingControlValueChanged, Text, original)
            End Get
            Set(value As Object)
                Text = If(value, "").ToString()
            End Set
        End Property

        Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
            Get
                Return Cursors.Default
            End Get
        End Property

        Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
            Get
                Return False
            End Get
        End Property

        Public Sub ApplyCellStyleToEditingControl(style As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
            If style Is Nothing Then Return
            If style.Font IsNot Nothing Then Font = style.Font
            If Not style.ForeColor.IsEmpty Then ForeColor = style.ForeColor
            If Not style.BackColor.IsEmpty Then BackColor = Color.FromArgb(255, style.BackColor)
        End Sub

        Public Function EditingControlWantsInputKey(keyData As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
            Dim key As Keys = keyData And Keys.KeyCode
            If key = Keys.F4 OrElse ((keyData And Keys.Alt) = Keys.Alt AndAlso (key = Keys.Down OrElse key = Keys.Up)) Then Return True
            Select Case key
                Case Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Enter, Keys.Escape
                    Return DroppedDown
                Case Keys.Left, Keys.Right, Keys.Home, Keys.End
                    Return DropDownStyle = ComboBoxStyle.DropDown
            End Select
            Return Not dataGridViewWantsInputKey
        End Function

        Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
            Return EditingControlFormattedValue
        End Function

        Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
            If selectAll AndAlso DropDownStyle = ComboBoxStyle.DropDown Then Me.SelectAll()
        End Sub
    End Class
End Namespace
