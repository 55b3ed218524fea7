Public Class MailTests
    <Fact>
    Sub SetEmailSendDeliversToEveryAddressWithTheAttachmentAfterTheBody()
        ClearMails()
        Dim report = Path.GetTempFileName()
        File.WriteAllText(report, "report")
        setEmailSend("Report", "Body text", Addresses, "cc@example.com", report, "report.txt")
        ' Empty attachment fields must skip Add, which would throw FileNotFoundException for the
        ' path and stop the send.
        setEmailSend("Plain", "No attachment", Addresses, "", "", "")
        Assert.Equal({"To: " & Addresses & NL & "CC: cc@example.com" & NL & "Subject: Report" & NL &
                      "Attachment: report.txt; Position: 10; Content: cmVwb3J0" & NL & NL & "Body text",
                      "To: " & Addresses & NL & "CC: " & NL & "Subject: Plain" & NL & NL & "No attachment"}, SentMails())
    End Sub

    <Fact>
    Sub SendErrorEmailMailsOpsWithNoAttachment()
        ClearMails()
        SendErrorEmail()
        ' The blank line directly after Subject shows that no attachment was added.
        Assert.StartsWith("To: " & Addresses & NL & "CC: " & NL & "Subject: Error Notification!" & NL & NL & "An error has occurred at ",
                          Assert.Single(SentMails()))
    End Sub
End Class
