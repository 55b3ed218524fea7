' Stand-in for SQL Server. It listens on 127.0.0.1 at the port given second (1433 when none) and
' speaks as much TDS as System.Data.SqlClient needs to run a stored procedure with
' ExecuteNonQuery: PRELOGIN (no encryption), LOGIN7 and RPC. Its database is a catalog of
' procedure names, one a line, read from the file given first. A procedure in the catalog runs and
' does nothing else; any other name fails as SQL Server fails it. It prints one line a call.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module SqlServer
    Const PRELOGIN As Byte = &H12, LOGIN7 As Byte = &H10, RPC As Byte = &H3
    Const DONE As Byte = &HFD, DONEPROC As Byte = &HFE, DONE_ERROR As UShort = 2
    Dim catalog As HashSet(Of String)

    Sub Main(args As String())
        catalog = New HashSet(Of String)(File.ReadAllLines(args(0)).Select(Function(line) line.Trim()), StringComparer.OrdinalIgnoreCase)
        Dim listener As New TcpListener(IPAddress.Loopback, If(args.Length > 1, CInt(args(1)), 1433))
        listener.Start()
        Console.WriteLine("Listening on " & listener.LocalEndpoint.ToString())
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            session.Start()
        Loop
    End Sub

    Sub Serve(client As TcpClient)
        Using client
            Dim stream = client.GetStream()
            Dim type As Byte
            Dim message = ReadMessage(stream, type)
            While message IsNot Nothing
                Select Case type
                    Case PRELOGIN
                        ' VERSION 15.0 and ENCRYPTION 2, encryption not supported.
                        Reply(stream, Sub(w) w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 0, 0, 0, 0, 2}))
                    Case LOGIN7
                        Reply(stream, Sub(w)
                                          Const name = "SqlServer stand-in"
                                          w.Write(CByte(&HAD)) ' LOGINACK: SQL interface, TDS 7.4, server name and version
                                          w.Write(CUShort(1 + 4 + 1 + name.Length * 2 + 4))
                                          w.Write(New Byte() {1, &H74, 0, 0, 4})
                                          WriteText(w, name, False)
                                          w.Write(New Byte() {15, 0, 0, 0})
                                          WriteDone(w, DONE, 0)
                                      End Sub)
                    Case RPC
                        ' The procedure's name, in UTF-16 after its length, follows ALL_HEADERS,
                        ' whose first four bytes give its whole length.
                        Dim at = BitConverter.ToInt32(message, 0)
                        Dim name = Encoding.Unicode.GetString(message, at + 2, BitConverter.ToUInt16(message, at) * 2)
                        If catalog.Contains(name) Then
                            Console.WriteLine(name)
                            Reply(stream, Sub(w)
                                              w.Write(CByte(&H79)) ' RETURNSTATUS 0
                                              w.Write(0)
                                              WriteDone(w, DONEPROC, 0)
                                          End Sub)
                        Else
                            Dim text = "Could not find stored procedure '" & name & "'."
                            Console.WriteLine(text)
                            Reply(stream, Sub(w)
                                              w.Write(CByte(&HAA)) ' ERROR 2812, state 62, class 16, line 1
                                              w.Write(CUShort(4 + 1 + 1 + 2 + text.Length * 2 + 1 + 1 + 4))
                                              w.Write(2812)
                                              w.Write(New Byte() {62, 16})
                                              WriteText(w, text, True)
                                              WriteText(w, "", False)
                                              WriteText(w, "", False)
                                              w.Write(1)
                                              WriteDone(w, DONEPROC, DONE_ERROR)
                                          End Sub)
                        End If
                End Select
                message = ReadMessage(stream, type)
            End While
        End Using
    End Sub

    ''' <summary>
    ''' Joins a message's packets up to the one whose status has the end bit. A pooled connection
    ''' also sets the reset bit there; this server keeps no session state, so nothing is reset.
    ''' </summary>
    Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFully(stream, header) Then Return Nothing
            type = header(0)
            Dim body((CInt(header(2)) << 8 Or header(3)) - 9) As Byte
            If Not ReadFully(stream, body) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Function ReadFully(stream As Stream, buffer As Byte()) As Boolean
        Dim count = 0
        Try
            Do While count < buffer.Length
                Dim read = stream.Read(buffer, count, buffer.Length - count)
                If read = 0 Then Return False
                count += read
            Loop
        Catch ex As IOException
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Sends the tokens that write puts down as one tabular result packet.</summary>
    Sub Reply(stream As Stream, write As Action(Of BinaryWriter))
        Dim body As New MemoryStream()
        write(New BinaryWriter(body))
        Dim length = CInt(body.Length) + 8
        stream.Write(New Byte() {4, 1, CByte(length >> 8), CByte(length And 255), 0, 0, 1, 0}, 0, 8)
        body.WriteTo(stream)
    End Sub

    Sub WriteText(w As BinaryWriter, text As String, longLength As Boolean)
        If longLength Then w.Write(CUShort(text.Length)) Else w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Sub WriteDone(w As BinaryWriter, token As Byte, status As UShort)
        w.Write(token)
        w.Write(status)
        w.Write(CUShort(0))
        w.Write(0L)
    End Sub
End Module
