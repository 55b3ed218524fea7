Public Class Form1Tests
    Sub ShowAndClose()
        Using form As New Form1()
            form.Show()
            form.Close()
        End Using
    End Sub

    <Fact>
    Sub LoadSendsTheRestartNoticeOnlyWhileOutlookRuns()
        ClearMails()
        Using outlook As New NamedProcess("outlook")
            ShowAndClose()
        End Using
        ShowAndClose()
        ' Assert.Single requires exactly one mail, so the load after Outlook ended must have sent
        ' nothing.
        Assert.StartsWith("To: " & Addresses & NL & "CC: " & NL & "Subject: Application Restart(Delete Duplicates)" & NL & NL &
                          "Application for removing duplicates has restarted at ", Assert.Single(SentMails()))
    End Sub

    <Fact>
    Sub ClosingEndsEveryNotepad()
        Using first As New NamedProcess("notepad"), second As New NamedProcess("notepad")
            ShowAndClose()
            ' Ended holds once a starter exits, and a starter exits only after its notepad child
            ' ends.
            Assert.True(first.Ended(5000) AndAlso second.Ended(5000))
        End Using
    End Sub

    <Fact>
    Sub TheChainRunsEveryProcedureInOrder()
        ClearMails()
        Using server As New SqlServerStandIn(Catalog)
            Call New Form1().ExecStoredProc()
            Dim calls = server.Calls()
            Assert.Equal(Catalog, calls)
            ' Besides the order, this requires catalog.txt's eighth line to be podata_deletedups.
            Assert.Equal("podata_deletedups", calls(7))
        End Using
        ' A chain with no failures mails nothing.
        Assert.Empty(SentMails())
    End Sub

    <Fact>
    Sub AFailingStepStopsTheChainAndMailsOps()
        ClearMails()
        Using server As New SqlServerStandIn(Catalog.Where(Function(name) name <> "rewards_deletedups"))
            Call New Form1().ExecStoredProc()
            Assert.Equal(Catalog.Take(9).Concat({"Could not find stored procedure 'rewards_deletedups'."}), server.Calls())
        End Using
        Dim mail = Assert.Single(SentMails())
        Assert.StartsWith("To: " & Addresses & NL & "CC: " & NL & "Subject: Error Notification(Delete Duplicates)" & NL & NL & "An error has occurred at ", mail)
        Assert.Contains(" upon Could not find stored procedure 'rewards_deletedups'.", mail)
    End Sub
End Class
