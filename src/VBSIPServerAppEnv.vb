Imports GTAPIASM

''' <summary>
''' The program's call logic: turns each event of the SIP server into a status line and, for an
''' answered call, into the action of the application chosen in the list (m_nCurSel).
''' </summary>
Public Class VBSIPServerAppEnv
    Inherits GTAPIASM.GTAPIEnv

    ''' <summary>
    ''' Index of the application chosen in the form's list. StartApplication acts on 0 to 6 and 8,
    ''' and any other value starts nothing. The Digit branch uses 4 and the FaxTone branch uses 9.
    ''' </summary>
    Public m_nCurSel As Integer
    Public m_pMainWnd As VBSIPServerAppMainForm
    ''' <summary>The Conference room, created by the first connected call; 0 while there is none.</summary>
    Public Shared confHandle As Integer

    ''' <summary>
    ''' Channels whose call came in. Only these start an application when Connected arrives and have
    ''' their digits and RTP packets handled. Disconnected removes the channel.
    ''' </summary>
    Private m_incoming As New HashSet(Of Integer)
    ''' <summary>
    ''' Bridge pairs, stored in both directions so that a hang-up on either side finds the other.
    ''' </summary>
    Private m_partner As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' First channel of a bridge, waiting for a second call; -1 when no channel is waiting.
    ''' </summary>
    Private m_nWaiting As Integer = -1
    ''' <summary>
    ''' Digits collected for each channel. StartApplication creates the entry empty on each new
    ''' call.
    ''' </summary>
    Private m_digits As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' RTP packets counted for each channel. StartApplication sets the entry to 0 on each new call.
    ''' </summary>
    Private m_packets As New Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Receives each queued event in turn and turns it into a status line. Connected, Disconnected,
    ''' Digit and RtpPacket can also change the call state above.
    ''' </summary>
    Protected Overrides Sub OnGTAPIEvent(ByVal ev As GTAPIEvent)
        Dim ch As Integer = ev.ch
        Select Case ev.type
            Case GTAPIEventType.IncomingCall
                m_incoming.Add(ch)
                Log(ch, "Incoming call from " & ev.text)
            Case GTAPIEventType.Ringing
                Log(ch, "Ringing")
            Case GTAPIEventType.Connected
                Log(ch, "Connected")
                ' Outgoing calls only log here; no application is started for them.
                If m_incoming.Contains(ch) Then StartApplication(ch)
            Case GTAPIEventType.CallFailed
                Log(ch, "Call failed: " & ev.code)
            Case GTAPIEventType.Disconnected
                m_incoming.Remove(ch)
                Log(ch, "IDLE")
                ' Clears the waiting slot if its caller hangs up first, so the next call does not
                ' get bridged to an idle channel.
                If m_nWaiting = ch Then m_nWaiting = -1
                Dim partner As Integer
                If m_partner.TryGetValue(ch, partner) Then
                    ' Both entries go before the partner is hung up. If a Disconnected for the
                    ' partner follows, it finds no entry and does not hang up in turn.
                    m_partner.Remove(ch)
                    m_partner.Remove(partner)
                    Send_HangUp(partner, 0, "")
                End If
            Case GTAPIEventType.RegStatus
                ' The channel is shown 1-based, so channel 0 gives "reg1: Registered ...". TrimEnd
                ' drops the trailing space when the text is empty.
                Log(ch, ("reg" & (ch + 1) & ": " & CType(ev.code, GTAPIRegState).ToString() & " " & ev.text).TrimEnd())
            Case GTAPIEventType.PlayStarted
                Log(ch, "Playing " & ev.text)
            Case GTAPIEventType.PlayDone, GTAPIEventType.RecordDone
                Log(ch, If(ev.type = GTAPIEventType.PlayDone, "Play", "Record") & " ended: " & CType(ev.code, GTAPIReason).ToString() & ", digits: " & ev.text)
            Case GTAPIEventType.Digit
                If m_nCurSel = 4 AndAlso m_incoming.Contains(ch) Then
                    ' Appends to the string that StartApplication case 4 began. For example,
                    ' digits 1 then 2 log "12".
                    m_digits(ch) &= ev.text
                    Log(ch, "DTMF digits: " & m_digits(ch))
                End If
            Case GTAPIEventType.VoiceOn
                Log(ch, "Voice")
            Case GTAPIEventType.VoiceOff
                Log(ch, "Silence")
            Case GTAPIEventType.RtpPacket
                If m_incoming.Contains(ch) Then
                    ' Echoes the payload back on the same channel. The count grows by one per
                    ' packet, so the third packet logs "RTP packets: 3".
                    Send_RTP(ch, ev.data)
                    m_packets(ch) += 1
                    Log(ch, "RTP packets: " & m_packets(ch))
                End If
            Case GTAPIEventType.FaxTone
                If m_nCurSel = 9 Then Log(ch, "Fax tone detected")
        End Select
    End Sub

    ''' <summary>Indexes follow the Application Type list of the form's Load.</summary>
    Private Sub StartApplication(ByVal ch As Integer)
        Dim w As VBSIPServerAppMainForm = m_pMainWnd
        Select Case m_nCurSel
            Case 0
                ' Val reads the leading number, so an empty box gives 0 and "5s" gives 5.
                PlayFile(ch, w.editSoundFile.Text, w.dtmfTermStr.Text, CInt(Val(w.dtmfMaxDigits.Text)), CInt(Val(w.dtmfTimeout.Text)))
                Log(ch, "Playing " & w.editSoundFile.Text)
            Case 1
                RecordFile(ch, w.editSoundFile.Text, w.dtmfTermStr.Text, CInt(Val(w.dtmfMaxDigits.Text)), CInt(Val(w.dtmfTimeout.Text)))
                Log(ch, "Recording " & w.editSoundFile.Text)
            Case 2
                ' The channel is routed to itself, so the caller hears their own voice.
                ConnectAudio(ch, ch)
            Case 3
                ' With channel 0 waiting, a call on channel 2 is routed both ways. Channel 2 logs
                ' "Bridged with Chan 1", channel 0 logs "Bridged with Chan 3", and the slot is
                ' freed.
                If m_nWaiting < 0 Then
                    m_nWaiting = ch
                    Log(ch, "Waiting for a second call to bridge")
                Else
                    ConnectAudio(ch, m_nWaiting)
                    ConnectAudio(m_nWaiting, ch)
                    m_partner(ch) = m_nWaiting
                    m_partner(m_nWaiting) = ch
                    Log(ch, "Bridged with Chan " & (m_nWaiting + 1))
                    Log(m_nWaiting, "Bridged with Chan " & (ch + 1))
                    m_nWaiting = -1
                End If
            Case 4
                m_digits(ch) = ""
            Case 5
                PlayFolder(ch, w.editSoundFile.Text)
            Case 6
                ' The room is shared by every call. If CreateConf gives 0, the handle stays 0 and
                ' creation is tried again on the next call.
                If confHandle = 0 Then confHandle = CreateConf()
                JoinConf(confHandle, ch)
                Log(ch, "In conference room " & confHandle)
            Case 8
                m_packets(ch) = 0
        End Select
    End Sub

    ''' <summary>
    ''' Passes the channel along so the form can place the line under that channel.
    ''' </summary>
    Private Sub Log(ByVal ch As Integer, ByVal info As String)
        m_pMainWnd.Log(ch, info)
    End Sub
End Class
