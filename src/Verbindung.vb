' The program's link to the layout control server: commands go out as lines on the command port
' and are answered with one line each ("0" accepted, "1;<message>" rejected); the event port
' sends one line per event, which is handed to EventDelegat.
Module Verbindung
    Delegate Sub MBSEDelegate(EText As String)

    Public EventDelegat As MBSEDelegate
    Public CE_Error As Exception
    Public C_Parameter() As String

    Dim CClient As TcpClient
    Dim EClient As TcpClient
    Dim CReader As StreamReader
    Dim CWriter As StreamWriter

    Sub Connect(Host As String, CommandPort As Integer, EventPort As Integer)
        CE_Error = Nothing
        Try
            CClient = New TcpClient(Host, CommandPort)
            CReader = New StreamReader(CClient.GetStream())
            CWriter = New StreamWriter(CClient.GetStream()) With {.AutoFlush = True}
            EClient = New TcpClient(Host, EventPort)
            Dim EReader As New StreamReader(EClient.GetStream())
            Dim Reader As New Thread(Sub() ReadEvents(EReader)) With {.IsBackground = True}
            Reader.Start()
        Catch ex As Exception
            CE_Error = ex
        End Try
    End Sub

    ' Runs until the event connection is closed; an exception ends it quietly.
    Private Sub ReadEvents(EReader As StreamReader)
        Try
            Dim EText As String = EReader.ReadLine()
            Do Until EText Is Nothing
                EventDelegat(EText)
                EText = EReader.ReadLine()
            Loop
        Catch
        End Try
    End Sub

    Function Send_Command(Text As String) As Boolean
        CE_Error = Nothing
        Try
            CWriter.WriteLine(Text)
            Dim Reply() As String = CReader.ReadLine().Split(";"c)
            C_Parameter = Reply.Skip(1).ToArray()
            Return Reply(0) = "0"
        Catch ex As Exception
            CE_Error = ex
            Return False
        End Try
    End Function

    Sub Disconnect()
        CClient?.Close()
        EClient?.Close()
    End Sub
End Module
