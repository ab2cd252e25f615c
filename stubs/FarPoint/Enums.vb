' Stand-in for the commercial grid FarPoint.Win.Spread (not to be had here): the enumerations
' and small value classes that frmReminderDetails (designer file and form) use.

Namespace FarPoint.Win
    ''' <summary>Side of a combo cell where its drop-down button is drawn.</summary>
    Public Enum ButtonAlign
        Right = 0
    End Enum
End Namespace

Namespace FarPoint.Win.Spread.Model
    ''' <summary>How formulas name cells. Kept only as a setting: this grid has no formulas.</summary>
    Public Enum ReferenceStyle
        A1 = 0
        R1C1 = 1
    End Enum
End Namespace

Namespace FarPoint.Win.Spread
    ''' <summary>When a scroll bar shows. AsNeeded: only when the cells do not fit.</summary>
    Public Enum ScrollBarPolicy
        AsNeeded = 0
    End Enum

    ''' <summary>Normal: cells can be edited. ReadOnly: nothing can be edited.</summary>
    Public Enum OperationMode
        Normal = 0
        [ReadOnly] = 1
    End Enum

    ''' <summary>Vertical placement of a header's text. NotSet leaves the grid's default.</summary>
    Public Enum CellVerticalAlignment
        NotSet = 0
        Center = 1
    End Enum

    ''' <summary>Look of the tip that shows a cell's cut-off text. Kept as settings only.</summary>
    Public Class TipAppearance
        Public Property BackColor As Color = SystemColors.Info
        Public Property ForeColor As Color = SystemColors.InfoText
        Public Property Font As Font
    End Class

    ''' <summary>Which cell an editor event is about.</summary>
    Public Class EditorNotifyEventArgs
        Inherits EventArgs

        Public Sub New(row As Integer, column As Integer)
            Me.Row = row
            Me.Column = column
        End Sub

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
    End Class
End Namespace
