' Stand-in for the commercial grid FarPoint.Win.Spread (not to be had here): the cell types a
' column can have (namespace FarPoint.Win.Spread.CellType). Each one checks and tidies the text
' put into its cells; the grid control (FpSpread.vb) picks the editor and wrapping from it.

Namespace FarPoint.Win.Spread.CellType

    ''' <summary>What every cell type does: turn entered text into the text the cell keeps.</summary>
    Public MustInherit Class CellTypeBase
        ''' <summary>The text to keep for <paramref name="text"/> (not empty), or Nothing when the
        ''' text is not valid for this type.</summary>
        Friend MustOverride Function Normalize(text As String) As String
    End Class

    ''' <summary>Plain text; WordWrap wraps it in the cell, Multiline keeps line breaks.</summary>
    Public Class TextCellType
        Inherits CellTypeBase

        Public Property WordWrap As Boolean
        Public Property Multiline As Boolean

        Friend Overrides Function Normalize(text As String) As String
            If Multiline Then Return text
            Return text.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
        End Function
    End Class

    ''' <summary>A number between MinimumValue and MaximumValue, rounded to DecimalPlaces;
    ''' FixedPoint shows all the decimal places.</summary>
    Public Class NumberCellType
        Inherits CellTypeBase

        Public Property DecimalPlaces As Integer = 2
        Public Property FixedPoint As Boolean = True
        Public Property MaximumValue As Double = Double.MaxValue
        Public Property MinimumValue As Double = Double.MinValue

        Friend Overrides Function Normalize(text As String) As String
            Dim d As Double
            If Not Double.TryParse(text.Trim(), NumberStyles.Float Or NumberStyles.AllowThousands,
                                   CultureInfo.CurrentCulture, d) Then Return Nothing
            If d < MinimumValue OrElse d > MaximumValue Then Return Nothing
            Dim places As Integer = Math.Max(0, Math.Min(15, DecimalPlaces))
            d = Math.Round(d, places)
            If FixedPoint Then Return d.ToString("F" & places, CultureInfo.CurrentCulture)
            Return d.ToString(If(places = 0, "0", "0." & New String("#"c, places)), CultureInfo.CurrentCulture)
        End Function
    End Class

    ''' <summary>A pick list of Items. Not Editable: a user may only choose one of the Items.
    ''' Editable: a user may also type any text.</summary>
    Public Class ComboBoxCellType
        Inherits CellTypeBase

        Public Property Items As String()
        Public Property Editable As Boolean
        Public Property ButtonAlign As FarPoint.Win.ButtonAlign = FarPoint.Win.ButtonAlign.Right

        Friend Overrides Function Normalize(text As String) As String
            If Editable OrElse Items Is Nothing OrElse Items.Length = 0 Then Return text
            Return If(Array.IndexOf(Items, text) >= 0, text, Nothing)
        End Function
    End Class

    ''' <summary>A date, kept as the short date of the current culture (with Calendar when that
    ''' culture allows it).</summary>
    Public Class DateTimeCellType
        Inherits CellTypeBase

        Public Property Calendar As Calendar
        Public Property CalendarDayFont As Font
        Public Property CalendarSurroundingDaysColor As Color = SystemColors.GrayText
        Public Property DateDefault As Date = Date.Today
        Public Property TimeDefault As Date = Date.Today

        Private Function Format() As DateTimeFormatInfo
            Dim f As DateTimeFormatInfo = CType(CultureInfo.CurrentCulture.DateTimeFormat.Clone(), DateTimeFormatInfo)
            If Calendar IsNot Nothing Then
                Try
                    f.Calendar = Calendar
                Catch ex As ArgumentException
                    ' The culture does not use this calendar: keep its own.
                End Try
            End If
            Return f
        End Function

        Friend Overrides Function Normalize(text As String) As String
            Dim f As DateTimeFormatInfo = Format()
            Dim d As Date
            If Not Date.TryParse(text.Trim(), f, DateTimeStyles.AllowWhiteSpaces, d) Then Return Nothing
            Return d.ToString(f.ShortDatePattern, f)
        End Function
    End Class
End Namespace
