' Windows Forms front end that lets the user pick one of ten SIP server application modes, start
' and stop a server environment object, and place or hang up calls on four channels. Start locks
' the setup controls, builds a VBSIPServerAppEnv with mode-specific configuration through
' InitSIPServer, then unlocks dialing. Stop reverses those enable states and tears the environment
' down through FreeSIPServer. While the environment exists, a timer pumps its pending events. The
' combo box index is the mode number that every handler switches on.
Imports GTAPIASM

Public Class VBSIPServerAppMainForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The running server environment. It is Nothing before Start and after Stop, which the timer
    ''' checks. Dial handlers use it unchecked, relying on the dial buttons being enabled only while
    ''' it exists.
    ''' </summary>
    Public m_pEnv As VBSIPServerAppEnv

    Private Sub VBSIPServerAppMainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Item order fixes the indices 0 to 9 that other handlers test by number, for example 5
        ' Music On Hold, 6 Conference, 7 Voice Activity Detection and 8 RTP Access. Inserting an
        ' item shifts all of them.
        cbxApplicationType.Items.Add("Play Sound")
        cbxApplicationType.Items.Add("Record Sound")
        cbxApplicationType.Items.Add("Echo Test")
        cbxApplicationType.Items.Add("Call Bridge")
        cbxApplicationType.Items.Add("DTMF Detector")
        cbxApplicationType.Items.Add("Music On Hold")
        cbxApplicationType.Items.Add("Conference")
        cbxApplicationType.Items.Add("Voice Activity Detection")
        cbxApplicationType.Items.Add("RTP Access")
        cbxApplicationType.Items.Add("Fax Detection")
        ' Moving the selection from none to 0 raises SelectedIndexChanged, which applies the Play
        ' Sound enable rules.
        cbxApplicationType.SelectedIndex = 0

        btnSIPStart.Enabled = True
        btnSIPStop.Enabled = False
        dtmfMaxDigits.Enabled = True
        dtmfTermStr.Enabled = True
        dtmfTimeout.Enabled = True

        dtmfMaxDigits.Text = "0"
        dtmfTermStr.Text = ""
        dtmfTimeout.Text = "0"

        ' Dialing stays unavailable until a server has been started.
        btnDial1.Enabled = False
        btnDial2.Enabled = False
        btnDial3.Enabled = False
        btnDial4.Enabled = False
        tbSIPAddr1.Enabled = False
        tbSIPAddr2.Enabled = False
        tbSIPAddr3.Enabled = False
        tbSIPAddr4.Enabled = False


    End Sub

    Private Sub cbxApplicationType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxApplicationType.SelectedIndexChanged
        ' Modes 0 and 1 (play and record) use a sound file and the DTMF settings. Mode 5 takes a
        ' typed file name but no browse button or DTMF settings. Every other mode uses neither.
        Select Case cbxApplicationType.SelectedIndex
            Case 0, 1
                editSoundFile.Enabled = True
                btnBrowse.Enabled = True
                dtmfMaxDigits.Enabled = True
                dtmfTermStr.Enabled = True
                dtmfTimeout.Enabled = True
            Case 5
                editSoundFile.Enabled = True
                btnBrowse.Enabled = False
                dtmfMaxDigits.Enabled = False
                dtmfTermStr.Enabled = False
                dtmfTimeout.Enabled = False
            Case Else
                editSoundFile.Enabled = False
                btnBrowse.Enabled = False
                dtmfMaxDigits.Enabled = False
                dtmfTermStr.Enabled = False
                dtmfTimeout.Enabled = False
        End Select

    End Sub

    Private Sub btnSIPStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSIPStart.Click
        cbxApplicationType.Enabled = False
        editSoundFile.Enabled = False
        btnBrowse.Enabled = False
        btnSIPStart.Enabled = False
        btnSIPStop.Enabled = True
        btnExit.Enabled = False
        dtmfMaxDigits.Enabled = False
        dtmfTermStr.Enabled = False
        dtmfTimeout.Enabled = False

        ' Setup controls are disabled before the environment is built, so the selected mode cannot
        ' change while the server runs.
        InitSIPServer(cbxApplicationType.SelectedIndex)

        btnDial1.Enabled = True
        btnDial2.Enabled = True
        btnDial3.Enabled = True
        btnDial4.Enabled = True
        tbSIPAddr1.Enabled = True
        tbSIPAddr2.Enabled = True
        tbSIPAddr3.Enabled = True
        tbSIPAddr4.Enabled = True

    End Sub

    Private Sub btnSIPStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSIPStop.Click
        cbxApplicationType.Enabled = True
        ' These rules duplicate SelectedIndexChanged, so a change to one must be made in the
        ' other.
        Select Case cbxApplicationType.SelectedIndex
            Case 0, 1
                editSoundFile.Enabled = True
                btnBrowse.Enabled = True
                dtmfMaxDigits.Enabled = True
                dtmfTermStr.Enabled = True
                dtmfTimeout.Enabled = True
            Case 5
                editSoundFile.Enabled = True
                btnBrowse.Enabled = False
                dtmfMaxDigits.Enabled = False
                dtmfTermStr.Enabled = False
                dtmfTimeout.Enabled = False
            Case Else
                editSoundFile.Enabled = False
                btnBrowse.Enabled = False
                dtmfMaxDigits.Enabled = False
                dtmfTermStr.Enabled = False
                dtmfTimeout.Enabled = False
        End Select

        btnSIPStart.Enabled = True
        btnSIPStop.Enabled = False

        btnDial1.Enabled = False
        btnDial2.Enabled = False
        btnDial3.Enabled = False
        btnDial4.Enabled = False
        tbSIPAddr1.Enabled = False
        tbSIPAddr2.Enabled = False
        tbSIPAddr3.Enabled = False
        tbSIPAddr4.Enabled = False

        ' Teardown runs only after the dial controls are disabled, so no dial can reach m_pEnv
        ' once it is Nothing. Exit is re-enabled only after that.
        FreeSIPServer()
        btnExit.Enabled = True
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each call replaces m_pEnv with a new environment. The environment is created and given the
    ''' window handle before any configuration is set. All configuration values are set before
    ''' StartServer is called.
    ''' </summary>
    Public Sub InitSIPServer(ByVal nCurSel As Integer)
        m_pEnv = New VBSIPServerAppEnv
        m_pEnv.m_nCurSel = nCurSel
        m_pEnv.m_pMainWnd = Me

        m_pEnv.CreateEnv()
        m_pEnv.SetMainWnd(Me.Handle.ToInt32)

        m_pEnv.CFG_SetValue("gtsrv.sip.callcontrol.auto.acceptcall", "1")
        m_pEnv.CFG_SetValue("gtsrv.sip.callcontrol.auto.ringcall", "0")

        ' With nCurSel = 6, the server model is set to 0, one conference room is enabled, and the
        ' shared confHandle is reset to 0. Any other mode sets the room count to 0.
        If nCurSel = 6 Then	   'for Conference
            m_pEnv.CFG_SetValue("gtsrv.sip.server.model", "0")
            m_pEnv.CFG_SetValue("gtsrv.sip.conference.room", "1")
            VBSIPServerAppEnv.confHandle = 0
        Else
            m_pEnv.CFG_SetValue("gtsrv.sip.conference.room", "0")
        End If

        If nCurSel = 7 Then
            m_pEnv.CFG_SetValue("gtsrv.sip.on.in.vad", "1")
        Else
            m_pEnv.CFG_SetValue("gtsrv.sip.on.in.vad", "0")
        End If
        If nCurSel = 8 Then
            m_pEnv.CFG_SetValue("gtsrv.sip.on.rtp.packet", "1")
        Else
            m_pEnv.CFG_SetValue("gtsrv.sip.on.rtp.packet", "0")
        End If
        m_pEnv.CFG_SetValue("gtsrv.config.filename", "c:\GTSIPServerApp.ini")

        m_pEnv.StartServer()
        ' Registration status is requested immediately after the server starts.
        m_pEnv.Send_GetRegStatus(0)

        If m_pEnv.m_nCurSel = 6 Then	   'for Conference
        End If
    End Sub

    ''' <summary>
    ''' Requires m_pEnv to be set. In conference mode, the conference handle is destroyed before the
    ''' server stops, then the environment is destroyed and released.
    ''' </summary>
    Public Sub FreeSIPServer()
        If m_pEnv.m_nCurSel = 6 Then	   'for Conference
            m_pEnv.DestroyConf(VBSIPServerAppEnv.confHandle)
        End If
        m_pEnv.StopServer()
        m_pEnv.DestroyEnv()
        m_pEnv = Nothing
    End Sub

    ''' <summary>
    ''' Maps channel 0 to 3 onto the four status labels. Any other channel number is ignored.
    ''' </summary>
    Public Sub Log(ByVal ch As Integer, ByVal info As String)
        If ch = 0 Then
            Chan1Status.Text = info
        End If
        If ch = 1 Then
            Chan2Status.Text = info
        End If
        If ch = 2 Then
            Chan3Status.Text = info
        End If
        If ch = 3 Then
            Chan4Status.Text = info
        End If
    End Sub

    ''' <summary>
    ''' Play Sound (mode 0) needs an existing file, so it uses an open dialog. Any other mode that
    ''' enables Browse gets a save dialog. FilterIndex 2 preselects "All files".
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim openFileDialog As New OpenFileDialog
        Dim saveFileDialog As New SaveFileDialog

        openFileDialog.InitialDirectory = "c:\"
        openFileDialog.Filter = "wav files (*.wav)|*.wav|All files (*.*)|*.*"
        openFileDialog.FilterIndex = 2
        openFileDialog.RestoreDirectory = True

        saveFileDialog.InitialDirectory = "c:\"
        saveFileDialog.Filter = "wav files (*.wav)|*.wav|All files (*.*)|*.*"
        saveFileDialog.FilterIndex = 2
        saveFileDialog.RestoreDirectory = True

        If cbxApplicationType.SelectedIndex = 0 Then
            If openFileDialog.ShowDialog() = DialogResult.OK Then
                editSoundFile.Text = openFileDialog.FileName
            End If
        Else
            If saveFileDialog.ShowDialog() = DialogResult.OK Then
                editSoundFile.Text = saveFileDialog.FileName
            End If
        End If

    End Sub

    ''' <summary>
    ''' Events are processed on the UI thread, and only while an environment exists.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Not m_pEnv Is Nothing Then
            m_pEnv.ProcessGTAPIEvent()
        End If
    End Sub

    ''' <summary>
    ''' If the channel is busy (ch_status not 0), the button hangs up instead of dialing. Otherwise
    ''' the address is normalised before Send_Make. For example, "&lt;sip:a@b&gt;" is kept as is,
    ''' "sip:a@b" becomes "&lt;sip:a@b&gt;", and "alice@host" becomes "&lt;sip:alice@host&gt;". A
    ''' bare "alice" with reg1 domain "corp" becomes "&lt;sip:alice@corp&gt;". With no domain
    ''' configured, nothing is dialed.
    ''' </summary>
    Private Sub DialButtonPressed(ByVal ch As Integer, ByVal sAddr As String)
        Dim channel As GTAPIASM.GTAPIChan
        Dim sSIPAddr As String

        channel = m_pEnv.GetChannel(ch)
        If Not (channel.ch_status = 0) Then
            m_pEnv.Send_HangUp(ch, 0, "")
            Return
        End If
        If sAddr.IndexOf("<sip:") = 0 Then
            sSIPAddr = sAddr
        ElseIf sAddr.IndexOf("sip:") = 0 Then
            sSIPAddr = "<" & sAddr & ">"
        ElseIf sAddr.IndexOf("@") > 0 Then	   ' sAddr contains a domain
            sSIPAddr = "<sip:" & sAddr & ">"
        Else
            If m_pEnv.CFG_GetValue("gtsrv.sip.reg1.domain", "").Length > 0 Then
                sSIPAddr = "<sip:" & sAddr & "@" & m_pEnv.CFG_GetValue("gtsrv.sip.reg1.domain", "") & ">"
            Else
                Return
            End If
        End If
        m_pEnv.Send_Make(ch, sSIPAddr, "")
    End Sub

   
    ''' <summary>
    ''' Dial buttons 1 to 4 drive channels 0 to 3 with their matching address boxes.
    ''' </summary>
    Private Sub btnDial1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDial1.Click
        DialButtonPressed(0, tbSIPAddr1.Text)
    End Sub

    Private Sub btnDial2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDial2.Click
        DialButtonPressed(1, tbSIPAddr2.Text)
    End Sub

    Private Sub btnDial3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDial3.Click
        DialButtonPressed(2, tbSIPAddr3.Text)
    End Sub

    Private Sub btnDial4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDial4.Click
        DialButtonPressed(3, tbSIPAddr4.Text)
    End Sub

End Class
