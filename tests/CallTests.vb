Imports GTAPIASM
Imports VBSIPServerApp

''' <summary>The window, the server's start and stop, and SIP calls in and out.</summary>
Public Class CallTests
    ''' <summary>
    ''' The ten entries are application types 0 to 9, which the other tests select by index; index 5
    ''' takes a folder in the sound file field, so that field stays enabled while Browse and the
    ''' DTMF timeout are disabled, and index 2 uses no file at all.
    ''' </summary>
    <Fact>
    Public Sub StartsWithTheTypesListedAndEachTypeEnablesItsFields()
        Dim f As New VBSIPServerAppMainForm
        f.Show()
        Dim types As ComboBox = CType(f.Controls.Find("cbxApplicationType", True)(0), ComboBox)
        ' Controls.Find searches nested containers and takes the first match; a misspelt name
        ' throws IndexOutOfRangeException rather than returning Nothing.
        Dim enabled As Func(Of String, Boolean) = Function(name) f.Controls.Find(name, True)(0).Enabled
        Assert.Equal(10, types.Items.Count)
        Assert.Equal("Play Sound", types.Text)
        Assert.True(enabled("btnBrowse") AndAlso enabled("dtmfTermStr"))
        types.SelectedIndex = 5
        Assert.True(enabled("editSoundFile") AndAlso Not enabled("btnBrowse") AndAlso Not enabled("dtmfTimeout"))
        types.SelectedIndex = 2
        Assert.False(enabled("editSoundFile"))
        CType(f.Controls.Find("btnExit", True)(0), Button).PerformClick()
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub BrowseFillsTheSoundFileFromTheOpenOrTheSaveDialog()
        Dim f As New VBSIPServerAppMainForm
        f.Show()
        ' With Play Sound (index 0) selected, Browse must return a file that already exists.
        Dim existing As String = Wav("pick.wav", Tone(100))
        Assert.Equal(existing, Browse(f, existing))
        ' Record Sound (index 1) makes Browse accept a name that does not exist yet; the GUID in
        ' "N" form makes sure the file is new.
        CType(f.Controls.Find("cbxApplicationType", True)(0), ComboBox).SelectedIndex = 1
        Dim target As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".wav")
        Assert.Equal(target, Browse(f, target))
        f.Close()
    End Sub

    ''' <summary>Presses Browse and, in the dialog that opens, types the file name and accepts.</summary>
    Private Shared Function Browse(ByVal f As Form, ByVal file As String) As String
        ' PerformClick below blocks inside the dialog's modal loop, and that loop keeps delivering
        ' messages, so this tick fires about 300 ms later while the dialog is open.
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               ' Stopping first makes the handler run only once, even if the
                               ' dialog stays open longer than one interval.
                               t.Stop()
                               ' Form 0 is the main window, so the second open form is taken to be
                               ' the dialog.
                               Dim dialog As Form = Application.OpenForms(1)
                               dialog.Controls.OfType(Of ComboBox)().ElementAt(1).Text = file
                               CType(dialog.AcceptButton, Button).PerformClick()
                           End Sub
        t.Start()
        CType(f.Controls.Find("btnBrowse", True)(0), Button).PerformClick()
        ' After the dialog closes, the form has copied the chosen path into the sound file field.
        Return f.Controls.Find("editSoundFile", True)(0).Text
    End Function

    <Fact>
    Public Sub StartAnswersCallsAndStopEndsThemAndGivesTheControlsBack()
        Using s As New Session(2)
            Assert.True(s.Ctl("btnDial1").Enabled AndAlso Not s.Ctl("btnExit").Enabled)
            ' The shipped ini leaves reg1's server empty, so no registration is tried.
            Assert.True(s.WaitFor(Function() s.Status(1) = "reg1: NotConfigured"))
            s.DialIn(0)
            ' Has checks far channel 0 by default, the channel DialIn used; type 2 (echo) answers
            ' the call.
            Assert.True(s.WaitFor(Function() s.Far.Has(GTAPIEventType.Connected) AndAlso s.Status(1) = "Connected"))
            s.Click("btnSIPStop")
            Assert.True(s.WaitFor(Function() s.Far.Has(GTAPIEventType.Disconnected)))
            Assert.Equal("IDLE", s.Status(1))
            Assert.True(s.Ctl("btnSIPStart").Enabled AndAlso s.Ctl("btnExit").Enabled AndAlso Not s.Ctl("btnDial1").Enabled)
        End Using
    End Sub

    ''' <summary>Answers the next SIP request that reaches a plain UDP peer with the status, and returns the request.</summary>
    Private Shared Function Answer(ByVal peer As UdpClient, ByVal status As String) As String
        ' Receive overwrites this endpoint with the sender, so the reply goes back to the same
        ' address and port.
        Dim from As New IPEndPoint(IPAddress.Any, 0)
        ' If nothing arrives within 5 s, Receive throws a SocketException, which fails the test.
        peer.Client.ReceiveTimeout = 5000
        Dim request As String = Encoding.ASCII.GetString(peer.Receive(from))
        ' A SIP response must repeat these headers so the server can match it to its transaction;
        ' matching is by exact, case-sensitive prefix, so only the full header names are copied.
        Dim heads As IEnumerable(Of String) = request.Split({vbCrLf}, StringSplitOptions.None).Where(Function(l) {"Via:", "From:", "To:", "Call-ID:", "CSeq:"}.Any(Function(h) l.StartsWith(h)))
        ' An empty line ends the headers; the reply has no body.
        Dim reply As Byte() = Encoding.ASCII.GetBytes("SIP/2.0 " & status & vbCrLf & String.Join(vbCrLf, heads) & vbCrLf & vbCrLf)
        peer.Send(reply, reply.Length, from)
        Return request
    End Function

    <Fact>
    Public Sub RegistersReg1AtTheRegistrarOfTheIni()
        Dim ini As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GTSIPServerApp.ini"))
        ' Session copies the shipped ini only when c:\GTSIPServerApp.ini is missing, so this
        ' edited copy, pointing reg1 at the local registrar, is the one the server reads.
        File.WriteAllText("c:\GTSIPServerApp.ini", ini.Replace("gtsrv.sip.reg1.server=", "gtsrv.sip.reg1.server=127.0.0.1:5090"))
        Try
            ' The registrar socket is bound before the session starts, so the first REGISTER is
            ' already waiting to be received.
            Using registrar As New UdpClient(New IPEndPoint(IPAddress.Loopback, 5090)), s As New Session(2)
                Assert.StartsWith("REGISTER sip:127.0.0.1:5060 ", Answer(registrar, "200 OK"))
                Assert.True(s.WaitFor(Function() s.Status(1) = "reg1: Registered 127.0.0.1:5090"))
            End Using
        Finally
            ' Deleting the edited ini lets later sessions copy the shipped one again.
            File.Delete("c:\GTSIPServerApp.ini")
        End Try
    End Sub

    <Fact>
    Public Sub RingingIsShownAndHangingUpBeforeTheAnswerCancels()
        ' A plain UDP socket on 5090 plays the callee, so the test decides each response itself.
        Using peer As New UdpClient(New IPEndPoint(IPAddress.Loopback, 5090)), s As New Session(2)
            s.Ctl("tbSIPAddr1").Text = "1@127.0.0.1:5090"
            s.Click("btnDial1")
            ' Answering the INVITE with 180 only, and never with 200, leaves the call ringing.
            Answer(peer, "180 Ringing")
            Assert.True(s.WaitFor(Function() s.Status(1) = "Ringing"))
            ' Pressing the same dial button during a call hangs it up; before the answer, that
            ' must send a CANCEL for the same request URI.
            s.Click("btnDial1")
            Assert.StartsWith("CANCEL sip:1@127.0.0.1:5090 ", Answer(peer, "200 OK"))
            Assert.True(s.WaitFor(Function() s.Status(1) = "IDLE"))
        End Using
    End Sub

    <Fact>
    Public Sub HundredOnChan1RingsIntoChan2AndTheBusyButtonHangsUp()
        Using s As New Session(2)
            ' The bare "100" is completed with reg1's domain, which is the address DialIn uses to
            ' reach this server, so channel 1 calls channel 2 of the same server.
            s.Ctl("tbSIPAddr1").Text = "100"
            s.Click("btnDial1")
            Assert.True(s.WaitFor(Function() s.Status(1) = "Connected" AndAlso s.Status(2) = "Connected"))
            s.Click("btnDial1")
            Assert.True(s.WaitFor(Function() s.Status(1) = "IDLE" AndAlso s.Status(2) = "IDLE"))
        End Using
    End Sub

    <Fact>
    Public Sub EachAddressFormIsDialedAndABareNumberNeedsADomain()
        ' The far end gets three channels, one for each address form dialed below.
        Using s As New Session(2, 3)
            s.Ctl("tbSIPAddr1").Text = "<sip:1@127.0.0.1:5070>"
            s.Ctl("tbSIPAddr2").Text = "sip:2@127.0.0.1:5070"
            s.Ctl("tbSIPAddr3").Text = "3@127.0.0.1:5070"
            For chan As Integer = 1 To 3
                s.Click("btnDial" & chan)
            Next
            ' Connected events are counted across all far channels, so each of the three forms
            ' must reach the far end.
            Assert.True(s.WaitFor(Function() s.Far.Events.Where(Function(e) e.type = GTAPIEventType.Connected).Count() = 3))
            s.Form.m_pEnv.CFG_SetValue("gtsrv.sip.reg1.domain", "")
            s.Ctl("tbSIPAddr4").Text = "100"
            s.Click("btnDial4")
            ' With the domain cleared, the bare number cannot be completed and channel 4 (index 3)
            ' stays at status 0.
            Assert.Equal(0, s.Form.m_pEnv.GetChannel(3).ch_status)
        End Using
    End Sub

    <Fact>
    Public Sub ARefusedCallShowsItsCode()
        ' A far end with no channels has none free for the INVITE, and the server shows the code
        ' of the rejection, 486 (Busy Here).
        Using s As New Session(2, 0)
            s.Ctl("tbSIPAddr1").Text = "1@127.0.0.1:5070"
            s.Click("btnDial1")
            Assert.True(s.WaitFor(Function() s.Status(1) = "Call failed: 486"))
        End Using
    End Sub
End Class
