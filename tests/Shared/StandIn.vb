Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' The SQL Server stand-in of stubs/SqlServer, started on a free port with databases made from
''' the test's own scripts ("database/schema" to SQLite SQL).
''' </summary>
Public Class SqlStandIn
    Implements IDisposable

    ''' <summary>
    ''' Passed to the server on its command line and used by Connect, so every test logs in with the
    ''' same pair.
    ''' </summary>
    Public Const Login As String = "sa"
    Public Const Password As String = "Test-Pw1"
    ''' <summary>
    ''' A GUID-named folder holding both the seed scripts and the server's data.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Server As String
    Private ReadOnly host As Process

    Public Sub New(ByVal scripts As Dictionary(Of String, String))
        For Each script As KeyValuePair(Of String, String) In scripts
            ' A key "database/schema" becomes seed/database/schema.sql, so the database name
            ' becomes a subfolder, which is created first.
            Dim file As String = Path.Combine(Folder, "seed", script.Key & ".sql")
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            IO.File.WriteAllText(file, script.Value)
        Next
        Dim dll As String = Path.Combine(Programs.BuildOutput("stubs/SqlServer", "net10.0"), "SqlServer.dll")
        ' Port 0 lets the server choose a free port, which it then reports on its first output
        ' line.
        Dim info As New ProcessStartInfo("dotnet", String.Format("""{0}"" --port 0 --data ""{1}"" --seed ""{2}"" --login {3} --password {4}", dll, Path.Combine(Folder, "data"), Path.Combine(Folder, "seed"), Login, Password))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        host = Process.Start(info)
        ' "listening on 127.0.0.1:PORT, data FOLDER"
        Server = "127.0.0.1," & host.StandardOutput.ReadLine().Split(":"c)(1).Split(","c)(0)
    End Sub

    Public Function Connect(ByVal database As String, Optional ByVal password As String = Password) As SqlConnection
        ' Pooling=False makes Dispose close the real connection, so none stays open to the server
        ' once a test is done.
        Dim cnn As New SqlConnection(String.Format("Data Source={0};Initial Catalog={1};User ID={2};Password={3};Pooling=False", Server, database, Login, password))
        cnn.Open()
        Return cnn
    End Function

    ''' <summary>The first column of a query's rows, read through SqlClient.</summary>
    Public Function Column(ByVal database As String, ByVal sql As String) As List(Of Object)
        Dim values As New List(Of Object)
        ' The Using block disposes both the reader and the connection; callers qualify tables by
        ' schema, as in inv.tblStorageDocsHdr.
        Using cnn As SqlConnection = Connect(database), reader As SqlDataReader = New SqlCommand(sql, cnn).ExecuteReader()
            While reader.Read()
                ' Values are added as returned and boxed, so integer columns compare equal to the
                ' Integer arrays in the tests.
                values.Add(reader(0))
            End While
        End Using
        Return values
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Waiting for the exit lets the server release its files; an IOException during the delete
        ' is ignored, leaving the folder behind.
        If Not host.HasExited Then host.Kill()
        host.WaitForExit()
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

''' <summary>Starts a program as its users do (through Mono) and works its windows with xdotool.</summary>
Public Module Programs
    Public Function RepositoryRoot() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test output folder until it reaches a folder that contains stubs.
        While Not Directory.Exists(Path.Combine(folder, "stubs"))
            folder = Path.GetDirectoryName(folder.TrimEnd("/"c, "\"c))
        End While
        Return folder
    End Function

    ''' <summary>A project's output folder, built in the tests' own configuration.</summary>
    Public Function BuildOutput(ByVal project As String, ByVal framework As String) As String
        ' For an output folder such as .../bin/Debug/net48/, trimming the trailing slash and
        ' taking the parent's name gives "Debug".
        Dim config As String = Path.GetFileName(Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)))
        Return Path.Combine(RepositoryRoot(), project, "bin", config, framework)
    End Function

    Public Function Start(ByVal exe As String, ByVal workingFolder As String, ByVal ParamArray args() As String) As Process
        ' Every argument is wrapped in double quotes, so values with spaces reach the program as
        ' single arguments.
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")))
        info.UseShellExecute = False
        info.WorkingDirectory = workingFolder
        ' MONO_IOMAP=all has Mono map file paths that differ in case or use backslashes.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    Public Function Xdotool(ByVal args As String) As String
        Dim info As New ProcessStartInfo("xdotool", args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Using p As Process = Process.Start(info)
            ' Output is read to the end before WaitForExit, so a full pipe cannot keep xdotool
            ' waiting.
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ''' <summary>The shown top-level window with exactly this title, or "".</summary>
    Public Function FindWindow(ByVal title As String) As String
        ' Lists visible top-level windows, one id per line, and asks xdotool for each one's title
        ' until one matches exactly.
        For Each window As String In Xdotool("search --maxdepth 1 --onlyvisible --name """"").Split(ControlChars.Lf)
            If window <> "" AndAlso Xdotool("getwindowname " & window) = title Then Return window
        Next
        Return ""
    End Function

    ''' <summary>Waits while the program runs for its window with this title and returns its id.</summary>
    Public Function WaitForWindow(ByVal program As Process, ByVal title As String) As String
        Dim window As String = ""
        ' Stops polling once the program has exited, so a crashed program fails fast instead of
        ' waiting the full 30 seconds.
        WaitFor(Function()
                    window = FindWindow(title)
                    Return window <> "" OrElse program.HasExited
                End Function)
        ' A missing window throws whether the time ran out or the program exited.
        If window = "" Then Throw New TimeoutException("no window """ & title & """")
        Return window
    End Function

    ''' <summary>Presses Enter in the window once it has settled.</summary>
    Public Sub PressEnter(ByVal window As String)
        ' The half-second pause gives the window time to settle before it receives focus.
        Threading.Thread.Sleep(500)
        Xdotool("windowfocus --sync " & window)
        Xdotool("key Return")
    End Sub

    Public Sub Click(ByVal window As String, ByVal x As Integer, ByVal y As Integer)
        Threading.Thread.Sleep(500)
        ' The coordinates are relative to the window, not the screen.
        Xdotool("mousemove --window " & window & " " & x & " " & y)
        Xdotool("click 1")
    End Sub

    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 30) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        ' The condition is checked once before any wait, then every 200 ms; on timeout the result
        ' is False rather than an exception.
        While Not condition()
            If Now > until Then Return False
            Threading.Thread.Sleep(200)
        End While
        Return True
    End Function
End Module
