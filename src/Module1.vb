Imports System.Diagnostics
Imports System.Reflection
Imports Microsoft.Office.Interop

Module Module1
    Dim errorcodedefinition As String


    ''' <summary>
    ''' sTo can hold several addresses separated by semicolons, as the Outlook To field accepts.
    ''' </summary>
    Sub setEmailSend(sSubject As String, sBody As String, sTo As String, sCC As String, sFilename As String, sDisplayname As String)
        Dim oApp As New Microsoft.Office.Interop.Outlook.Application
        Dim oMsg As Microsoft.Office.Interop.Outlook.MailItem


        oMsg = oApp.CreateItem(Outlook.OlItemType.olMailItem)

        oMsg.Subject = sSubject
        oMsg.Body = sBody
        oMsg.To = sTo
        oMsg.CC = sCC

        ' Visual Basic compares Nothing equal to "", so SendErrorEmail, which passes Nothing, adds
        ' no attachment.
        If sFilename <> "" Then
            ' Outlook counts the attachment position from 1, so the body length + 1 places it after
            ' the last character. For example, a 60-character body gives position 61.
            Dim attPosition As Integer = sBody.Length + 1
            oMsg.Attachments.Add(sFilename, Missing.Value, attPosition, sDisplayname)
        End If

        ' Send delivers the message to the To and CC addresses.
        oMsg.Send()
    End Sub

    Private Sub KillOutLookProcess()
        Try
            Dim proccessList = Process.GetProcessesByName("OUTLOOK")
            Dim item As Process
            For Each item In proccessList
                item.Kill()
            Next
        Catch ex As Exception
        End Try
    End Sub

    Function AppPath()
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function

    Sub SendErrorEmail()

        setEmailSend("Error Notification!", "An error has occurred at " + DateAndTime.Now + " on Delete Duplicate Process! Restarting application.", "ops.alerts@example.com;support.team@example.com", "", Nothing, Nothing)

    End Sub
End Module
