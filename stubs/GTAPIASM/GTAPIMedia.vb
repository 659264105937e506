' Stand-in for GTAPIASM, the outside SIP server SDK (see GTAPIEnv.vb): its media work. RTP in
' and out on a 20 ms clock, G.711 and WAV files through NAudio, and the DTMF, voice activity and
' fax tone detectors.

Partial Public Class GTAPIEnv
    Private Shared ReadOnly Rows As Double() = {697, 770, 852, 941}, Cols As Double() = {1209, 1336, 1477, 1633}
    Private Const Keys As String = "123A456B789C*0#D"

    Private Sub StartMedia(ByVal c As GTAPIChan, ByVal mode As Integer, ByVal termStr As String, ByVal maxDigits As Integer, ByVal timeout As Integer)
        c.mode = mode : c.termStr = termStr : c.maxDigits = maxDigits : c.digits = ""
        c.deadline = If(timeout > 0, DateTime.Now.AddSeconds(timeout), DateTime.MaxValue)
    End Sub

    Private Sub EndMedia(ByVal c As GTAPIChan, ByVal reason As GTAPIReason)
        Dim type As GTAPIEventType = If(c.mode = 2, GTAPIEventType.RecordDone, GTAPIEventType.PlayDone)
        If c.mode = 2 AndAlso c.rec IsNot Nothing Then c.rec.Dispose() : c.rec = Nothing
        If c.mode <> 2 Then c.play = Nothing : c.folder = ""
        c.mode = 0
        Raise(type, c.index, reason, c.digits)
    End Sub

    Private Sub NextInFolder(ByVal c As GTAPIChan)
        Try
            Dim files As String() = Directory.GetFiles(c.folder, "*.wav")
            Dim file As String = files(m_rnd.Next(files.Length))
            c.play = LoadWav(file) : c.playPos = 0
            Raise(GTAPIEventType.PlayStarted, c.index, 0, Path.GetFileName(file))
        Catch ex As Exception
            EndMedia(c, GTAPIReason.FileError)
        End Try
    End Sub

    Private Sub RtpLoop(ByVal c As GTAPIChan)
        Dim ep As New IPEndPoint(IPAddress.Any, 0)
        Do While m_running
            Try
                Dim p As Byte() = c.rtp.Receive(ep)
                Dim start As Integer = 12 + 4 * (p(0) And &HF)
                If (p(0) And &H10) <> 0 Then start += 4 + 4 * (p(start + 2) * 256 + p(start + 3))
                If p.Length <= start OrElse (p(1) And &H7F) <> 0 Then Continue Do
                Dim payload(p.Length - start - 1) As Byte
                Array.Copy(p, start, payload, 0, payload.Length)
                SyncLock m_lock
                    If c.ch_status = 2 Then Received(c, payload)
                End SyncLock
            Catch ex As Exception ' the socket closed by StopServer, or a malformed packet
            End Try
        Loop
    End Sub

    Private Sub Received(ByVal c As GTAPIChan, ByVal payload As Byte())
        If m_rtpEvents Then Raise(GTAPIEventType.RtpPacket, c.index, 0, "", payload)
        Dim f(payload.Length - 1) As Short
        For i As Integer = 0 To f.Length - 1
            f(i) = MuLawDecoder.MuLawToLinearSample(payload(i))
        Next
        If c.rec IsNot Nothing Then c.rec.WriteSamples(f, 0, f.Length)
        If c.inQ.Count < 5 Then c.inQ.Enqueue(f)
        Detect(c, f)
    End Sub

    ''' <summary>Goertzel: the share of the frame's energy at one frequency, about 1 for a pure tone and 0.5 each for two equal tones.</summary>
    Private Shared Function Share(ByVal f As Short(), ByVal freq As Double, ByVal energy As Double) As Double
        Dim k As Double = 2 * Math.Cos(2 * Math.PI * freq / 8000), s1 As Double, s2 As Double
        For Each x As Short In f
            Dim s0 As Double = x + k * s1 - s2
            s2 = s1 : s1 = s0
        Next
        Return 2 * (s1 * s1 + s2 * s2 - k * s1 * s2) / (f.Length * energy)
    End Function

    Private Sub Detect(ByVal c As GTAPIChan, ByVal f As Short())
        Dim energy As Double = 1
        For Each x As Short In f
            energy += CDbl(x) * x
        Next
        Dim loud As Boolean = energy / f.Length > 300 * 300
        ' DTMF: the strongest row and column tones; a digit held for two frames counts once.
        Dim row, col As Integer, rs, cs As Double
        For i As Integer = 0 To 3
            Dim s As Double = Share(f, Rows(i), energy)
            If s > rs Then rs = s : row = i
            s = Share(f, Cols(i), energy)
            If s > cs Then cs = s : col = i
        Next
        Dim digit As Char = If(loud AndAlso rs > 0.15 AndAlso cs > 0.15 AndAlso rs + cs > 0.75, Keys(row * 4 + col), " "c)
        If digit <> c.lastDigit Then c.lastDigit = digit : c.digitFrames = 0
        c.digitFrames += 1
        If digit <> " "c AndAlso c.digitFrames = 2 Then OnDigit(c, digit)
        ' Voice activity: on after 40 ms of sound, off after 300 ms of silence.
        If m_vad Then
            If loud Then c.loud += 1 : c.quiet = 0 Else c.quiet += 1 : c.loud = 0
            If Not c.voice AndAlso c.loud >= 2 Then c.voice = True : Raise(GTAPIEventType.VoiceOn, c.index)
            If c.voice AndAlso c.quiet >= 15 Then c.voice = False : Raise(GTAPIEventType.VoiceOff, c.index)
        End If
        ' Fax calling tone (CNG): 1100 Hz for 400 ms.
        If loud AndAlso Share(f, 1100, energy) > 0.6 Then c.faxFrames += 1 Else c.faxFrames = 0
        If c.faxFrames = 20 Then Raise(GTAPIEventType.FaxTone, c.index)
    End Sub

    Private Sub OnDigit(ByVal c As GTAPIChan, ByVal digit As Char)
        Raise(GTAPIEventType.Digit, c.index, 0, digit)
        If c.mode = 0 Then Return
        c.digits &= digit
        If c.termStr.Contains(digit) Then
            EndMedia(c, GTAPIReason.TermDigit)
        ElseIf c.maxDigits > 0 AndAlso c.digits.Length >= c.maxDigits Then
            EndMedia(c, GTAPIReason.MaxDigits)
        End If
    End Sub

    Private Sub MediaLoop()
        Dim clock As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Dim tick As Long
        Do While m_running
            tick += 1
            Thread.Sleep(CInt(Math.Max(0, tick * 20 - clock.ElapsedMilliseconds)))
            SyncLock m_lock
                Try
                    For Each c As GTAPIChan In m_chans
                        c.cur = If(c.ch_status = 2 AndAlso c.inQ.Count > 0, c.inQ.Dequeue(), Nothing)
                    Next
                    For Each c As GTAPIChan In m_chans
                        If c.ch_status = 2 Then SendFrame(c)
                    Next
                Catch ex As Exception ' a send that failed; the next tick goes on
                End Try
            End SyncLock
        Loop
    End Sub

    ''' <summary>The channel's next 20 ms: the file it plays, the audio it is connected to, its conference's mix, or silence.</summary>
    Private Sub SendFrame(ByVal c As GTAPIChan)
        If c.mode <> 0 AndAlso DateTime.Now >= c.deadline Then EndMedia(c, GTAPIReason.Timeout)
        If m_rtpEvents Then Return ' the program sends through Send_RTP
        Dim out(159) As Short
        If c.play IsNot Nothing Then
            Dim n As Integer = Math.Min(160, c.play.Length - c.playPos)
            Array.Copy(c.play, c.playPos, out, 0, n)
            c.playPos += n
            If c.playPos >= c.play.Length Then
                If c.folder <> "" Then NextInFolder(c) Else EndMedia(c, GTAPIReason.EndOfFile)
            End If
        ElseIf c.source >= 0 Then
            If m_chans(c.source).cur IsNot Nothing Then out = m_chans(c.source).cur
        ElseIf c.conf <> 0 Then
            Dim sum(159) As Integer
            For Each m As GTAPIChan In m_chans
                If m IsNot c AndAlso m.conf = c.conf AndAlso m.cur IsNot Nothing Then
                    For i As Integer = 0 To Math.Min(159, m.cur.Length - 1)
                        sum(i) += m.cur(i)
                    Next
                End If
            Next
            For i As Integer = 0 To 159
                out(i) = CShort(Math.Max(-32768, Math.Min(32767, sum(i))))
            Next
        End If
        Dim payload(out.Length - 1) As Byte
        For i As Integer = 0 To out.Length - 1
            payload(i) = MuLawEncoder.LinearToMuLawSample(out(i))
        Next
        SendRtp(c, payload)
    End Sub

    Private Sub SendRtp(ByVal c As GTAPIChan, ByVal payload As Byte())
        If c.rtpPeer Is Nothing Then Return
        Dim p(11 + payload.Length) As Byte
        ' Version 2, payload type 0, then the sequence number and the timestamp, in network order.
        Array.Copy(BitConverter.GetBytes(IPAddress.HostToNetworkOrder((&H80L << 56) Or (CLng(c.rtpSeq And &HFFFF) << 32) Or (c.rtpTs And &HFFFFFFFFL))), p, 8)
        Array.Copy(BitConverter.GetBytes(IPAddress.HostToNetworkOrder(c.ssrc)), 0, p, 8, 4)
        Array.Copy(payload, 0, p, 12, payload.Length)
        c.rtpSeq += 1
        c.rtpTs += payload.Length
        c.rtp.Send(p, p.Length, c.rtpPeer)
    End Sub

    ''' <summary>The samples of an 8 kHz mono WAV file: PCM 16-bit, mu-law or A-law.</summary>
    Private Shared Function LoadWav(ByVal file As String) As Short()
        Using r As New WaveFileReader(file)
            Dim w As WaveFormat = r.WaveFormat, b(CInt(r.Length) - 1) As Byte
            r.Read(b, 0, b.Length)
            Dim pcm As Boolean = w.Encoding = WaveFormatEncoding.Pcm AndAlso w.BitsPerSample = 16
            If w.SampleRate <> 8000 OrElse w.Channels <> 1 OrElse Not (pcm OrElse w.Encoding = WaveFormatEncoding.MuLaw OrElse w.Encoding = WaveFormatEncoding.ALaw) Then
                Throw New InvalidDataException(file & " is no 8 kHz mono PCM 16-bit, mu-law or A-law WAV file")
            End If
            Dim s(If(pcm, b.Length \ 2, b.Length) - 1) As Short
            For i As Integer = 0 To s.Length - 1
                s(i) = If(pcm, BitConverter.ToInt16(b, 2 * i), If(w.Encoding = WaveFormatEncoding.MuLaw, MuLawDecoder.MuLawToLinearSample(b(i)), ALawDecoder.ALawToLinearSample(b(i))))
            Next
            Return s
        End Using
    End Function
End Class
