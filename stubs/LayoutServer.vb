' Stand-in for the layout control server, which is a host program that commands the layout's
' devices and is not to be had here. It answers the program's commands on 127.0.0.1:31285 after
' checking only their code and number of fields, prints each command with its answer, and sends
' each line typed into this console as an event to every client of 127.0.0.1:31286.
Module LayoutServer
    ' Known command codes with their number of fields: 41;<value>, 305;<switch>;<state>,
    ' 371;<loco>;<direction>;<speed>.
    ReadOnly FieldCounts As New Dictionary(Of String, Integer) From {{"41", 2}, {"305", 3}, {"371", 4}}
    ReadOnly EventWriters As New List(Of StreamWriter)

    Sub Main()
        Dim Commands As New TcpListener(IPAddress.Loopback, 31285)
        Dim Events As New TcpListener(IPAddress.Loopback, 31286)
        Commands.Start()
        Events.Start()
        Call New Thread(Sub() ServeCommands(Commands)) With {.IsBackground = True}.Start()
        Call New Thread(Sub() AcceptEvents(Events)) With {.IsBackground = True}.Start()
        Console.WriteLine("Kommandos auf 127.0.0.1:31285, Ereignisse auf 127.0.0.1:31286. Jede eingegebene Zeile geht als Ereignis hinaus.")
        Dim EText As String = Console.ReadLine()
        Do Until EText Is Nothing
            SyncLock EventWriters
                For Each Writer In EventWriters.ToArray()
                    Try
                        Writer.WriteLine(EText)
                    Catch ex As IOException
                        EventWriters.Remove(Writer)
                    End Try
                Next
            End SyncLock
            EText = Console.ReadLine()
        Loop
    End Sub

    ' One command connection at a time; the next one is taken when it closes.
    Sub ServeCommands(Listener As TcpListener)
        Do
            Using Client = Listener.AcceptTcpClient()
                Dim Reader As New StreamReader(Client.GetStream())
                Dim Writer As New StreamWriter(Client.GetStream()) With {.AutoFlush = True}
                Try
                    Dim Command As String = Reader.ReadLine()
                    Do Until Command Is Nothing
                        Dim Answer As String = Check(Command)
                        Console.WriteLine(Command & " -> " & Answer)
                        Writer.WriteLine(Answer)
                        Command = Reader.ReadLine()
                    Loop
                Catch ex As IOException
                End Try
            End Using
        Loop
    End Sub

    Function Check(Command As String) As String
        Dim Fields() As String = Command.Split(";"c)
        Dim Count As Integer
        If Not FieldCounts.TryGetValue(Fields(0), Count) Then Return "1;Unbekannter Kommandocode '" & Fields(0) & "'"
        If Fields.Length <> Count Then Return "1;Kommando " & Fields(0) & " braucht " & Count & " Felder, nicht " & Fields.Length
        Return "0"
    End Function

    Sub AcceptEvents(Listener As TcpListener)
        Do
            Dim Client As TcpClient = Listener.AcceptTcpClient()
            SyncLock EventWriters
                EventWriters.Add(New StreamWriter(Client.GetStream()) With {.AutoFlush = True})
            End SyncLock
        Loop
    End Sub
End Module
