''' <summary>
''' Shows reminder records from the ReminderDetails table in a spreadsheet grid, lets the user edit
''' them, and saves them back. On load the form opens the shared connection, fills the assessee-name
''' dropdown and shows only reminders that are due. With command-line argument 0 the grid becomes a
''' compact, read-only message list. LoadReminderDetails and UpdateReminderDetails each reopen the
''' connection if it is closed and close it when they finish. The hidden ID in column 0 decides
''' whether a grid row is inserted or updated on save.
''' </summary>
Public Class frmReminderDetails

    Private Sub frmReminderDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The connection is created and opened before the hash table and dropdown are filled, so
        ' those steps can use it.
        Call CreateConnection()
        If CnTPReminder.State = ConnectionState.Closed Then
            CnTPReminder.Open()
        End If

        FillAssessHashTable()

        Dim ctAssesseeName As New FarPoint.Win.Spread.CellType.ComboBoxCellType
        ctAssesseeName.Items = LoadAssesseeName()
        ' Column 2 starts as a dropdown of assessee names, and a pick there fills the number in
        ' column 1 through ComboCloseUp.
        sprReminder_Sheet1.Columns(2).CellType = ctAssesseeName

        ' False applies the due-date filter, so only reminders currently in their reminder window
        ' are listed.
        LoadReminderDetails(False)

        If My.Application.CommandLineArgs.Count > 0 Then
            ' Argument 0 turns the form into a popup that lists messages only. Argument 1 keeps
            ' the editable detail view. Any other value only shows a usage message. With no
            ' argument the editable view stays as well.
            If My.Application.CommandLineArgs(0) = 0 Then

                Me.Size = New Size(634, 314)
                ' Empty trailing rows are cut off so the docked grid shows only the loaded
                ' reminders.
                sprReminder_Sheet1.RowCount = sprReminder_Sheet1.NonEmptyRowCount

                sprReminder_Sheet1.Columns(4).Visible = False
                sprReminder_Sheet1.Columns(5).Visible = False

                sprReminder.Dock = DockStyle.Fill

                sprReminder_Sheet1.OperationMode = FarPoint.Win.Spread.OperationMode.ReadOnly

            ElseIf My.Application.CommandLineArgs(0) = 1 Then

            Else
                MsgBox("This Application Require Parameter to run. 0 to show Reminder Message and 1 for Details")
            End If

        End If

    End Sub

    Private Sub LoadReminderDetails(ByVal blnViewAll As Boolean)
        On Error GoTo err1
        Dim Reminderdate As Date, DaysBeforReminder As Integer, intRowCount As Integer = 0

        strSQL = "SELECT * FROM ReminderDetails"
        If CnTPReminder.State = ConnectionState.Closed Then
            CnTPReminder.Open()

        End If

        dbcmdReminder = New OleDb.OleDbCommand(strSQL, CnTPReminder)
        readerReminder = dbcmdReminder.ExecuteReader()
        ' Cells left from an earlier load are cleared before refilling, so a shorter result does
        ' not leave old rows behind.
        sprReminder_Sheet1.ClearRange(0, 0, sprReminder_Sheet1.NonEmptyRowCount, sprReminder_Sheet1.NonEmptyColumnCount, True)
        If readerReminder.HasRows Then
            While readerReminder.Read
                ' With the filter on, a row is skipped only when it has a valid date, a non-null
                ' day count, and falls outside the window. For example, a date 10 days away with a
                ' day count of 5 is skipped, and one 3 days away is shown. Rows with no valid date
                ' or no day count are always shown.
                If blnViewAll = False Then
                    If IsDate(readerReminder("ReminderDate")) Then
                        If Not IsDBNull(readerReminder("DaysBeforToRemind")) Then
                            Reminderdate = CDate(readerReminder("ReminderDate"))

                            ' Whole dates are compared, so month and year ends count: with a
                            ' reminder date of 3 January and 5 days before, the row shows from
                            ' 29 December to 3 January.
                            DaysBeforReminder = Reminderdate.Date.Subtract(System.DateTime.Now.Date).Days
                            If DaysBeforReminder <= readerReminder("DaysBeforToRemind") And DaysBeforReminder >= 0 Then
                                ' In popup mode the first row that passes the filter swaps columns
                                ' 2 and 3 to wrapping text. This replaces the name dropdown, so
                                ' long messages fit.
                                If intRowCount = 0 Then
                                    If My.Application.CommandLineArgs.Count > 0 AndAlso My.Application.CommandLineArgs(0) = 0 Then
                                        Dim cT As New FarPoint.Win.Spread.CellType.TextCellType
                                        cT.WordWrap = True
                                        cT.Multiline = True

                                        sprReminder_Sheet1.Columns(2).CellType = cT
                                        sprReminder_Sheet1.Columns(3).CellType = cT

                                        sprReminder_Sheet1.Columns(3).Label = "Message"
                                    End If
                                End If
                            Else
                                GoTo nextRec
                            End If

                        End If
                    End If
                End If

                sprReminder_Sheet1.Cells(intRowCount, 0).Text = readerReminder("ReminderID")
                sprReminder_Sheet1.Cells(intRowCount, 1).Text = readerReminder("AssesseeNo")
                sprReminder_Sheet1.Cells(intRowCount, 2).Text = readerReminder("AssesseeName")
                sprReminder_Sheet1.Cells(intRowCount, 3).Text = readerReminder("ReminderMessage")
                ' A reminder with no date shows today's date, which matches the default the save
                ' step writes for a blank date.
                sprReminder_Sheet1.Cells(intRowCount, 4).Text = IIf(IsDBNull(readerReminder("ReminderDate")), Date.Now.Date, readerReminder("ReminderDate"))
                sprReminder_Sheet1.Cells(intRowCount, 5).Text = readerReminder("DaysBeforToRemind")

                If My.Application.CommandLineArgs.Count > 0 AndAlso My.Application.CommandLineArgs(0) = 0 Then
                    ' In popup mode each row grows to the height its wrapped text needs.
                    sprReminder_Sheet1.RowHeader.Rows(intRowCount).Height = sprReminder_Sheet1.RowHeader.Rows(intRowCount).GetPreferredHeight()
                End If

                intRowCount = intRowCount + 1
