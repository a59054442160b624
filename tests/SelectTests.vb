' Runs /xslct against the server stand-in in stubs/TdsServer, started on a free loopback port.
Public Class SelectTests
    Implements IDisposable

    Private ReadOnly Plugin As New MessengerSQLPlugin.MessengerSQLPlugin
    Private ReadOnly Server As Process
    Private ReadOnly Hostname As String

    Public Sub New()
        ' Port 0 lets the system pick a free loopback port, and the probe releases it so the
        ' server process can bind it.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        Hostname = "127.0.0.1," & port
        probe.Stop()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Server = Process.Start(New ProcessStartInfo("dotnet", $"../../../../stubs/TdsServer/bin/Debug/net10.0/TdsServer.dll {port} tester secret {folder}") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        ' Waiting for the server's first output line means it is listening before any test
        ' connects.
        Server.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit builds the class once per test, so each test gets and ends its own server and
        ' temporary folder.
        Server.Kill()
    End Sub

    Private Function Run(args As String) As String
        Dim result As String = Nothing
        ' Arguments are host, user, password, database and SQL, and the uppercase name expects the
        ' command to match regardless of case.
        Assert.True(Plugin.ParseCommand("/XSLCT", Hostname & " tester " & args, Nothing, result))
        Return result
    End Function

    <Fact>
    Public Sub SelectsRowsWithHeader()
        Run("secret db CREATE TABLE t (id INTEGER, name TEXT)")
        Run("secret db INSERT INTO t VALUES (1, 'a'), (2, NULL)")
        Dim nl As String = Environment.NewLine
        ' Each field is followed by a space and each row, header first, by a newline, so the NULL
        ' name in row 2 gives "2" and two spaces.
        Assert.Equal("id name " & nl & "1 a " & nl & "2  " & nl, Run("secret db SELECT id, name FROM t ORDER BY id"))
    End Sub

    <Fact>
    Public Sub AnswersErrorsAsText()
        Assert.Contains("Login failed for user 'tester'.", Run("wrong db SELECT 1"))
        Assert.Contains("no such table: missing", Run("secret db SELECT * FROM missing"))
        Assert.Contains("CommandText property has not been initialized", Run("secret db"))
        ' With no SQL the SqlClient message comes back, and with no database name an index error
        ' does; either way the result is text.
        Assert.Contains("IndexOutOfRange", Run("secret"))
    End Sub
End Class
