Imports GTAPIASM

''' <summary>The application that runs on an answered call, heard and seen from a far end over real RTP.</summary>
Public Class MediaTests
    ''' <summary>The far end dials in on channel 0, recording what it hears, playing a sound, and hanging up after it.</summary>
    Private Shared Function CallIn(ByVal s As Session, ByVal sound As Short(), Optional ByVal ms As Integer = 0) As String
        ' Recording starts before the call, so everything heard from the answer to the hang-up
        ' lands in one file.
        Dim heard As String = Path.Combine(Path.GetTempPath(), "heard.wav")
        s.Far.RecordFile(0, heard, "", 0, 0)
        s.Far.PlayFile(0, Wav("sent.wav", sound), "", 0, 0)
        s.DialIn(0)
        ' PlayDone means the far end has sent all of the sound; the limit is 10 s instead of the
        ' default 5 s to leave time for longer sounds.
        Assert.True(s.WaitFor(Function() s.Far.Has(GTAPIEventType.PlayDone), 10000))
        ' A condition that never holds just pumps events for ms milliseconds, so the server's side
        ' of the call can go on before the hang-up.
        s.WaitFor(Function() False, ms)
        s.Far.Send_HangUp(0, 0, "")
        Return heard
    End Function

    <Fact>
    Public Sub PlaySoundPlaysTheFileToTheEnd()
        Using s As New Session(0, soundFile:=Wav("play.wav", Tone(1000, 400)))
            Dim heard As String = CallIn(s, Tone(200), 1500)
            Assert.True(s.WaitFor(Function() s.Status(1) = "IDLE"))
            Assert.True(Level(heard, 400) > 1000)
        End Using
    End Sub

    <Theory>
    <InlineData("0", "#", "0", "TermDigit, digits: 12#")>
    <InlineData("2", "", "0", "MaxDigits, digits: 12")>
    <InlineData("0", "", "2", "Timeout, digits: 12#")>
    Public Sub PlayEndsOnTheDtmfRules(ByVal maxDigits As String, ByVal termStr As String, ByVal timeout As String, ByVal ended As String)
        ' Tone(5000) with no frequencies is 5 s of silence, which keeps the play going long enough
        ' for a DTMF rule to end it first.
        Using s As New Session(0, soundFile:=Wav("long.wav", Tone(5000)), maxDigits:=maxDigits, termStr:=termStr, timeout:=timeout)
            ' The far end sends 500 ms of silence and then 1, 2 and # as 100 ms of tone plus 100
            ' ms of silence each; # ends the play in the first case, two digits end it in the
            ' second, and the timeout ends it in the third after all three digits.
            s.Far.PlayFile(0, Wav("digits.wav", Tone(500).Concat(Dtmf("12#")).ToArray()), "", 0, 0)
            s.DialIn(0)
            Assert.True(s.WaitFor(Function() s.Status(1) = "Play ended: " & ended))
        End Using
    End Sub

    <Fact>
    Public Sub RecordSoundWritesACompleteWavFileUntilHangUp()
        Dim file As String = Path.Combine(Path.GetTempPath(), "rec.wav")
        Using s As New Session(1, soundFile:=file)
            CallIn(s, Tone(1000, 400))
            Assert.True(s.WaitFor(Function() s.Status(1) = "IDLE"))
        End Using
        Dim b As Byte() = IO.File.ReadAllBytes(file)
        ' "data" plus 8 points past the chunk's id and size to the first sample byte, so the size
        ' field is at data - 4.
        Dim data As Integer = Encoding.ASCII.GetString(b).IndexOf("data") + 8
        ' RIFF size equals the file length minus 8, format 1 (PCM), 1 channel, 8000 Hz, 16 bits,
        ' and a data size reaching exactly to the end of the file show that the header was
        ' finished when the call ended.
        Assert.Equal({b.Length - 8, 1, 1, 8000, 16, b.Length - data}, {BitConverter.ToInt32(b, 4), BitConverter.ToInt16(b, 20), BitConverter.ToInt16(b, 22), BitConverter.ToInt32(b, 24), BitConverter.ToInt16(b, 34), BitConverter.ToInt32(b, data - 4)})
        ' More than 8000 data bytes is more than 0.5 s of 8 kHz 16-bit mono audio.
        Assert.True(b.Length > data + 8000 AndAlso Level(file, 400) > 1000)
    End Sub

    <Fact>
    Public Sub DtmfDetectorShowsEachDigitOnce()
        Using s As New Session(4)
            ' Each digit's tone lasts 100 ms, so several packets carry the same digit; the status
            ' must still list each digit only once.
            CallIn(s, Dtmf("159*"))
            Assert.True(s.WaitFor(Function() s.Status(1) = "DTMF digits: 159*"))
        End Using
    End Sub

    <Fact>
    Public Sub MusicOnHoldPlaysTheFolderOneFileAfterAnother()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "moh")).FullName
        IO.File.Copy(Wav("a.wav", Tone(300, 400)), Path.Combine(folder, "a.wav"), True)
        IO.File.Copy(Wav("b.wav", Tone(300, 400)), Path.Combine(folder, "b.wav"), True)
        Using s As New Session(5, soundFile:=folder)
            Dim heard As String = CallIn(s, Tone(200), 1500)
            ' Right after the hang-up, the status shows either the current file or IDLE.
            Assert.Matches("^(Playing [ab].wav|IDLE)$", s.Status(1))
            s.WaitFor(Function() s.Status(1) = "IDLE")
            ' 16000 bytes is one second of 8 kHz 16-bit mono, so the recording must hold more than
            ' 1.2 s of audio after a 46-byte header, and roughly a third of it must carry 400 Hz.
            Assert.True(New FileInfo(heard).Length > 46 + 16000 * 1.2 AndAlso Level(heard, 400) > 2000)
        End Using
    End Sub

    <Fact>
    Public Sub EchoTestSendsTheCallerBack()
        Using s As New Session(2)
            Assert.True(Level(CallIn(s, Tone(1000, 400)), 400) > 1000)
        End Using
    End Sub

    <Fact>
    Public Sub CallBridgeJoinsTwoCallsAndHangsUpThePartner()
        ' Far channel 1 calls first and waits on server channel 1; the call from far channel 0 in
        ' CallIn then lands on server channel 2 and is bridged to it.
        Using s As New Session(3, 2)
            s.Far.RecordFile(1, Path.Combine(Path.GetTempPath(), "b.wav"), "", 0, 0)
            s.DialIn(1)
            Assert.True(s.WaitFor(Function() s.Status(1) = "Waiting for a second call to bridge"))
            CallIn(s, Tone(1000, 400))
            Assert.Equal("Bridged with Chan 1", s.Status(2))
            ' Hanging up far channel 0 must also end the partner call on far channel 1.
            Assert.True(s.WaitFor(Function() s.Far.Has(GTAPIEventType.Disconnected, 1)))
            Assert.True(Level(Path.Combine(Path.GetTempPath(), "b.wav"), 400) > 1000)
        End Using
    End Sub

    <Fact>
    Public Sub ConferenceMembersHearTheOthersButNotThemselves()
        Using s As New Session(6, 2)
            s.Far.RecordFile(1, Path.Combine(Path.GetTempPath(), "other.wav"), "", 0, 0)
            s.DialIn(1)
            Assert.True(s.WaitFor(Function() s.Status(1) = "In conference room 1"))
            Dim heard As String = CallIn(s, Tone(1000, 400))
            Assert.Equal("In conference room 1", s.Status(2))
            s.Far.Send_HangUp(1, 0, "")
            Assert.True(Level(Path.Combine(Path.GetTempPath(), "other.wav"), 400) > 1000)
            ' The caller on far channel 0 sends the 400 Hz tone, so a level below 50 in its own
            ' recording shows that the room does not return its own voice.
            Assert.True(Level(heard, 400) < 50)
        End Using
    End Sub

    <Fact>
    Public Sub VoiceActivityShowsVoiceThenSilence()
        Using s As New Session(7)
            s.Far.PlayFile(0, Wav("voice.wav", Tone(500, 400)), "", 0, 0)
            s.DialIn(0)
            Assert.True(s.WaitFor(Function() s.Status(1) = "Voice"))
            ' Once the 500 ms tone has been sent, the far end sends nothing more, so the status
            ' must change to Silence.
            Assert.True(s.WaitFor(Function() s.Status(1) = "Silence"))
        End Using
    End Sub

    <Fact>
    Public Sub RtpAccessSendsEachPayloadBackAndCountsThem()
        Using s As New Session(8)
            Dim heard As String = CallIn(s, Tone(1000, 400))
            ' At least two digits means at least 10 packets were counted.
            Assert.Matches("^RTP packets: [1-9][0-9]+$", s.Status(1))
            Assert.True(Level(heard, 400) > 1000)
        End Using
    End Sub

    <Fact>
    Public Sub FaxDetectionShowsTheCallingTone()
        Using s As New Session(9)
            ' The far end sends 600 ms of a 1100 Hz tone.
            s.Far.PlayFile(0, Wav("cng.wav", Tone(600, 1100)), "", 0, 0)
            s.DialIn(0)
            Assert.True(s.WaitFor(Function() s.Status(1) = "Fax tone detected"))
        End Using
    End Sub
End Class