nextRec:
            End While

        End If
        readerReminder.Close()
        CnTPReminder.Close()
        Exit Sub
err1:
        MsgBox(Err.Description)
        readerReminder.Close()
        CnTPReminder.Close()
    End Sub

    Private Sub UpdateReminderDetails()
        On Error GoTo err1
        If CnTPReminder.State = ConnectionState.Closed Then
            CnTPReminder.Open()

        End If

        Dim newEnt As Boolean
        Dim i As Integer
        Dim drReminder As DataRow
        ' A blank cell in column 0 marks a row that was never saved. Such a row is inserted, and
        ' any other row is re-read by its ID and updated in place.
        For i = 0 To sprReminder_Sheet1.NonEmptyRowCount - 1 ' if need to save all record then it will alow to update all recors
            If sprReminder_Sheet1.Cells(i, 0).Text = "" Then
                newEnt = True
                strSQL = "Select * FROM ReminderDetails"
            Else
                strSQL = "Select * FROM ReminderDetails WHERE ReminderID=?"
                newEnt = False
            End If

            dsReminder.Clear()
            daReminder = New OleDb.OleDbDataAdapter(strSQL, CnTPReminder)
            If Not newEnt Then
                daReminder.SelectCommand.Parameters.AddWithValue("?", sprReminder_Sheet1.Cells(i, 0).Text)
            End If
            daReminder.Fill(dsReminder, "ReminderDetails")

            If newEnt Then
                drReminder = dsReminder.Tables("ReminderDetails").NewRow()
            Else
                ' If the ID in the grid has no matching record, this raises an error and the rest
                ' of the save stops at err1.
                drReminder = dsReminder.Tables("ReminderDetails").Rows(0)
            End If

            drReminder.Item("AssesseeNo") = sprReminder_Sheet1.Cells(i, 1).Text
            drReminder.Item("AssesseeName") = sprReminder_Sheet1.Cells(i, 2).Text
            drReminder.Item("ReminderMessage") = sprReminder_Sheet1.Cells(i, 3).Text
            ' A blank date is saved as today and a blank day count as 0. This keeps both fields
            ' non-empty for the due-date filter.
            drReminder.Item("ReminderDate") = IIf(sprReminder_Sheet1.Cells(i, 4).Text = "", Date.Now.Date, sprReminder_Sheet1.Cells(i, 4).Text)
            drReminder.Item("DaysBeforToRemind") = IIf(sprReminder_Sheet1.Cells(i, 5).Text = "", "0", sprReminder_Sheet1.Cells(i, 5).Text)
            If newEnt Then
                dsReminder.Tables("ReminderDetails").Rows.Add(drReminder)
            End If

            ' The builder derives the INSERT and UPDATE commands from the adapter's SELECT. It
            ' must exist before Update runs.
            Dim cbReminder As New OleDb.OleDbCommandBuilder(daReminder)

            daReminder.Update(dsReminder.Tables("ReminderDetails"))
            If newEnt Then
                ' The new record's ID goes into the hidden cell, so a later save updates it.
                dbcmdReminder = New OleDb.OleDbCommand("SELECT MAX(ReminderID) AS NewID FROM ReminderDetails", CnTPReminder)
                readerReminder = dbcmdReminder.ExecuteReader()
                readerReminder.Read()
                ' The highest ID after the insert is taken to be the new row's ID.
                sprReminder_Sheet1.Cells(i, 0).Text = readerReminder("NewID")
                readerReminder.Close()
            End If
        Next
        MsgBox("Saved")
        CnTPReminder.Close()

        Exit Sub
err1:
        MsgBox(Err.Description)

        CnTPReminder.Close()

        Exit Sub
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Call UpdateReminderDetails()
    End Sub

    Private Sub btnViewAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewAll.Click
        ' True skips the date-window check, so every stored reminder is listed.
        Call LoadReminderDetails(True)
    End Sub

    Private Sub sprReminder_ComboCloseUp(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.EditorNotifyEventArgs) Handles sprReminder.ComboCloseUp
        If e.Column = 2 Then
            ' After a name is chosen, the matching assessee number is written to column 1, so the
            ' saved record carries both.
            sprReminder_Sheet1.Cells(e.Row, 1).Text = GetAssesseeNo(sprReminder_Sheet1.Cells(e.Row, e.Column).Text)
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' This ends the whole application, not only this form.
        Application.Exit()
    End Sub
End Class
