Imports OleDb

''' <summary>
''' The reminder program's connection to the client database and its client name list.
''' </summary>
Module modTPReminder
    Public CnTPReminder As OleDbConnection
    Public dbcmdReminder As OleDbCommand
    Public readerReminder As OleDbDataReader
    Public dsReminder As New DataSet
    Public daReminder As OleDbDataAdapter
    ''' <summary>
    ''' Keyed by the client name exactly as read, and case-sensitive. When two rows share a name,
    ''' the later row read wins, so GetAssesseeNo gives only one of their numbers.
    ''' </summary>
    Public htAssessee As New Hashtable   'Client name to client number

    ''' <summary>
    ''' Only builds the connection. FillAssessHashTable runs a reader on it, so CnTPReminder must be
    ''' opened before that call.
    ''' </summary>
    Public Sub CreateConnection()
        ' A registry value of "Client" takes the database folder from TPDBPathServer; any other
        ' value takes it from TPDBPath.
        If RegistryAccess.GetKeyValue("Software\JalviDex\GalreRen IT", "IT Installation") = "Client" Then
            DBPath = RegistryAccess.GetKeyValue("Software\JalviDex\Shared", "TPDBPathServer") & "\"
        Else
            DBPath = RegistryAccess.GetKeyValue("Software\JalviDex\Shared", "TPDBPath") & "\"
        End If
        strCnAssessee = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath & "Assessee.mdb;Jet OLEDB:Database Password=YOUR_DATABASE_PASSWORD"
        CnTPReminder = New OleDbConnection(strCnAssessee)
    End Sub

    Public Sub FillAssessHashTable()
        htAssessee.Clear()
        dbcmdReminder = New OleDbCommand("SELECT AssesseeNo, Assessee_Name FROM AssesseeInfo", CnTPReminder)
        readerReminder = dbcmdReminder.ExecuteReader()
        While readerReminder.Read
            htAssessee(readerReminder("Assessee_Name").ToString) = readerReminder("AssesseeNo")
        End While
        readerReminder.Close()
    End Sub

    Public Function LoadAssesseeName() As String()
        ' With an empty table the upper bound is -1, which gives an empty array rather than an
        ' error.
        Dim names(htAssessee.Count - 1) As String
        htAssessee.Keys.CopyTo(names, 0)
        Array.Sort(names)
        Return names
    End Function

    Public Function GetAssesseeNo(ByVal strAssesseeName As String) As String
        ' A name not in the table gives an empty string rather than Nothing.
        Return If(htAssessee.ContainsKey(strAssesseeName), htAssessee(strAssesseeName).ToString, "")
    End Function
End Module
