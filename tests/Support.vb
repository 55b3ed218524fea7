<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What the tests share: the stand-ins in stubs/ and the mails that the Outlook stand-in delivers.</summary>
Module Support
    Public ReadOnly Here As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly NL As String = Environment.NewLine
    Public ReadOnly Catalog As String() = File.ReadAllLines(Path.Combine(Here, "catalog.txt"))
    Public Const Addresses = "ops.alerts@example.com;support.team@example.com"
    Public Const Port = 14330

    ''' <summary>Starts a managed program from its folder, as users start it.</summary>
    Function StartMono(program As String, arguments As String, Optional readOutput As Boolean = False) As Process
        Dim info As New ProcessStartInfo("mono", """" & program & """ " & arguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = readOutput, .WorkingDirectory = Path.GetDirectoryName(program)}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    Sub ClearMails(Optional folder As String = Nothing)
        folder = If(folder, Path.Combine(Here, "Sent Items"))
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Sub

    ''' <summary>The texts of the mails delivered to folder, in the order they were sent.</summary>
    Function SentMails(Optional folder As String = Nothing) As String()
        folder = If(folder, Path.Combine(Here, "Sent Items"))
        If Not Directory.Exists(folder) Then Return {}
        Return Directory.GetFiles(folder).OrderBy(Function(file) file).Select(Function(file) IO.File.ReadAllText(file)).ToArray()
    End Function
End Module

''' <summary>The SQL Server stand-in on Port, serving a catalog.</summary>
Class SqlServerStandIn
    Implements IDisposable
    ReadOnly server As Process

    Sub New(catalog As IEnumerable(Of String))
        ' Pooled connections to an earlier stand-in are gone with it.
        SqlConnection.ClearAllPools()
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllLines(file, catalog)
        server = StartMono(Path.Combine(Here, "SqlServer.exe"), """" & file & """ " & Port, True)
        server.StandardOutput.ReadLine()
    End Sub

    ''' <summary>Stops the stand-in and gives the lines that it printed, one a call.</summary>
    Function Calls() As String()
        Dispose()
        Return server.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Sub Dispose() Implements IDisposable.Dispose
        If Not server.HasExited Then server.Kill()
        server.WaitForExit()
    End Sub
End Class

''' <summary>A process named name, started through the stand-in, which ends with it.</summary>
Class NamedProcess
    Implements IDisposable
    ReadOnly starter As Process, id As Integer

    Sub New(name As String)
        starter = StartMono(Path.Combine(Here, "NamedProcess.exe"), name, True)
        id = CInt(starter.StandardOutput.ReadLine())
    End Sub

    Function Ended(milliseconds As Integer) As Boolean
        Return starter.WaitForExit(milliseconds)
    End Function

    Sub Dispose() Implements IDisposable.Dispose
        If Not starter.HasExited Then Process.GetProcessById(id).Kill()
        starter.WaitForExit()
    End Sub
End Class
