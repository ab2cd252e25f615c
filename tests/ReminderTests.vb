''' <summary>
''' 003_TPReminder: the reminder grid as a user sees it (a screenshot read by tesseract) and
''' drives it (xdotool) on the display, over a database of three clients.
''' </summary>
Public Class ReminderTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so every test gets its own home and database from
    ''' setup, and the tests never share rows or windows.
    ''' </summary>
    Private ReadOnly Db As (Home As String, Db As String) = NewDatabase()
    Private Program As Process
    Private Window As String
    Private ScaleX, ScaleY As Double

    Public Sub New()
        ' The details tests expect a new row's client list, opened with alt+Down and moved four
        ' Down presses, to land on 103, Gamma Sons.
        Sql(Db.Db, "INSERT INTO AssesseeInfo (AssesseeNo, PAN, Assessee_Name) VALUES (101, 'ABCDE1234F', 'Alpha Traders'), (102, 'BCDEF2345G', 'Beta Textiles'), (103, 'CDEFG3456H', 'Gamma Sons')")
    End Sub

    ''' <summary>A reminder for client 102 (Nothing: no message) dated that many days from today
    ''' (Nothing: no date), shown that many days before.</summary>
    Private Sub Remind(message As String, days As Integer?, before As Integer)
        ' The date is stored as yyyy-MM-dd text, so days 3 stores today plus three; before is
        ' always a number, never NULL.
        Sql(Db.Db, "INSERT INTO ReminderDetails (AssesseeNo, AssesseeName, ReminderMessage, ReminderDate, DaysBeforToRemind) VALUES (102, 'Beta Textiles', " &
            If(message Is Nothing, "NULL", "'" & message & "'") & ", " &
            If(days Is Nothing, "NULL", "'" & Date.Today.AddDays(days.Value).ToString("yyyy-MM-dd") & "'") & ", " & before & ")")
    End Sub

    ''' <summary>Days from today to a date.</summary>
    Private Shared Function DaysTo(day As Date) As Integer
        ' Date.Today has no time part, so for dates built from it this counts whole days, e.g. a
        ' year ahead gives 365 or 366.
        Return day.Subtract(Date.Today).Days
    End Function

    ''' <summary>Starts TPReminder.exe and waits for its first window.</summary>
    Private Sub Start(arg As String, Optional title As String = "GalreRen Reminder")
        ' HOME points the program at this test's home, where setup wrote the values that lead it
        ' to this database.
        Program = Launch(Path.Combine(CopyOutput("003_TPReminder"), "TPReminder.exe"), arg,
                         New Dictionary(Of String, String) From {{"HOME", Db.Home}})
        Window = WaitFor(title)
        Dim size = Geometry(Window)
        ' Designer pixels times these give real ones; a window 1046 wide gives ScaleX 1.25.
        ScaleX = size("WIDTH") / 837 : ScaleY = size("HEIGHT") / 480   ' the designer's client size
        Thread.Sleep(1500)
    End Sub

    ''' <summary>Clicks a grid cell: its header row and rows are drawn 33 and 22 pixels high.</summary>
    Private Sub ClickCell(row As Integer, offset As Integer)
        ' The grid's corner sits at designer (2, 41), scaled; 43 unscaled pixels pass the row
        ' header, and 11 reaches mid-row. With ScaleY 1, row 1 is clicked at y = 41+33+22+11 =
        ' 107.
        Click(Window, CInt(2 * ScaleX) + 43 + offset, CInt(41 * ScaleY) + 33 + 22 * row + 11)
    End Sub

    Private Sub Keys(keys As String)
        ' Keys are xdotool key names, space-separated; the half second lets the grid react before
        ' the next step.
        Tool("xdotool", "key --delay 100 " & keys)
        Thread.Sleep(500)
    End Sub

    Private Sub Type(text As String)
        ' The text is wrapped in double quotes, so it must not hold one.
        Tool("xdotool", "type --delay 50 """ & text & """")
    End Sub

    ''' <summary>Clicks Save Details; returns what the message box then says, and closes it.</summary>
    Private Function Save() As String
        ' Save Details at designer (140, 21), scaled by the 837×480 design size like View All and
        ' Close below.
        Click(Window, 140, 21, 837, 480)
        ' The message box is a window titled TPReminder; only it is read, and Return dismisses it
        ' so later clicks reach the form.
        Dim said = Screen(WaitFor("TPReminder"))
        Keys("Return")
        Return said
    End Function

    ''' <summary>What the screen shows, as tesseract reads it.</summary>
    Private Function Screen(Optional window As String = "root") As String
        ' Each screenshot overwrites the same file; doubling its size comes before tesseract reads
        ' it.
        Dim png = Path.Combine(Db.Home, "screen.png")
        Tool("import", "-window " & window & " -resize 200% """ & png & """")
        Return Tool("tesseract", """" & png & """ -")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A leftover window would match the next test's title search in WaitFor.
        If Program IsNot Nothing AndAlso Not Program.HasExited Then Program.Kill()
    End Sub

    <Fact>
    Public Sub ReminderViewShowsTodaysRemindersOnlyAndReadOnly()
        ' Argument 0 opens the view. A reminder for today or with no date is shown; one for
        ' tomorrow is not.
        Remind("Pay advance tax", 0, 0)
        Remind("Call the bank", Nothing, 2)
        Remind("Renew licence", 1, 0)
        Start("0")
        Dim shown = Screen()
        Assert.Contains("Pay advance tax", shown)
        Assert.Contains("Call the bank", shown)
        Assert.DoesNotContain("Renew licence", shown)
        Assert.Contains("Message", shown)
        Assert.DoesNotContain("befor days", shown)
        ' With no year anywhere on screen, no date column is shown.
        Assert.DoesNotContain(Date.Today.Year.ToString(), shown)
        ClickCell(0, 320)
        ' F2 tries to edit the message cell; XYZ never appears because the view is read-only.
        Keys("F2 X Y Z Return")
        Assert.DoesNotContain("XYZ", Screen())
    End Sub

    <Fact>
    Public Sub DueDayRuleHoldsAtItsEdges()
        ' With 3 days before, dates 0 to 3 days ahead are shown; -1 and 4 are not.
        Remind("Upper edge", 0, 3)
        Remind("Already past", -1, 3)
        Remind("Lower edge", 3, 3)
        Remind("Not yet due", 4, 3)
        Start("0")
        Dim shown = Screen()
        Assert.Contains("Upper edge", shown)
        Assert.DoesNotContain("Already past", shown)
        Assert.Contains("Lower edge", shown)
        Assert.DoesNotContain("Not yet due", shown)
    End Sub

    <Fact>
    Public Sub DueRuleTakesWholeDatesAcrossMonthsAndYears()
        ' The first of next month is given before equal to its distance, so it sits exactly on the
        ' lower edge; two days away gives before 2.
        Dim monthStart = New Date(Date.Today.Year, Date.Today.Month, 1).AddMonths(1)
        Remind("Next year", DaysTo(Date.Today.AddYears(1)), 0)
        Remind("Last month", DaysTo(Date.Today.AddMonths(-1)), 0)
        Remind("Month start", DaysTo(monthStart), DaysTo(monthStart))
        Start("0")
        Dim shown = Screen()
        Assert.DoesNotContain("Next year", shown)
        Assert.DoesNotContain("Last month", shown)
        Assert.Contains("Month start", shown)
    End Sub

    <Fact>
    Public Sub LoadErrorIsShown()
        ' A NULL message makes loading fail; the error box, titled TPReminder, names DBNull.
        Remind(Nothing, 0, 0)
        Start("0", "TPReminder")
        Assert.Contains("DBNull", Screen(Window))
    End Sub

    <Fact>
    Public Sub DetailsSaveInsertsPickedClientAndUpdatesChangedRow()
        Remind("Pay advance tax", 0, 0)
        ' Argument 1 opens the editor; the stored reminder is row 0 and the empty new row is row
        ' 1.
        Start("1")
        Assert.Contains("Message to Disply", Screen())
        ClickCell(1, 150)               ' the new row's client name: a list of the clients
        Keys("alt+Down Down Down Down Return")
        ClickCell(1, 450)
        Type("Renew licence")
        Keys("Return")
        ClickCell(0, 450)
        Keys("ctrl+a BackSpace")
        Type("Pay tax now")
        Keys("Return")
        Assert.Contains("Saved", Save())
        ' The edited row keeps ReminderID 1 and the inserted one gets 2.
        Assert.Equal({"1|102|Beta Textiles|Pay tax now", "2|103|Gamma Sons|Renew licence"},
                     Sql(Db.Db, "SELECT ReminderID, AssesseeNo, AssesseeName, ReminderMessage FROM ReminderDetails ORDER BY ReminderID"))
    End Sub

    <Fact>
    Public Sub SavingANewRowTwiceKeepsOneReminder()
        Start("1")
        ClickCell(0, 150)
        Keys("alt+Down Down Down Down Return")
        ClickCell(0, 450)
        Type("Renew licence")
        Keys("Return")
        Assert.Contains("Saved", Save())
        ' A second save must not insert the same new row again.
        Assert.Contains("Saved", Save())
        Assert.Equal({"1|103|Gamma Sons|Renew licence"},
                     Sql(Db.Db, "SELECT ReminderID, AssesseeNo, AssesseeName, ReminderMessage FROM ReminderDetails"))
    End Sub

    <Fact>
    Public Sub SaveErrorIsShown()
        Start("1")
        ' With no client picked, the save fails and the box names AssesseeNo.
        ClickCell(0, 450)               ' a message, and no client picked
        Type("Renew licence")
        Keys("Return")
        Dim said = Save()
        Assert.DoesNotContain("Saved", said)
        Assert.Contains("AssesseeNo", said)
    End Sub

    <Fact>
    Public Sub ViewAllShowsEveryReminder()
        Remind("Pay advance tax", 0, 0)
        Remind("Renew licence", 1, 0)
        Start("1")
        Assert.DoesNotContain("Renew licence", Screen())
        Click(Window, 45, 21, 837, 480)                   ' View All
        Dim shown = Screen()
        Assert.Contains("Pay advance tax", shown)
        Assert.Contains("Renew licence", shown)
    End Sub

    <Fact>
    Public Sub CloseEndsTheProgram()
        Start("1")
        Click(Window, 234, 21, 837, 480)                  ' Close
        Assert.True(Program.WaitForExit(20000))
    End Sub

    <Fact>
    Public Sub AnotherArgumentAsksForTheParameter()
        ' 7, neither 0 nor 1, gets a box asking for the parameter instead of the grid.
        Start("7", "TPReminder")
        Assert.Contains("Require Parameter", Screen(Window))
    End Sub
End Class
