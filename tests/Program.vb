''' <summary>
''' Runs a built program of the suite as a user does: a copy of its output folder, its exe under
''' mono on the display, with MONO_IOMAP=all, in the office's culture (LANG=en_IN.UTF-8).
''' </summary>
Public Module Program
    Public ReadOnly Root As String = FindRoot()

    Private Function FindRoot() As String
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(dir, "README.md"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Return dir
    End Function

    ''' <summary>Copies part/src/bin/Debug/net48 into a new folder and returns its path.</summary>
    Public Function CopyOutput(part As String) As String
        Dim source = Path.Combine(Root, part, "src", "bin", "Debug", "net48")
        Dim target = Path.Combine(Path.GetTempPath(), "suite-" & Guid.NewGuid().ToString("N"))
        For Each f In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            Dim dest = Path.Combine(target, f.Substring(source.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(dest))
            File.Copy(f, dest)
        Next
        Return target
    End Function

    ''' <summary>Starts exe under mono with MONO_IOMAP=all, LANG=en_IN.UTF-8 (LC_ALL unset) and env
    ''' added, without waiting.</summary>
    Public Function Launch(exe As String, args As String, Optional env As Dictionary(Of String, String) = Nothing,
                           Optional capture As Boolean = False) As Process
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = capture, .RedirectStandardError = capture,
            .WorkingDirectory = Path.GetDirectoryName(exe)}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("LANG") = "en_IN.UTF-8"
        info.EnvironmentVariables.Remove("LC_ALL")
        If env IsNot Nothing Then
            For Each pair In env
                info.EnvironmentVariables(pair.Key) = pair.Value
            Next
        End If
        Return Process.Start(info)
    End Function

    ''' <summary>Runs exe with args and waits; returns the exit code and what it printed.</summary>
    Public Function Run(exe As String, args As String, Optional seconds As Integer = 120,
                        Optional env As Dictionary(Of String, String) = Nothing) As (Code As Integer, Output As String)
        Using p = Launch(exe, args, env, capture:=True)
            Dim err = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEnd()
            If Not p.WaitForExit(seconds * 1000) Then
                p.Kill()
                Throw New TimeoutException(exe & " " & args & " did not end: " & out)
            End If
            Return (p.ExitCode, out & err.Result)
        End Using
    End Function

    ''' <summary>The text of a PDF's page range, as pdftotext gives it.</summary>
    Public Function PdfText(pdf As String, Optional first As Integer = 1, Optional last As Integer = 1,
                            Optional password As String = Nothing) As String
        Dim info As New ProcessStartInfo("pdftotext", If(password Is Nothing, "", "-upw " & password & " ") &
            "-f " & first & " -l " & last & " """ & pdf & """ -") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(info)
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return If(p.ExitCode = 0, out, Nothing)
        End Using
    End Function

    ''' <summary>Runs a command-line tool and returns what it printed.</summary>
    Public Function Tool(name As String, args As String, Optional env As Dictionary(Of String, String) = Nothing) As String
        Dim info As New ProcessStartInfo(name, args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        If env IsNot Nothing Then
            For Each pair In env
                info.EnvironmentVariables(pair.Key) = pair.Value
            Next
        End If
        Using p = Process.Start(info)
            Dim err = p.StandardError.ReadToEndAsync()
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return out
        End Using
    End Function

    ''' <summary>
    ''' A new client database made by stubs/setup, its registry values under a home of its own;
    ''' returns that HOME (for the program's environment) and the database file.
    ''' </summary>
    Public Function NewDatabase() As (Home As String, Db As String)
        Dim home = Path.Combine(Path.GetTempPath(), "suite-home-" & Guid.NewGuid().ToString("N"))
        Tool(Path.Combine(Root, "stubs", "setup"), """" & Path.Combine(home, "db") & """",
             New Dictionary(Of String, String) From {{"HOME", home}})
        Return (home, Path.Combine(home, "db", "Assessee.mdb"))
    End Function

    ''' <summary>Runs SQL on the database with the sqlite3 CLI; returns its output lines.</summary>
    Public Function Sql(db As String, statement As String) As String()
        Return Tool("sqlite3", """" & db & """ """ & statement.Replace("""", "\""") & """").
            Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>The visible windows with this title (WinForms gives each control an X window named by its text).</summary>
    Public Function Windows(title As String) As String()
        Return Tool("xdotool", "search --onlyvisible --name ""^" & title & "$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Public Function WaitFor(title As String, Optional seconds As Integer = 60) As String
        For i = 1 To seconds * 4
            Dim found = Windows(title)
            If found.Length > 0 Then Return found(0)
            Thread.Sleep(250)
        Next
        Throw New TimeoutException("No window " & title)
    End Function

    ''' <summary>Clicks a control at designer coordinates inside a window drawn designW wide and
    ''' designH high in the designer (the form is scaled to its font here).</summary>
    Public Sub Click(window As String, x As Integer, y As Integer, Optional designW As Integer = 0, Optional designH As Integer = 0)
        If designW > 0 Then
            Dim size = Geometry(window)
            x = CInt(x * size("WIDTH") / designW) : y = CInt(y * size("HEIGHT") / designH)
        End If
        Tool("xdotool", "mousemove --window " & window & " " & x & " " & y & " click 1")
        Thread.Sleep(400)
    End Sub

    ''' <summary>A window's X, Y, WIDTH and HEIGHT, as xdotool gives them.</summary>
    Public Function Geometry(window As String) As Dictionary(Of String, Double)
        Return Tool("xdotool", "getwindowgeometry --shell " & window).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Where(Function(l) l.Contains("=")).ToDictionary(Function(l) l.Split("="c)(0), Function(l) CDbl(l.Split("="c)(1)))
    End Function
End Module
