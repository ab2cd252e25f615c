' Stands in for System.Data.OleDb with the Microsoft Jet 4.0 provider (Access .mdb files), which
' Mono does not implement ("OleDb is not implemented"). The database named by the connection
' string's Data Source is a SQLite file under its .mdb name; the work is handed on to
' Mono.Data.Sqlite. Only the members that the suite's programs call are here.
Namespace OleDb

    Public Enum OleDbType
        [Integer] = 3
    End Enum

    Public Class OleDbConnection
        Public Property ConnectionString As String
        Friend Sqlite As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Sqlite Is Nothing, ConnectionState.Closed, Sqlite.State)
            End Get
        End Property

        ' Only the Data Source counts (backslashes become slashes); the Jet database password has
        ' no meaning for the SQLite file.
        Public Sub Open()
            If State = ConnectionState.Open Then
                Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            End If
            Dim jet As New DbConnectionStringBuilder
            jet.ConnectionString = ConnectionString
            Dim file As String = CStr(jet("Data Source")).Replace("\", "/")
            ' Jet does not make a missing database, SQLite would: so it is checked first.
            If Not IO.File.Exists(file) Then
                Throw New FileNotFoundException("Could not find file '" & file & "'.", file)
            End If
            Dim cs As New SqliteConnectionStringBuilder
            cs.DataSource = file
            Sqlite = New SqliteConnection(cs.ConnectionString)
            Sqlite.Open()
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Close()
        End Sub
    End Class

    ' Parameter names are not kept: Jet binds parameters by position, whatever their names.
    Public Class OleDbParameter
        Public Property Value As Object
        Friend Type As OleDbType?

        Friend Function BindValue() As Object
            If Value Is Nothing OrElse IsDBNull(Value) Then Return DBNull.Value
            If Type = OleDbType.Integer Then Return CInt(Value)
            Return Value
        End Function
    End Class

    Public Class OleDbParameterCollection
        Inherits List(Of OleDbParameter)

        Public Function AddWithValue(ByVal name As String, ByVal value As Object) As OleDbParameter
            Dim p As New OleDbParameter
            p.Value = value
            Add(p)
            Return p
        End Function

        Public Overloads Function Add(ByVal name As String, ByVal type As OleDbType) As OleDbParameter
            Dim p As New OleDbParameter
            p.Type = type
            Add(p)
            Return p
        End Function
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            CommandText = sql
            Me.Connection = connection
        End Sub

        Public Function ExecuteReader() As OleDbDataReader
            Dim cmd As SqliteCommand = ToSqlite()
            Return New OleDbDataReader(cmd, cmd.ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = ToSqlite()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ' The SQL is taken as it is (SQLite reads the brackets and quotes the programs use), except
        ' for the placeholders: each ? or @name outside quotes and brackets becomes @p1, @p2, ... in
        ' order and takes the value of the parameter at that position, as Jet binds them.
        Friend Function ToSqlite() As SqliteCommand
            If Connection Is Nothing OrElse Connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("The command requires an open and available Connection.")
            End If
            Dim n As Integer = 0
            Dim sql As String = Regex.Replace(CommandText, "'[^']*'|""[^""]*""|\[[^\]]*\]|\?|@\w+",
                Function(m As Match)
                    If m.Value.StartsWith("'") Or m.Value.StartsWith("""") Or m.Value.StartsWith("[") Then Return m.Value
                    n += 1
                    Return "@p" & n
                End Function)
            If n > Parameters.Count Then
                Throw New InvalidOperationException("No value given for one or more required parameters.")
            End If
            Dim cmd As New SqliteCommand(sql, Connection.Sqlite)
            For i As Integer = 1 To n
                cmd.Parameters.AddWithValue("@p" & i, Parameters(i - 1).BindValue())
            Next
            Return cmd
        End Function
    End Class

    ' Values come as Mono.Data.Sqlite gives them: a column declared DATETIME gives a Date, INTEGER a
    ' Long, TEXT a String, NULL a DBNull.
    Public Class OleDbDataReader
        Private cmd As SqliteCommand
        Private reader As SqliteDataReader

        Friend Sub New(ByVal cmd As SqliteCommand, ByVal reader As SqliteDataReader)
            Me.cmd = cmd
            Me.reader = reader
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return reader.HasRows
            End Get
        End Property

        Public Function Read() As Boolean
            Return reader.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return reader(name)
            End Get
        End Property

        Public Sub Close()
            reader.Close()
            cmd.Dispose()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand
        Friend Builder As OleDbCommandBuilder

        Public Sub New()
        End Sub

        Public Sub New(ByVal sql As String, ByVal connectionString As String)
            SelectCommand = New OleDbCommand(sql, New OleDbConnection(connectionString))
        End Sub

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            SelectCommand = New OleDbCommand(sql, connection)
        End Sub

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return Run(Function(da As SqliteDataAdapter) da.Fill(dataSet, srcTable))
        End Function

        ' With a command builder the INSERT, UPDATE and DELETE commands are derived from the SELECT
        ' (by Mono.Data.Sqlite's builder). Rows are found by their key alone: SQLite keeps dates as
        ' text, so comparing every original value could miss a row whose date text was written in
        ' another form.
        Public Function Update(ByVal dataTable As DataTable) As Integer
            Return Run(Function(da As SqliteDataAdapter)
                           If Builder Is Nothing Then Return da.Update(dataTable)
                           Using cb As New SqliteCommandBuilder(da)
                               cb.ConflictOption = ConflictOption.OverwriteChanges
                               Return da.Update(dataTable)
                           End Using
                       End Function)
        End Function

        ' As with the real adapter, a closed connection is opened for the call and closed after it.
        Private Function Run(ByVal work As Func(Of SqliteDataAdapter, Integer)) As Integer
            Dim cn As OleDbConnection = SelectCommand.Connection
            Dim opened As Boolean = cn.State = ConnectionState.Closed
            If opened Then cn.Open()
            Try
                Using cmd As SqliteCommand = SelectCommand.ToSqlite(), da As New SqliteDataAdapter(cmd)
                    Return work(da)
                End Using
            Finally
                If opened Then cn.Close()
            End Try
        End Function
    End Class

    Public Class OleDbCommandBuilder
        Public Sub New(ByVal adapter As OleDbDataAdapter)
            adapter.Builder = Me
        End Sub
    End Class

End Namespace
