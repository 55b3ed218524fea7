' Stand-in for Notepad and Outlook as running processes, which the program looks for by name.
' It starts a copy of /bin/sleep under the name given first, in a folder of the temp directory,
' to run until it is ended, prints its process id and ends with it. Mono finds a process by the
' file name of its executable, so a script would not do.
Imports System.IO

Module NamedProcess
    Sub Main(args As String())
        Dim folder = Path.Combine(Path.GetTempPath(), "named-processes")
        Dim program = Path.Combine(folder, args(0))
        Directory.CreateDirectory(folder)
        If Not File.Exists(program) Then File.Copy("/bin/sleep", program)
        ' It waits for the process, so that the process is gone once ended, and the caller can wait for it.
        Dim named = Process.Start(program, "infinity")
        Console.WriteLine(named.Id)
        named.WaitForExit()
    End Sub
End Module
