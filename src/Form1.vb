''' <summary>
''' Turns incoming event text into command strings for the connection and shows it on the form.
''' Form1_Load puts SELLARIOEvent into the shared EventDelegat. SELLARIOEvent passes each text
''' through Invoke to EventEvaluate, which splits the text on semicolons and picks a branch from the
''' first field. Every failed Send_Command is reported through C_Fehler. LStart is set by status
''' events and read by route events, and it is the only state kept between events. The connect and
''' disconnect buttons switch their Enabled states against each other.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Invoke uses this delegate to run EventEvaluate on the form's own thread, whatever thread
    ''' raised the event.
    ''' </summary>
    Dim SetEventMain As MBSEDelegate = AddressOf EventEvaluate
    ''' <summary>
    ''' True after a 210;Start;1 event whose send succeeded, until 210;Start;0 arrives. While it is
    ''' True, a Stop route sends nothing.
    ''' </summary>
    Dim LStart As Boolean = False
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' From here on, event text handed to EventDelegat reaches this form.
        EventDelegat = AddressOf SELLARIOEvent
        BDisconnect.Enabled = False
    End Sub

    Sub SELLARIOEvent(EText As String)
        ' Invoke waits until EventEvaluate has finished on the form's thread.
        Invoke(SetEventMain, EText)
    End Sub

    Private Sub EventEvaluate(EText As String)
        Dim I() As String

        LEvents.Text = EText
        ' Fields are indexed without a length check, so each event needs as many fields as its
        ' case reads. For example, 150;x;Stop gives I(2) = "Stop".
        I = EText.Split(";")
        Select Case I(0)
            Case "50" 'Lok Impulse
                If I(1) = "Vorheizen" = True Then
                    If Send_Command("371;Lok1;1;100") = False Then
                        C_Fehler()
                    Else
                        'Hier Code einfügen
                    End If
                Else
                    'Hier Code einfügen
                End If
            Case "51" 'Lok Impulses
            Case "100" 'Schalter
            Case "150" 'Routen
                ' With LStart True, a Stop goes to the else branch, matches neither brake name
                ' there and so sends nothing.
                If I(2) = "Stop" = True And LStart = False Then
                    If Send_Command("371;Lok1;1;0") = False Then
                        C_Fehler()
                        Exit Sub
                    End If
                    LStart = False
                Else
                    ' Both brake routes first send the same command, then set WL and WR to
                    ' opposite values. BremsL gives WL 1 and WR 0, and BremsL1 gives WL 0 and WR
                    ' 1. Exit Sub after a failure keeps the rest of the sequence from being sent.
                    If I(2) = "BremsL" = True Or I(2) = "BremsL1" = True Then
                        If Send_Command("371;Lok1;1;100") = False Then
                            C_Fehler()
                            Exit Sub
                        End If
                        If I(2) = "BremsL" = True Then
                            If Send_Command("305;WL;1") = False Then
                                C_Fehler()
                                Exit Sub
                            End If
                            If Send_Command("305;WR;0") = False Then
                                C_Fehler()
                            Else
                                'Hier Code einfügen
                            End If
                        Else
                            If Send_Command("305;WL;0") = False Then
                                C_Fehler()
                                Exit Sub
                            End If
                            If Send_Command("305;WR;1") = False Then
                                C_Fehler()
                            Else
                                'Hier Code einfügen
                            End If
                        End If
                    Else
                        'Hier Code einfügen
                    End If
                End If
            Case "151" 'Rückmelder
                ' Only WR feedback sends anything. Value 0 sends 160 as the last field, value 1
                ' sends 220, and any other item or value sends nothing.
                If I(2) = "WR" = True And I(3) = "0" = True Then
                    If Send_Command("371;Lok1;1;160") = False Then
                        C_Fehler()
                    End If
                Else
                    If I(2) = "WR" = True And I(3) = "1" = True Then
                        If Send_Command("371;Lok1;1;220") = False Then
                            C_Fehler()
                        End If
                    End If
                End If
                'Hier Code einfügen
            Case "200" 'Baustein
            Case "210" 'Status
                If I(1) = "Start" = True And I(2) = "1" = True Then
                    ' LStart becomes True only if this send succeeds. A failed send leaves it
                    ' unchanged.
                    If Send_Command("371;Lok1;1;0.1") = False Then
                        C_Fehler()
                        Exit Sub
                    End If
                    LStart = True
                Else
                    If I(1) = "Start" = True And I(2) = "0" = True Then
                        LStart = False
                    End If
                End If
        End Select
    End Sub

    Private Sub C_Fehler()
        ' A non-null CE_Error holds an exception, and its message is shown. Otherwise the first
        ' entry of C_Parameter is shown under a command-error title.
        If CE_Error Is Nothing Then
            MessageBox.Show(C_Parameter(0), "Kommandofehler")
        Else
            MessageBox.Show(CE_Error.Message, "Systemfehler")
        End If

    End Sub

    Private Sub BConnect_Click(sender As Object, e As EventArgs) Handles BConnect.Click
        ' Both ports, 31285 and 31286, are on the local machine.
        Connect("127.0.0.1", 31285, 31286)
        ' A failed Connect leaves its exception in CE_Error; a half-open link is closed again.
        If CE_Error IsNot Nothing OrElse Send_Command("41;0") = False Then
            Disconnect()
            C_Fehler()
            Exit Sub
        End If
        ' The buttons change only after both the link and the 41;0 command succeed.
        BConnect.Enabled = False
        BDisconnect.Enabled = True
    End Sub

    Private Sub BDisconnect_Click(sender As Object, e As EventArgs) Handles BDisconnect.Click
        Disconnect()
        BConnect.Enabled = True
        BDisconnect.Enabled = False
    End Sub

    Private Sub BCommand_Click(sender As Object, e As EventArgs) Handles BCommand.Click
        ' The typed text is sent exactly as entered, with no check here.
        If Send_Command(ECommand.Text) = False Then
            C_Fehler()
        End If
    End Sub
End Class
