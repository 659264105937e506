' Stand-in for GTAPIASM, the outside SIP server SDK, which cannot be had. A small working
' replacement with only the members that VBSIPServerApp calls: SIP over UDP, RTP with G.711
' mu-law (payload type 0) in 20 ms frames, and the media work of the call applications (play,
' record, audio routing, conference, and DTMF, voice activity and fax tone detection).

Public Enum GTAPIEventType
    IncomingCall
    Ringing
    Connected
    Disconnected
    CallFailed
    RegStatus
    PlayStarted
    PlayDone
    RecordDone
    Digit
    VoiceOn
    VoiceOff
    RtpPacket
    FaxTone
End Enum

''' <summary>Why a play or a record ended: the code of PlayDone and RecordDone.</summary>
Public Enum GTAPIReason
    EndOfFile
    TermDigit
    MaxDigits
    Timeout
    HangUp
    FileError
End Enum

''' <summary>The code of RegStatus.</summary>
Public Enum GTAPIRegState
    NotConfigured
    Registering
    Registered
    Failed
End Enum

Public Class GTAPIEvent
    Public type As GTAPIEventType
    Public ch As Integer
    ''' <summary>The SIP code (CallFailed), a GTAPIReason or a GTAPIRegState.</summary>
    Public code As Integer
    ''' <summary>The caller (IncomingCall), the digits (Digit, PlayDone, RecordDone), the file (PlayStarted) or the registrar.</summary>
    Public text As String
    ''' <summary>The RTP payload (RtpPacket).</summary>
    Public data As Byte()
End Class

Public Class GTAPIChan
    ''' <summary>0 idle, 1 call being set up, 2 connected.</summary>
    Public ch_status As Integer
    Friend index As Integer, incoming As Boolean, cseq As Integer
    Friend callId As String = "", localTag, localHdr, remoteHdr, remoteTarget, branch As String
    Friend remoteEP, rtpPeer As IPEndPoint
    Friend rtp As UdpClient, rtpSeq, rtpTs As Integer, ssrc As Integer = New Random().Next()
    ''' <summary>Decoded incoming frames, and the one taken for this 20 ms tick.</summary>
    Friend inQ As New Queue(Of Short()), cur As Short()
    ''' <summary>The channel whose incoming audio this one sends (-1: none), and its conference.</summary>
    Friend source As Integer = -1, conf As Integer
    ''' <summary>0 none, 1 play, 2 record: the one that the DTMF rules and the timeout end.</summary>
    Friend mode As Integer, termStr, digits As String, maxDigits As Integer, deadline As DateTime
    Friend play As Short(), playPos As Integer, folder As String = "", rec As WaveFileWriter
    Friend lastDigit As Char, digitFrames, loud, quiet, faxFrames As Integer, voice As Boolean
End Class

Partial Public Class GTAPIEnv
    Private m_cfg As Dictionary(Of String, String)
    Private m_chans As GTAPIChan()
    Private m_sip As UdpClient
    Private m_ip, m_user As String, m_port As Integer
    Private m_reg As GTAPIChan, m_regState As GTAPIRegState
    Private m_events As New Queue(Of GTAPIEvent)
    Private m_lock As New Object
    Private m_running, m_vad, m_rtpEvents As Boolean
    Private m_nextConf As Integer
    Private m_rnd As New Random

    Public Sub CreateEnv()
        m_cfg = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    End Sub

    Public Sub DestroyEnv()
        m_cfg = Nothing
    End Sub

    ''' <summary>Kept for the SDK's callers: events are fetched by ProcessGTAPIEvent.</summary>
    Public Sub SetMainWnd(ByVal hWnd As Integer)
    End Sub

    Public Sub CFG_SetValue(ByVal key As String, ByVal value As String)
        m_cfg(key) = value
    End Sub

    Public Function CFG_GetValue(ByVal key As String, ByVal def As String) As String
        Dim value As String = Nothing
        Return If(m_cfg.TryGetValue(key, value), value, def)
    End Function

    ''' <summary>
    ''' Reads the keys not set by CFG_SetValue from the file named by gtsrv.config.filename, binds
    ''' SIP and one RTP socket a channel, and registers reg1 when a registrar is set.
    ''' </summary>
    Public Sub StartServer()
        Dim file As String = CFG_GetValue("gtsrv.config.filename", "")
        If IO.File.Exists(file) Then
            For Each line As String In IO.File.ReadAllLines(file)
                Dim key As String = line.Split("="c)(0).Trim()
                If line.Contains("=") AndAlso Not line.StartsWith(";") AndAlso Not m_cfg.ContainsKey(key) Then m_cfg(key) = line.Substring(line.IndexOf("="c) + 1).Trim()
            Next
        End If
        m_ip = CFG_GetValue("gtsrv.sip.ip", "127.0.0.1")
        m_port = CInt(CFG_GetValue("gtsrv.sip.port", "5060"))
        m_user = CFG_GetValue("gtsrv.sip.reg1.user", "gtapi")
        m_vad = CFG_GetValue("gtsrv.sip.on.in.vad", "0") = "1"
        m_rtpEvents = CFG_GetValue("gtsrv.sip.on.rtp.packet", "0") = "1"
        m_sip = New UdpClient(New IPEndPoint(IPAddress.Parse(m_ip), m_port))
        ReDim m_chans(CInt(CFG_GetValue("gtsrv.sip.channels", "4")) - 1)
        m_running = True
        For i As Integer = 0 To m_chans.Length - 1
            Dim c As New GTAPIChan With {.index = i, .rtp = New UdpClient(New IPEndPoint(IPAddress.Parse(m_ip), CInt(CFG_GetValue("gtsrv.rtp.port", "10000")) + 2 * i))}
            m_chans(i) = c
            Start(Sub() RtpLoop(c))
        Next
        Start(AddressOf SipLoop)
        Start(AddressOf MediaLoop)
        Dim registrar As String = CFG_GetValue("gtsrv.sip.reg1.server", "")
        If registrar <> "" Then
            Dim domain As String = CFG_GetValue("gtsrv.sip.reg1.domain", registrar)
            m_reg = New GTAPIChan With {.callId = NewTag() & "@" & m_ip, .remoteEP = ToEndPoint(registrar), .remoteTarget = "sip:" & domain,
                .remoteHdr = "<sip:" & m_user & "@" & domain & ">", .localHdr = "<sip:" & m_user & "@" & domain & ">;tag=" & NewTag()}
            m_regState = GTAPIRegState.Registering
            SendReq(m_reg, "REGISTER", 1, NewBranch())
        End If
    End Sub

    ''' <summary>Ends the calls, frees the sockets and hands the last events on.</summary>
    Public Sub StopServer()
        For i As Integer = 0 To m_chans.Length - 1
            Send_HangUp(i, 0, "")
        Next
        m_running = False
        m_sip.Close()
        For Each c As GTAPIChan In m_chans
            c.rtp.Close()
        Next
        ProcessGTAPIEvent()
    End Sub

    Public Function GetChannel(ByVal ch As Integer) As GTAPIChan
        Return m_chans(ch)
    End Function

    Public Sub Send_GetRegStatus(ByVal n As Integer)
        Raise(GTAPIEventType.RegStatus, n, m_regState, CFG_GetValue("gtsrv.sip.reg1.server", ""))
    End Sub

    ''' <summary>Sends an INVITE to sTo ("&lt;sip:user@host:port&gt;").</summary>
    Public Sub Send_Make(ByVal ch As Integer, ByVal sTo As String, ByVal sFrom As String)
        SyncLock m_lock
            Dim c As GTAPIChan = m_chans(ch)
            c.incoming = False : c.remoteHdr = sTo : c.remoteTarget = Uri(sTo) : c.cseq = 1 : c.ch_status = 1
            c.callId = NewTag() & "@" & m_ip : c.localTag = NewTag() : c.branch = NewBranch()
            c.localHdr = If(sFrom = "", "<sip:" & m_user & "@" & m_ip & ":" & m_port & ">", sFrom) & ";tag=" & c.localTag
            Try
                Dim hostPort As String = c.remoteTarget.Substring(c.remoteTarget.IndexOf(":"c) + 1)
                c.remoteEP = ToEndPoint(hostPort.Substring(hostPort.IndexOf("@"c) + 1).Split(";"c)(0))
                SendReq(c, "INVITE", 1, c.branch, Sdp(c))
            Catch ex As Exception ' a host that cannot be found
                EndCall(c, GTAPIEventType.CallFailed, 0)
            End Try
        End SyncLock
    End Sub

    ''' <summary>BYE, or CANCEL for an outgoing call not yet answered.</summary>
    Public Sub Send_HangUp(ByVal ch As Integer, ByVal cause As Integer, ByVal reason As String)
        SyncLock m_lock
            Dim c As GTAPIChan = m_chans(ch)
            If c.ch_status = 0 Then Return
            If c.ch_status = 1 AndAlso Not c.incoming Then
                SendReq(c, "CANCEL", c.cseq, c.branch)
            Else
                c.cseq += 1
                SendReq(c, "BYE", c.cseq, NewBranch())
            End If
            EndCall(c, GTAPIEventType.Disconnected, cause)
        End SyncLock
    End Sub

    ''' <summary>Plays an 8 kHz mono WAV file (PCM 16-bit, mu-law or A-law) until its end or a DTMF rule or the timeout (seconds, 0 = none) ends it.</summary>
    Public Sub PlayFile(ByVal ch As Integer, ByVal file As String, ByVal termStr As String, ByVal maxDigits As Integer, ByVal timeout As Integer)
        SyncLock m_lock
            Dim c As GTAPIChan = m_chans(ch)
            StartMedia(c, 1, termStr, maxDigits, timeout)
            Try
                c.play = LoadWav(file) : c.playPos = 0
            Catch ex As Exception
                EndMedia(c, GTAPIReason.FileError)
            End Try
        End SyncLock
    End Sub

    ''' <summary>Plays the WAV files of a folder in random order, one after another, until the call ends.</summary>
    Public Sub PlayFolder(ByVal ch As Integer, ByVal folder As String)
        SyncLock m_lock
            m_chans(ch).folder = folder
            NextInFolder(m_chans(ch))
        End SyncLock
    End Sub

    ''' <summary>Records the caller into a WAV file (8 kHz mono PCM 16-bit) until a DTMF rule, the timeout or the hang-up.</summary>
    Public Sub RecordFile(ByVal ch As Integer, ByVal file As String, ByVal termStr As String, ByVal maxDigits As Integer, ByVal timeout As Integer)
        SyncLock m_lock
            Dim c As GTAPIChan = m_chans(ch)
            StartMedia(c, 2, termStr, maxDigits, timeout)
            Try
                c.rec = New WaveFileWriter(file, New WaveFormat(8000, 16, 1))
            Catch ex As Exception
                EndMedia(c, GTAPIReason.FileError)
            End Try
        End SyncLock
    End Sub

    ''' <summary>toCh sends what fromCh receives (toCh = fromCh: an echo).</summary>
    Public Sub ConnectAudio(ByVal fromCh As Integer, ByVal toCh As Integer)
        SyncLock m_lock
            m_chans(toCh).source = fromCh
        End SyncLock
    End Sub

    ''' <summary>A new conference room; 0 unless gtsrv.sip.conference.room is 1.</summary>
    Public Function CreateConf() As Integer
        If CFG_GetValue("gtsrv.sip.conference.room", "0") <> "1" Then Return 0
        m_nextConf += 1
        Return m_nextConf
    End Function

    ''' <summary>The channel hears the other members mixed, and they hear it.</summary>
    Public Sub JoinConf(ByVal conf As Integer, ByVal ch As Integer)
        SyncLock m_lock
            m_chans(ch).conf = conf
        End SyncLock
    End Sub

    Public Sub DestroyConf(ByVal conf As Integer)
        SyncLock m_lock
            For Each c As GTAPIChan In m_chans
                If c.conf = conf Then c.conf = 0
            Next
        End SyncLock
    End Sub

    ''' <summary>Sends one RTP packet (PCMU payload) on a connected channel.</summary>
    Public Sub Send_RTP(ByVal ch As Integer, ByVal payload As Byte())
        SyncLock m_lock
            If m_chans(ch).ch_status = 2 Then SendRtp(m_chans(ch), payload)
        End SyncLock
    End Sub

    ''' <summary>Hands each queued event to OnGTAPIEvent, on the caller's thread.</summary>
    Public Sub ProcessGTAPIEvent()
        Do
            Dim ev As GTAPIEvent
            SyncLock m_events
                If m_events.Count = 0 Then Return
                ev = m_events.Dequeue()
            End SyncLock
            OnGTAPIEvent(ev)
        Loop
    End Sub

    Protected Overridable Sub OnGTAPIEvent(ByVal ev As GTAPIEvent)
    End Sub

    Private Sub Raise(ByVal type As GTAPIEventType, ByVal ch As Integer, Optional ByVal code As Integer = 0, Optional ByVal text As String = "", Optional ByVal data As Byte() = Nothing)
        SyncLock m_events
            m_events.Enqueue(New GTAPIEvent With {.type = type, .ch = ch, .code = code, .text = text, .data = data})
        End SyncLock
    End Sub

    Private Shared Sub Start(ByVal work As ThreadStart)
        Dim t As New Thread(work)
        t.IsBackground = True
        t.Start()
    End Sub

    ' ---- SIP ----

    Private Sub SipLoop()
        Dim ep As New IPEndPoint(IPAddress.Any, 0)
        Do While m_running
            Try
                Dim msg As String = Encoding.ASCII.GetString(m_sip.Receive(ep))
                SyncLock m_lock
                    HandleSip(msg, ep)
                End SyncLock
            Catch ex As Exception ' the socket closed by StopServer, or a malformed message
            End Try
        Loop
    End Sub

    Private Sub HandleSip(ByVal msg As String, ByVal ep As IPEndPoint)
        Dim parts As String() = msg.Split({vbCrLf & vbCrLf}, 2, StringSplitOptions.None)
        Dim lines As String() = parts(0).Split({vbCrLf}, StringSplitOptions.None)
        Dim body As String = If(parts.Length > 1, parts(1), "")
        Dim first As String() = lines(0).Split(" "c)
        Dim callId As String = Hdr(lines, "Call-ID")
        If first(0) = "SIP/2.0" Then
            Dim code As Integer = CInt(first(1))
            If m_reg IsNot Nothing AndAlso callId = m_reg.callId Then
                If code >= 200 Then
                    m_regState = If(code < 300, GTAPIRegState.Registered, GTAPIRegState.Failed)
                    Send_GetRegStatus(0)
                End If
                Return
            End If
            Dim c As GTAPIChan = Find(callId, Tag(Hdr(lines, "From")))
            If c Is Nothing OrElse Not Hdr(lines, "CSeq").EndsWith("INVITE") Then Return
            If code = 180 OrElse code = 183 Then
                Raise(GTAPIEventType.Ringing, c.index)
            ElseIf code >= 200 AndAlso code < 300 Then
                c.remoteHdr = Hdr(lines, "To")
                If Hdr(lines, "Contact") <> "" Then c.remoteTarget = Uri(Hdr(lines, "Contact"))
                SendReq(c, "ACK", c.cseq, NewBranch())
                If c.ch_status = 1 Then
                    c.rtpPeer = SdpPeer(body)
                    c.ch_status = 2
                    Raise(GTAPIEventType.Connected, c.index)
                End If
            ElseIf code >= 300 Then
                c.remoteHdr = Hdr(lines, "To")
                SendReq(c, "ACK", c.cseq, c.branch)
                EndCall(c, GTAPIEventType.CallFailed, code)
            End If
            Return
        End If
        Dim ch As GTAPIChan = Find(callId, Tag(Hdr(lines, "To")))
        Select Case first(0)
            Case "INVITE"
                If ch Is Nothing Then
                    ch = Array.Find(m_chans, Function(c) c.ch_status = 0)
                    If ch Is Nothing Then
                        Respond(lines, "486 Busy Here", ep)
                        Return
                    End If
                    ch.incoming = True : ch.callId = callId : ch.localTag = NewTag() : ch.cseq = 0 : ch.ch_status = 1
                    ch.remoteHdr = Hdr(lines, "From") : ch.localHdr = Hdr(lines, "To") & ";tag=" & ch.localTag
                    ch.remoteTarget = Uri(If(Hdr(lines, "Contact") <> "", Hdr(lines, "Contact"), ch.remoteHdr))
                    ch.remoteEP = ep : ch.rtpPeer = SdpPeer(body)
                    Raise(GTAPIEventType.IncomingCall, ch.index, 0, Uri(ch.remoteHdr))
                End If
                ' Answered at once (gtsrv.sip.callcontrol.auto.acceptcall), and again for a retransmission.
                Respond(lines, "200 OK", ep, ch.localTag, Sdp(ch))
            Case "ACK"
                If ch IsNot Nothing AndAlso ch.ch_status = 1 Then
                    ch.ch_status = 2
                    Raise(GTAPIEventType.Connected, ch.index)
                End If
            Case "BYE", "CANCEL"
                Respond(lines, "200 OK", ep)
                If ch IsNot Nothing Then EndCall(ch, GTAPIEventType.Disconnected, 0)
            Case Else
                Respond(lines, "501 Not Implemented", ep)
        End Select
    End Sub

    ''' <summary>The busy channel of a dialog: the tag is our own (To of a request, From of a response); a request without one finds the incoming call.</summary>
    Private Function Find(ByVal callId As String, ByVal tag As String) As GTAPIChan
        Return Array.Find(m_chans, Function(c) c.ch_status <> 0 AndAlso c.callId = callId AndAlso (c.localTag = tag OrElse (tag = "" AndAlso c.incoming)))
    End Function

    Private Sub EndCall(ByVal c As GTAPIChan, ByVal type As GTAPIEventType, ByVal code As Integer)
        If c.mode <> 0 Then EndMedia(c, GTAPIReason.HangUp)
        If c.rec IsNot Nothing Then c.rec.Dispose()
        c.rec = Nothing : c.play = Nothing : c.folder = "" : c.cur = Nothing : c.inQ.Clear()
        c.ch_status = 0 : c.callId = "" : c.source = -1 : c.conf = 0 : c.voice = False
        Raise(type, c.index, code)
    End Sub

    Private Sub SendReq(ByVal c As GTAPIChan, ByVal method As String, ByVal cseq As Integer, ByVal branch As String, Optional ByVal sdp As String = "")
        Send(method & " " & c.remoteTarget & " SIP/2.0" & vbCrLf &
             "Via: SIP/2.0/UDP " & m_ip & ":" & m_port & ";rport;branch=" & branch & vbCrLf & "Max-Forwards: 70" & vbCrLf &
             "From: " & c.localHdr & vbCrLf & "To: " & c.remoteHdr & vbCrLf &
             "Call-ID: " & c.callId & vbCrLf & "CSeq: " & cseq & " " & method & vbCrLf, sdp, c.remoteEP)
    End Sub

    ''' <summary>A response with the request's Via, From, To (with our tag), Call-ID and CSeq.</summary>
    Private Sub Respond(ByVal lines As String(), ByVal status As String, ByVal ep As IPEndPoint, Optional ByVal toTag As String = "", Optional ByVal sdp As String = "")
        Dim head As String = "SIP/2.0 " & status & vbCrLf
        For Each l As String In lines
            Select Case l.Split(":"c)(0).Trim().ToLower()
                Case "via", "from", "call-id", "cseq"
                    head &= l & vbCrLf
                Case "to"
                    head &= l & If(toTag = "" OrElse l.Contains(";tag="), "", ";tag=" & toTag) & vbCrLf
            End Select
        Next
        Send(head, sdp, ep)
    End Sub

    Private Sub Send(ByVal head As String, ByVal sdp As String, ByVal ep As IPEndPoint)
        Dim msg As Byte() = Encoding.ASCII.GetBytes(head & "Contact: <sip:" & m_user & "@" & m_ip & ":" & m_port & ">" & vbCrLf &
            If(sdp = "", "", "Content-Type: application/sdp" & vbCrLf) & "Content-Length: " & sdp.Length & vbCrLf & vbCrLf & sdp)
        m_sip.Send(msg, msg.Length, ep)
    End Sub

    Private Function Sdp(ByVal c As GTAPIChan) As String
        Return "v=0" & vbCrLf & "o=- 1 1 IN IP4 " & m_ip & vbCrLf & "s=-" & vbCrLf & "c=IN IP4 " & m_ip & vbCrLf & "t=0 0" & vbCrLf &
            "m=audio " & CType(c.rtp.Client.LocalEndPoint, IPEndPoint).Port & " RTP/AVP 0" & vbCrLf & "a=rtpmap:0 PCMU/8000" & vbCrLf
    End Function

    Private Shared Function SdpPeer(ByVal body As String) As IPEndPoint
        Dim ip As String = "", port As Integer
        For Each l As String In body.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If l.StartsWith("c=IN IP4 ") Then ip = l.Substring(9).Trim()
            If l.StartsWith("m=audio ") Then port = CInt(l.Split(" "c)(1))
        Next
        Return If(ip = "", Nothing, New IPEndPoint(IPAddress.Parse(ip), port))
    End Function

    Private Shared Function Hdr(ByVal lines As String(), ByVal name As String) As String
        For Each l As String In lines
            Dim colon As Integer = l.IndexOf(":"c)
            If colon > 0 AndAlso String.Equals(l.Substring(0, colon).Trim(), name, StringComparison.OrdinalIgnoreCase) Then Return l.Substring(colon + 1).Trim()
        Next
        Return ""
    End Function

    Private Shared Function Tag(ByVal header As String) As String
        Dim i As Integer = header.IndexOf(";tag=")
        Return If(i < 0, "", header.Substring(i + 5).Split(";"c)(0))
    End Function

    ''' <summary>"Name &lt;sip:100@host&gt;;tag=1" gives "sip:100@host".</summary>
    Private Shared Function Uri(ByVal header As String) As String
        Dim lt As Integer = header.IndexOf("<"c)
        Return If(lt < 0, header.Split(";"c)(0).Trim(), header.Substring(lt + 1, header.IndexOf(">"c) - lt - 1))
    End Function

    Private Shared Function ToEndPoint(ByVal hostPort As String) As IPEndPoint
        Dim p As String() = hostPort.Split(":"c)
        Dim addr As IPAddress = Nothing
        If Not IPAddress.TryParse(p(0), addr) Then addr = Array.Find(Dns.GetHostAddresses(p(0)), Function(a) a.AddressFamily = AddressFamily.InterNetwork)
        Return New IPEndPoint(addr, If(p.Length > 1, CInt(p(1)), 5060))
    End Function

    Private Function NewTag() As String
        Return m_rnd.Next().ToString("x8")
    End Function

    Private Function NewBranch() As String
        Return "z9hG4bK" & NewTag()
    End Function
End Class
