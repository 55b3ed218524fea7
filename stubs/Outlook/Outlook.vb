' Stand-in for Outlook (Microsoft.Office.Interop.Outlook), which needs COM and Windows.
' It holds only the members that Module1 calls. Send delivers each message as a text file
' in the folder "Sent Items" beside the program, with its To, CC, Subject, attachments and Body.
Imports System.IO
Imports System.Text

Public Enum OlItemType
    olMailItem = 0
End Enum

Public Class Application
    Public Function CreateItem(ItemType As OlItemType) As MailItem
        Return New MailItem()
    End Function
End Class

Public Class MailItem
    Public Property Subject As String = ""
    Public Property Body As String = ""
    Public Property [To] As String = ""
    Public Property CC As String = ""
    Public ReadOnly Property Attachments As New Attachments()

    Public Sub Send()
        Dim folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sent Items")
        Directory.CreateDirectory(folder)
        Dim text As New StringBuilder()
        text.AppendLine("To: " & [To]).AppendLine("CC: " & CC).AppendLine("Subject: " & Subject)
        For Each item In Attachments.Items
            text.AppendLine("Attachment: " & item.DisplayName & "; Position: " & item.Position &
                            "; Content: " & Convert.ToBase64String(item.Content))
        Next
        text.AppendLine().Append(Body)
        File.WriteAllText(Path.Combine(folder, DateTime.Now.ToString("yyyyMMddHHmmssfffffff") & "-" &
                                       Guid.NewGuid().ToString("N") & ".txt"), text.ToString())
    End Sub
End Class

Public Class Attachments
    Friend ReadOnly Items As New List(Of Attachment)

    ''' <summary>Reads the file now, as a mail client does; a file that does not exist fails.</summary>
    Public Function Add(Source As Object, Type As Object, Position As Object, DisplayName As Object) As Attachment
        Dim fileName As String = Source
        If Not File.Exists(fileName) Then Throw New FileNotFoundException("Cannot find this file. Verify the path and file name are correct.", fileName)
        Dim item As New Attachment With {.Content = File.ReadAllBytes(fileName), .Position = Position, .DisplayName = DisplayName}
        Items.Add(item)
        Return item
    End Function
End Class

Public Class Attachment
    Friend Content As Byte()
    Friend Position As Object
    Friend DisplayName As Object
End Class
