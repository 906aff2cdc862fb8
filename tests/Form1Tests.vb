' Each test plays the layout control server with its own listeners on 127.0.0.1:31285 and 31286,
' and runs a Form1 on a UI thread of its own, as the program does.
Public Class Form1Tests
    Implements IDisposable

    ReadOnly Commands As New TcpListener(IPAddress.Loopback, 31285)
    ReadOnly Events As New TcpListener(IPAddress.Loopback, 31286)
    Dim Form As Form1
    Dim CClient, EClient As TcpClient
    Dim CReader As StreamReader
    Dim CWriter, EWriter As StreamWriter

    Sub New()
        Commands.Start()
        Events.Start()
        ' Loaded is set from Form.Load, so the constructor returns only once the form exists and
        ' Invoke or BeginInvoke can reach it, failing after 10 seconds otherwise.
        Dim Loaded As New ManualResetEventSlim()
        Dim Ui As New Thread(Sub()
                                 Form = New Form1()
                                 AddHandler Form.Load, Sub() Loaded.Set()
                                 Application.Run(Form)
                             End Sub)
        ' WinForms needs a single-threaded apartment, and this has to be set before the thread
        ' starts.
        Ui.SetApartmentState(ApartmentState.STA)
        Ui.Start()
        Assert.True(Loaded.Wait(10000))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is closed on its own UI thread, then the program's connections, then the test's
        ' side, and the listeners last.
        Form.Invoke(Sub() Form.Close())
        Disconnect()
        CClient?.Close()
        EClient?.Close()
        Commands.Stop()
        Events.Stop()
    End Sub

    Private Shared Function Accept(Listener As TcpListener) As TcpClient
        ' Waiting on the async accept makes a missing connection fail after 10 seconds instead of
        ' hanging, and the receive timeout does the same for every later ReadLine on this client.
        Dim Client = Listener.AcceptTcpClientAsync()
        Assert.True(Client.Wait(10000), "no connection")
        Client.Result.ReceiveTimeout = 10000
        Return Client.Result
    End Function

    ' Clicks Connect, takes both connections and answers the first command, as the server does;
    ' a rejection is shown in the message box with the title Box, which is then closed.
    Private Function ConnectForm(Optional Reply As String = "0", Optional Box As String = Nothing) As String
        ' BeginInvoke is used, not Invoke, because the click handler blocks in Send_Command until
        ' its reply comes, and only this thread can accept and answer.
        Dim Clicked = Form.BeginInvoke(Sub() Form.BConnect.PerformClick())
        CClient = Accept(Commands)
        EClient = Accept(Events)
        CReader = New StreamReader(CClient.GetStream())
        CWriter = New StreamWriter(CClient.GetStream()) With {.AutoFlush = True}
        EWriter = New StreamWriter(EClient.GetStream()) With {.AutoFlush = True}
        Dim First = Answer(Reply)
        ' After a rejection the click handler waits on a message box, so Clicked can only complete
        ' once that box is closed.
        If Box IsNot Nothing Then CloseMessageBox(Box)
        Assert.True(Clicked.AsyncWaitHandle.WaitOne(10000), "Connect did not return")
        Return First
    End Function

    ' Reads one command line and answers it.
    Private Function Answer(Optional Reply As String = "0") As String
        Dim Command = CReader.ReadLine()
        CWriter.WriteLine(Reply)
        Return Command
    End Function

    ' Waits for the message box with this title and closes it.
    Private Sub CloseMessageBox(Title As String)
        Dim Box As Form = Nothing
        Assert.True(SpinWait.SpinUntil(Function()
                                           ' OpenForms is read on the UI thread through Invoke;
                                           ' the match is kept in Box so it can be closed after
                                           ' the spin ends.
                                           Box = Form.Invoke(Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(F) F.Text = Title))
                                           Return Box IsNot Nothing
                                       End Function, 10000), "no message box " & Title)
        Box.Invoke(Sub() Box.Close())
    End Sub

    <Fact>
    Sub ConnectOpensBothPortsAndSwitchesTheButtons()
        Assert.Equal("41;0", ConnectForm())
        Assert.False(Form.Invoke(Function() Form.BConnect.Enabled))
        Assert.True(Form.Invoke(Function() Form.BDisconnect.Enabled))
    End Sub

    <Fact>
    Sub RejectedConnectIsShownAndClosesTheLink()
        ConnectForm("1;Nicht bereit", "Kommandofehler")
        ' ReadLine returning Nothing shows that the program closed the command connection after
        ' the rejection.
        Assert.Null(CReader.ReadLine())
        Assert.True(Form.Invoke(Function() Form.BConnect.Enabled))
    End Sub

    <Fact>
    Sub SendCommandSendsTheTypedCommand()
        ConnectForm()
        Form.Invoke(Sub() Form.ECommand.Text = "305;WL;1")
        Dim Clicked = Form.BeginInvoke(Sub() Form.BCommand.PerformClick())
        Assert.Equal("305;WL;1", Answer())
        Assert.True(Clicked.AsyncWaitHandle.WaitOne(10000))
    End Sub

    <Fact>
    Sub EventIsShownAndAnsweredWithItsCommands()
        ConnectForm()
        EWriter.WriteLine("150;R1;BremsL")
        ' One event yields three commands in this order, and each is answered "0" before the next
        ' is read.
        Assert.Equal({"371;Lok1;1;100", "305;WL;1", "305;WR;0"}, {Answer(), Answer(), Answer()})
        Assert.Equal("150;R1;BremsL", Form.Invoke(Function() Form.LEvents.Text))
        EWriter.WriteLine("151;R1;WR;0")
        ' The speed command is rejected, so the program shows the "Kommandofehler" box, which must
        ' be closed for the test to end.
        Assert.Equal("371;Lok1;1;160", Answer("1;Lok1 antwortet nicht"))
        CloseMessageBox("Kommandofehler")
    End Sub

    <Fact>
    Sub DisconnectClosesBothConnections()
        ConnectForm()
        Form.Invoke(Sub() Form.BDisconnect.PerformClick())
        Assert.Null(CReader.ReadLine())
        ' A read of zero bytes means the program closed the event connection.
        Assert.Equal(0, EClient.GetStream().Read(New Byte(0) {}, 0, 1))
        Assert.True(Form.Invoke(Function() Form.BConnect.Enabled))
    End Sub

    <Fact>
    Sub StopIsSentOnlyWhileNoStartIsRecorded()
        ConnectForm()
        EWriter.WriteLine("150;R1;Stop")
        Assert.Equal("371;Lok1;1;0", Answer())
        EWriter.WriteLine("210;Start;1")
        Assert.Equal("371;Lok1;1;0.1", Answer())
        ' These three events are written with no read in between, so the next line must be the
        ' speed-0 command from the last Stop: neither the Stop while Start is 1 nor "210;Start;0"
        ' may send anything.
        EWriter.WriteLine("150;R1;Stop")
        EWriter.WriteLine("210;Start;0")
        EWriter.WriteLine("150;R1;Stop")
        Assert.Equal("371;Lok1;1;0", Answer())
    End Sub

    <Fact>
    Sub RejectedCommandKeepsTheServersMessage()
        ConnectForm()
        ' Send_Command blocks until this test answers, so it runs on a pool thread.
        Dim Sent = Task.Run(Function() Send_Command("999;x"))
        Answer("1;Unbekannter Kommandocode")
        Assert.False(Sent.Result)
        ' A rejection is no exception: CE_Error stays Nothing, and the text after ";" ends up in
        ' C_Parameter.
        Assert.Null(CE_Error)
        Assert.Equal("Unbekannter Kommandocode", C_Parameter(0))
    End Sub

    <Fact>
    Sub WithoutServerConnectAndCommandsFail()
        ' With the listeners stopped, the connection is refused, and Connect keeps that exception
        ' in CE_Error.
        Commands.Stop()
        Events.Stop()
        Connect("127.0.0.1", 31285, 31286)
        Assert.NotNull(CE_Error)
        Assert.False(Send_Command("41;0"))
        Assert.NotNull(CE_Error)
        Dim Clicked = Form.BeginInvoke(Sub() Form.BConnect.PerformClick())
        CloseMessageBox("Systemfehler")
        Assert.True(Clicked.AsyncWaitHandle.WaitOne(10000))
        Assert.True(Form.Invoke(Function() Form.BConnect.Enabled))
    End Sub
End Class
