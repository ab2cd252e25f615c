' Stand-in for the commercial grid FarPoint.Win.Spread (not to be had here): the sheet, the data
' and layout that an FpSpread shows. The sheet keeps every cell's text itself; the control reads
' it from here and writes a user's edits back, so Cells(r, c).Text is always what the grid shows.

Namespace FarPoint.Win.Spread

    Public Class SheetView
        Implements ISupportInitialize

        Private ReadOnly texts As New Dictionary(Of Long, String)
        Private ReadOnly columnList As New Dictionary(Of Integer, Column)
        Private ReadOnly headerCells As New Dictionary(Of Long, HeaderCell)
        Friend ReadOnly RowHeights As New Dictionary(Of Integer, Single)
        Friend HeaderHeight As Single
        Private rowTotal, columnTotal, initDepth As Integer
        Private mode As OperationMode
        Private grayBack As Color
        Friend Owner As FpSpread

        Public Sub New()
            Reset()
        End Sub

        Private Shared Function Key(row As Integer, column As Integer) As Long
            Return CLng(row) * 65536L + column
        End Function

        ''' <summary>Empties the sheet: no rows, no columns, no text, default look.</summary>
        Public Sub Reset()
            texts.Clear()
            columnList.Clear()
            headerCells.Clear()
            RowHeights.Clear()
            HeaderHeight = 0
            rowTotal = 0
            columnTotal = 0
            mode = OperationMode.Normal
            grayBack = Color.Empty
            colHeader = New ColumnHeader(Me)
            rowHead = New RowHeader(Me)
            corner = New StyleInfo(Me)
            Changed()
        End Sub

        Public Property SheetName As String = "Sheet1"
        Public Property ReferenceStyle As FarPoint.Win.Spread.Model.ReferenceStyle

        Private colHeader As ColumnHeader
        Private rowHead As RowHeader
        Private corner As StyleInfo

        Public ReadOnly Property ColumnHeader As ColumnHeader
            Get
                Return colHeader
            End Get
        End Property

        Public ReadOnly Property RowHeader As RowHeader
            Get
                Return rowHead
            End Get
        End Property

        ''' <summary>Colours of the top-left corner cell.</summary>
        Public ReadOnly Property SheetCornerStyle As StyleInfo
            Get
                Return corner
            End Get
        End Property

        Public ReadOnly Property Columns As New ColumnCollection(Me)

        Public Property RowCount As Integer
            Get
                Return rowTotal
            End Get
            Set(value As Integer)
                If value < 0 Then Throw New ArgumentOutOfRangeException(NameOf(RowCount))
                rowTotal = value
                For Each k As Long In New List(Of Long)(texts.Keys)
                    If k \ 65536L >= value Then texts.Remove(k)
                Next
                For Each r As Integer In New List(Of Integer)(RowHeights.Keys)
                    If r >= value Then RowHeights.Remove(r)
                Next
                Changed()
            End Set
        End Property

        Public Property ColumnCount As Integer
            Get
                Return columnTotal
            End Get
            Set(value As Integer)
                If value < 0 Then Throw New ArgumentOutOfRangeException(NameOf(ColumnCount))
                columnTotal = value
                For Each k As Long In New List(Of Long)(texts.Keys)
                    If k Mod 65536L >= value Then texts.Remove(k)
                Next
                For Each k As Long In New List(Of Long)(headerCells.Keys)
                    If k Mod 65536L >= value Then headerCells.Remove(k)
                Next
                For Each c As Integer In New List(Of Integer)(columnList.Keys)
                    If c >= value Then columnList.Remove(c)
                Next
                Changed()
            End Set
        End Property

        Public Property OperationMode As OperationMode
            Get
                Return mode
            End Get
            Set(value As OperationMode)
                mode = value
                Changed()
            End Set
        End Property

        ''' <summary>Colour of the area beyond the last row and column.</summary>
        Public Property GrayAreaBackColor As Color
            Get
                Return grayBack
            End Get
            Set(value As Color)
                grayBack = value
                Changed()
            End Set
        End Property

        ''' <summary>The cell at row, column (both from 0).</summary>
        Public ReadOnly Property Cells(row As Integer, column As Integer) As Cell
            Get
                If row < 0 OrElse column < 0 OrElse column >= columnTotal Then
                    Throw New ArgumentOutOfRangeException(NameOf(Cells))
                End If
                Return New Cell(Me, row, column)
            End Get
        End Property

        ''' <summary>1 + the last row index that holds a non-empty cell; 0 if none.</summary>
        Public ReadOnly Property NonEmptyRowCount As Integer
            Get
                Dim last As Integer = -1
                For Each k As Long In texts.Keys
                    last = Math.Max(last, CInt(k \ 65536L))
                Next
                Return last + 1
            End Get
        End Property

        ''' <summary>1 + the last column index that holds a non-empty cell; 0 if none.</summary>
        Public ReadOnly Property NonEmptyColumnCount As Integer
            Get
                Dim last As Integer = -1
                For Each k As Long In texts.Keys
                    last = Math.Max(last, CInt(k Mod 65536L))
                Next
                Return last + 1
            End Get
        End Property

        ''' <summary>Empties the text of the cells in the block. This grid keeps no per-cell
        ''' formatting, so dataOnly makes no difference.</summary>
        Public Sub ClearRange(row As Integer, column As Integer, rowCount As Integer, columnCount As Integer, dataOnly As Boolean)
            ' This clears every stored text in the block whatever dataOnly says, unlike Spread,
            ' where a false dataOnly also clears the cells' formatting along with their data.
            For Each k As Long In New List(Of Long)(texts.Keys)
                Dim r As Long = k \ 65536L, c As Long = k Mod 65536L
                If r >= row AndAlso r < row + rowCount AndAlso c >= column AndAlso c < column + columnCount Then
                    texts.Remove(k)
                End If
            Next
            If Owner IsNot Nothing Then Owner.SheetCellsChanged(Me)
        End Sub

        Friend Function GetText(row As Integer, column As Integer) As String
            Dim t As String = Nothing
            If texts.TryGetValue(Key(row, column), t) Then Return t
            Return ""
        End Function

        ''' <summary>Stores a cell's text after its column's cell type has checked it. Text that is
        ''' not valid is refused when a user typed it, and kept as it is when code set it. A
        ''' non-empty text below the last row adds rows to hold it.</summary>
        Friend Sub SetText(row As Integer, column As Integer, value As String, fromUser As Boolean)
            If row < 0 OrElse column < 0 OrElse column >= columnTotal Then
                Throw New ArgumentOutOfRangeException(NameOf(Cells))
            End If
            Dim t As String = If(value, "")
            Dim type As Global.FarPoint.Win.Spread.CellType.CellTypeBase = Columns(column).CellType
            If t <> "" AndAlso type IsNot Nothing Then
                Dim n As String = type.Normalize(t)
                If n Is Nothing AndAlso fromUser Then Return
                If n IsNot Nothing Then t = n
            End If
            If t = "" Then
                texts.Remove(Key(row, column))
            Else
                If row >= rowTotal Then RowCount = row + 1
                texts(Key(row, column)) = t
            End If
            If Owner IsNot Nothing Then Owner.SheetCellChanged(Me, row, column)
        End Sub

        Friend Function GetColumn(index As Integer) As Column
            If index < 0 OrElse index >= columnTotal Then Throw New ArgumentOutOfRangeException(NameOf(Columns))
            Dim c As Column = Nothing
            If Not columnList.TryGetValue(index, c) Then
                c = New Column(Me, index)
                columnList(index) = c
            End If
            Return c
        End Function

        Friend Function GetHeaderCell(row As Integer, column As Integer) As HeaderCell
            If row < 0 OrElse column < 0 OrElse column >= columnTotal Then Throw New ArgumentOutOfRangeException(NameOf(ColumnHeader))
            Dim h As HeaderCell = Nothing
            If Not headerCells.TryGetValue(Key(row, column), h) Then
                h = New HeaderCell(Me)
                headerCells(Key(row, column)) = h
            End If
            Return h
        End Function

        Friend Function FindHeaderCell(row As Integer, column As Integer) As HeaderCell
            Dim h As HeaderCell = Nothing
            headerCells.TryGetValue(Key(row, column), h)
            Return h
        End Function

        ''' <summary>Tells the control showing this sheet to lay it out again.</summary>
        Friend Sub Changed()
            If initDepth = 0 AndAlso Owner IsNot Nothing Then Owner.ApplyLayout()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            initDepth += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If initDepth > 0 Then initDepth -= 1
            Changed()
        End Sub

        ''' <summary>Height that shows the whole text of every shown cell of a row: wrapped to the
        ''' column width where the column wraps.</summary>
        Friend Function PreferredHeight(row As Integer, header As Boolean) As Single
            Dim baseFont As Font = If(Owner IsNot Nothing, Owner.Font, Control.DefaultFont)
            Dim best As Integer = baseFont.Height + 7
            For c As Integer = 0 To columnTotal - 1
                Dim col As Column = GetColumn(c)
                If Not col.Visible Then Continue For
                Dim text As String, font As Font = baseFont, wrap As Boolean
                If header Then
                    Dim h As HeaderCell = FindHeaderCell(row, c)
                    If h Is Nothing OrElse h.Value Is Nothing Then Continue For
                    text = h.Value.ToString()
                    If h.Font IsNot Nothing Then font = h.Font
                    wrap = True
                Else
                    text = GetText(row, c)
                    If col.Font IsNot Nothing Then font = col.Font
                    wrap = col.Wraps
                End If
                If text = "" Then Continue For
                Dim width As Integer = If(wrap, Math.Max(1, CInt(col.Width) - 6), Integer.MaxValue)
                Dim size As Size = TextRenderer.MeasureText(text, font, New Size(width, Integer.MaxValue),
                                                            TextFormatFlags.WordBreak Or TextFormatFlags.TextBoxControl)
                best = Math.Max(best, size.Height + 7)
            Next
            Return best
        End Function
    End Class

    ''' <summary>One cell of a sheet; its Text is stored in the sheet.</summary>
    Public Class Cell
        Private ReadOnly sheet As SheetView
        Private ReadOnly row, column As Integer

        Friend Sub New(sheet As SheetView, row As Integer, column As Integer)
            Me.sheet = sheet
            Me.row = row
            Me.column = column
        End Sub

        Public Property Text As String
            Get
                Return sheet.GetText(row, column)
            End Get
            Set(value As String)
                sheet.SetText(row, column, value, False)
            End Set
        End Property
    End Class

    Public Class ColumnCollection
        Private ReadOnly sheet As SheetView

        Friend Sub New(sheet As SheetView)
            Me.sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return sheet.GetColumn(index)
            End Get
        End Property

        Public Function [Get](index As Integer) As Column
            Return sheet.GetColumn(index)
        End Function
    End Class

    ''' <summary>A sheet column: header label, width in pixels, shown or hidden, font, cell type.</summary>
    Public Class Column
        Private ReadOnly sheet As SheetView
        Private ReadOnly index As Integer
        Private type As Global.FarPoint.Win.Spread.CellType.CellTypeBase
        Private shown As Boolean = True
        Private size As Single = 80
        Private textFont As Font

        Friend Sub New(sheet As SheetView, index As Integer)
            Me.sheet = sheet
            Me.index = index
        End Sub

        Public Property CellType As Global.FarPoint.Win.Spread.CellType.CellTypeBase
            Get
                Return type
            End Get
            Set(value As Global.FarPoint.Win.Spread.CellType.CellTypeBase)
                type = value
                sheet.Changed()
            End Set
        End Property

        ''' <summary>The header text of the column (the column header's row 0).</summary>
        Public Property Label As String
            Get
                Dim h As HeaderCell = sheet.FindHeaderCell(0, index)
                If h Is Nothing OrElse h.Value Is Nothing Then Return ""
                Return h.Value.ToString()
            End Get
            Set(value As String)
                sheet.GetHeaderCell(0, index).Value = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return shown
            End Get
            Set(value As Boolean)
                shown = value
                sheet.Changed()
            End Set
        End Property

        Public Property Width As Single
            Get
                Return size
            End Get
            Set(value As Single)
                size = value
                sheet.Changed()
            End Set
        End Property

        Public Property Font As Font
            Get
                Return textFont
            End Get
            Set(value As Font)
                textFont = value
                sheet.Changed()
            End Set
        End Property

        Friend ReadOnly Property Wraps As Boolean
            Get
                Dim t As Global.FarPoint.Win.Spread.CellType.TextCellType = TryCast(type, Global.FarPoint.Win.Spread.CellType.TextCellType)
                Return t IsNot Nothing AndAlso t.WordWrap
            End Get
        End Property
    End Class

    ''' <summary>A row of the sheet or of the column header.</summary>
    Public Class Row
        Private ReadOnly sheet As SheetView
        Private ReadOnly index As Integer
        Private ReadOnly header As Boolean

        Friend Sub New(sheet As SheetView, index As Integer, header As Boolean)
            Me.sheet = sheet
            Me.index = index
            Me.header = header
        End Sub

        ''' <summary>Height in pixels.</summary>
        Public Property Height As Single
            Get
                Dim h As Single = 0
                If header Then
                    h = sheet.HeaderHeight
                Else
                    sheet.RowHeights.TryGetValue(index, h)
                End If
                If h > 0 Then Return h
                Return sheet.PreferredHeight(-1, False)
            End Get
            Set(value As Single)
                If header Then
                    sheet.HeaderHeight = value
                Else
                    If index < 0 OrElse index >= sheet.RowCount Then Throw New ArgumentOutOfRangeException(NameOf(Height))
                    sheet.RowHeights(index) = value
                End If
                sheet.Changed()
            End Set
        End Property

        ''' <summary>The height that shows all of the row's text (wrapped where the column wraps).</summary>
        Public Function GetPreferredHeight() As Single
            Return sheet.PreferredHeight(index, header)
        End Function
    End Class

    Public Class RowCollection
        Private ReadOnly sheet As SheetView
        Private ReadOnly header As Boolean

        Friend Sub New(sheet As SheetView, header As Boolean)
            Me.sheet = sheet
            Me.header = header
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return [Get](index)
            End Get
        End Property

        Public Function [Get](index As Integer) As Row
            If index < 0 OrElse (Not header AndAlso index >= sheet.RowCount) Then Throw New ArgumentOutOfRangeException(NameOf(index))
            Return New Row(sheet, index, header)
        End Function
    End Class

    ''' <summary>Colours shared by a part of the sheet (column header, row header, corner).</summary>
    Public Class StyleInfo
        Private ReadOnly sheet As SheetView
        Private back As Color = Color.Empty

        Friend Sub New(sheet As SheetView)
            Me.sheet = sheet
        End Sub

        Public Property BackColor As Color
            Get
                Return back
            End Get
            Set(value As Color)
                back = value
                sheet.Changed()
            End Set
        End Property

        ''' <summary>Name of the style this one builds on; kept as a setting.</summary>
        Public Property Parent As String
    End Class

    ''' <summary>A cell of the column header.</summary>
    Public Class HeaderCell
        Private ReadOnly sheet As SheetView
        Private content As Object
        Private textFont As Font
        Private align As CellVerticalAlignment

        Friend Sub New(sheet As SheetView)
            Me.sheet = sheet
        End Sub

        Public Property Value As Object
            Get
                Return content
            End Get
            Set(value As Object)
                content = value
                sheet.Changed()
            End Set
        End Property

        Public Property Font As Font
            Get
                Return textFont
            End Get
            Set(value As Font)
                textFont = value
                sheet.Changed()
            End Set
        End Property

        Public Property VerticalAlignment As CellVerticalAlignment
            Get
                Return align
            End Get
            Set(value As CellVerticalAlignment)
                align = value
                sheet.Changed()
            End Set
        End Property
    End Class

    Public Class HeaderCellCollection
        Private ReadOnly sheet As SheetView

        Friend Sub New(sheet As SheetView)
            Me.sheet = sheet
        End Sub

        Public Function [Get](row As Integer, column As Integer) As HeaderCell
            Return sheet.GetHeaderCell(row, column)
        End Function
    End Class

    ''' <summary>The column header: its cells (labels), rows (height) and colours.</summary>
    Public Class ColumnHeader
        Friend Sub New(sheet As SheetView)
            Cells = New HeaderCellCollection(sheet)
            Rows = New RowCollection(sheet, True)
            DefaultStyle = New StyleInfo(sheet)
        End Sub

        Public ReadOnly Property Cells As HeaderCellCollection
        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property DefaultStyle As StyleInfo
    End Class

    ''' <summary>The row header: the sheet's rows (height), its column and colours.</summary>
    Public Class RowHeader
        Friend Sub New(sheet As SheetView)
            Rows = New RowCollection(sheet, False)
            Columns = New RowHeaderColumns(sheet)
            DefaultStyle = New StyleInfo(sheet)
        End Sub

        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Columns As RowHeaderColumns
        Public ReadOnly Property DefaultStyle As StyleInfo
    End Class

    Public Class RowHeaderColumns
        Friend Sub New(sheet As SheetView)
            [Default] = New RowHeaderColumn(sheet)
        End Sub

        ''' <summary>Settings for every column of the row header.</summary>
        Public ReadOnly Property [Default] As RowHeaderColumn
    End Class

    Public Class RowHeaderColumn
        Private ReadOnly sheet As SheetView
        Private canResize As Boolean

        Friend Sub New(sheet As SheetView)
            Me.sheet = sheet
        End Sub

        ''' <summary>Whether a user may drag the row header wider or narrower.</summary>
        Public Property Resizable As Boolean
            Get
                Return canResize
            End Get
            Set(value As Boolean)
                canResize = value
                sheet.Changed()
            End Set
        End Property
    End Class
End Namespace
