Imports GTAPIASM
Imports VBSIPServerApp

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The real window, started as a user starts it (the shipped ini, a type, Start SIP Server), and a far end.</summary>
Public Class Session
    Implements IDisposable
    Public ReadOnly Form As New VBSIPServerAppMainForm
    Public ReadOnly Far As FarEnd

    Public Sub New(ByVal appType As Integer, Optional ByVal farChannels As Integer = 1, Optional ByVal soundFile As String = "",
                   Optional ByVal maxDigits As String = "0", Optional ByVal termStr As String = "", Optional ByVal timeout As String = "0")
        If Not File.Exists("c:\GTSIPServerApp.ini") Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GTSIPServerApp.ini"), "c:\GTSIPServerApp.ini")
        Form.Show()
        CType(Ctl("cbxApplicationType"), ComboBox).SelectedIndex = appType
        Ctl("editSoundFile").Text = soundFile
        Ctl("dtmfMaxDigits").Text = maxDigits
        Ctl("dtmfTermStr").Text = termStr
        Ctl("dtmfTimeout").Text = timeout
        Click("btnSIPStart")
        Far = New FarEnd(farChannels)
    End Sub

    Public Function Ctl(ByVal name As String) As Control
        Return Form.Controls.Find(name, True)(0)
    End Function

    Public Sub Click(ByVal name As String)
        CType(Ctl(name), Button).PerformClick()
    End Sub

    Public Function Status(ByVal chan As Integer) As String
        Return Ctl("Chan" & chan & "Status").Text
    End Function

    ''' <summary>Dials from the far end's channel into the server, with the address that the server dials itself at.</summary>
    Public Sub DialIn(ByVal farCh As Integer)
        Far.Send_Make(farCh, "<sip:100@" & Form.m_pEnv.CFG_GetValue("gtsrv.sip.reg1.domain", "") & ">", "")
    End Sub

    ''' <summary>Pumps the window (Timer1 hands the server's events on) and the far end until cond holds.</summary>
    Public Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal ms As Integer = 5000) As Boolean
        Dim clock As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Do Until cond() OrElse clock.ElapsedMilliseconds > ms
            Application.DoEvents()
            Far.ProcessGTAPIEvent()
            Threading.Thread.Sleep(10)
        Loop
        Return cond()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form.m_pEnv IsNot Nothing Then Click("btnSIPStop")
        Form.Close()
        Far.StopServer()
    End Sub
End Class

''' <summary>A second SIP server of the replacement, on other ports, that records what it is handed.</summary>
Public Class FarEnd
    Inherits GTAPIEnv
    Public ReadOnly Events As New List(Of GTAPIEvent)

    Public Sub New(ByVal channels As Integer)
        CreateEnv()
        CFG_SetValue("gtsrv.sip.ip", "127.0.0.1")
        CFG_SetValue("gtsrv.sip.port", "5070")
        CFG_SetValue("gtsrv.sip.channels", channels.ToString())
        CFG_SetValue("gtsrv.rtp.port", "12000")
        StartServer()
    End Sub

    Public Function Has(ByVal type As GTAPIEventType, Optional ByVal ch As Integer = 0) As Boolean
        Return Events.Exists(Function(e) e.type = type AndAlso e.ch = ch)
    End Function

    Protected Overrides Sub OnGTAPIEvent(ByVal ev As GTAPIEvent)
        Events.Add(ev)
    End Sub
End Class

Public Module Audio
    Public Function Tone(ByVal ms As Integer, ByVal ParamArray freqs As Double()) As Short()
        Dim s(ms * 8 - 1) As Short
        For i As Integer = 0 To s.Length - 1
            For Each f As Double In freqs
                s(i) += CShort(6000 * Math.Sin(2 * Math.PI * f * i / 8000))
            Next
        Next
        Return s
    End Function

    ''' <summary>Each digit as 100 ms of its two tones and 100 ms of silence.</summary>
    Public Function Dtmf(ByVal digits As String) As Short()
        Dim rows As Double() = {697, 770, 852, 941}, cols As Double() = {1209, 1336, 1477, 1633}
        Return digits.SelectMany(Function(d) Tone(100, rows("123A456B789C*0#D".IndexOf(d) \ 4), cols("123A456B789C*0#D".IndexOf(d) Mod 4)).Concat(Tone(100))).ToArray()
    End Function

    ''' <summary>An 8 kHz mono PCM 16-bit WAV file in the temp folder.</summary>
    Public Function Wav(ByVal name As String, ByVal samples As Short()) As String
        Dim file As String = Path.Combine(Path.GetTempPath(), name)
        Using w As New WaveFileWriter(file, New WaveFormat(8000, 16, 1))
            w.WriteSamples(samples, 0, samples.Length)
        End Using
        Return file
    End Function

    ''' <summary>The amplitude of one frequency over a whole 8 kHz mono PCM 16-bit WAV file.</summary>
    Public Function Level(ByVal file As String, ByVal freq As Double) As Double
        Dim b As Byte()
        Using r As New WaveFileReader(file)
            ReDim b(CInt(r.Length) - 1)
            r.Read(b, 0, b.Length)
        End Using
        Dim k As Double = 2 * Math.Cos(2 * Math.PI * freq / 8000), s1 As Double, s2 As Double, n As Integer = b.Length \ 2
        For i As Integer = 0 To n - 1
            Dim s0 As Double = BitConverter.ToInt16(b, 2 * i) + k * s1 - s2
            s2 = s1 : s1 = s0
        Next
        Return 2 * Math.Sqrt(s1 * s1 + s2 * s2 - k * s1 * s2) / Math.Max(n, 1)
    End Function
End Module
