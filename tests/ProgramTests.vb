''' <summary>The built program, started as users start it.</summary>
Public Class ProgramTests
    ''' <summary>
    ''' This is the fixed folder the second test installs the built program into.
    ''' </summary>
    Const InstallFolder = "/Users/appuser/Desktop/Stuffs/old"

    <Fact>
    Sub TheProgramRunsOnlyWhileNotepadRuns()
        Using app = StartMono(Path.Combine(Here, "DeleteDups.exe"), "")
            ' Without a Notepad process, the program must exit within ten seconds.
            Assert.True(app.WaitForExit(10000))
        End Using
        Using notepad As New NamedProcess("notepad"), app = StartMono(Path.Combine(Here, "DeleteDups.exe"), "")
            Try
                ' With one running, the program must still be alive after four seconds.
                Assert.False(app.WaitForExit(4000))
            Finally
                If Not app.HasExited Then app.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Sub AFailingStepRelaunchesTheProgramFromWhereItIsInstalled()
        Directory.CreateDirectory(InstallFolder)
        For Each file In Directory.GetFiles(Here, "*.dll").Append(Path.Combine(Here, "DeleteDups.exe"))
            IO.File.Copy(file, Path.Combine(InstallFolder, Path.GetFileName(file)), True)
        Next
        File.WriteAllText(Path.Combine(InstallFolder, "DeleteDups.exe.config"), File.ReadAllText(Path.Combine(Here, "DeleteDups.exe.config")) _
            .Replace("tcp:dbserver.example,1433", "tcp:127.0.0.1," & Port).Replace("Encrypt=yes", "Encrypt=no"))
        ' Mono looks for the setting of the program that Form1 relaunches at its working folder
        ' followed by the path in the code; the link C: to / makes that the installed setting.
        Process.Start("ln", "-sfn / " & Path.Combine(InstallFolder, "C:")).WaitForExit()
        Dim sent = Path.Combine(InstallFolder, "Sent Items")
        ClearMails(sent)
        ' Leaving epod_deletedups out of the catalog makes that step fail.
        Using outlook As New NamedProcess("outlook"), notepad As New NamedProcess("notepad"),
              server As New SqlServerStandIn(Catalog.Where(Function(name) name <> "epod_deletedups")),
              app = StartMono(Path.Combine(InstallFolder, "DeleteDups.exe"), "")
            Try
                ' The counter reaches 10 after about ten seconds.
                Assert.True(notepad.Ended(30000))
                Dim deadline = Now.AddSeconds(20)
                ' Polls every 200 ms, for up to 20 seconds, until three mails exist.
                Do Until SentMails(sent).Length >= 3 OrElse Now > deadline
                    Threading.Thread.Sleep(200)
                Loop
                ' Splitting on NL puts Subject at index 2, after To and CC. The sequence restart,
                ' error, restart expects the relaunched copy to mail its own restart notice while
                ' Outlook still runs.
                Assert.Equal({"Subject: Application Restart(Delete Duplicates)", "Subject: Error Notification(Delete Duplicates)",
                              "Subject: Application Restart(Delete Duplicates)"}, SentMails(sent).Select(Function(mail) mail.Split({NL}, StringSplitOptions.None)(2)))
            Finally
                If Not app.HasExited Then app.Kill()
            End Try
        End Using
    End Sub
End Class
