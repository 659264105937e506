<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VBSIPServerAppMainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents editCfg As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cbxApplicationType As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents editSoundFile As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Chan3Status As System.Windows.Forms.Label
    Friend WithEvents Chan2Status As System.Windows.Forms.Label
    Friend WithEvents Chan1Status As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Chan4Status As System.Windows.Forms.Label
    Friend WithEvents btnSIPStart As System.Windows.Forms.Button
    Friend WithEvents btnSIPStop As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents dtmfTimeout As System.Windows.Forms.TextBox
    Friend WithEvents dtmfTermStr As System.Windows.Forms.TextBox
    Friend WithEvents dtmfMaxDigits As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents btnDial4 As System.Windows.Forms.Button
    Friend WithEvents btnDial3 As System.Windows.Forms.Button
    Friend WithEvents btnDial2 As System.Windows.Forms.Button
    Friend WithEvents btnDial1 As System.Windows.Forms.Button
    Friend WithEvents tbSIPAddr4 As System.Windows.Forms.TextBox
    Friend WithEvents tbSIPAddr3 As System.Windows.Forms.TextBox
    Friend WithEvents tbSIPAddr2 As System.Windows.Forms.TextBox
    Friend WithEvents tbSIPAddr1 As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.editCfg = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbxApplicationType = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.editSoundFile = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.tbSIPAddr4 = New System.Windows.Forms.TextBox()
        Me.tbSIPAddr3 = New System.Windows.Forms.TextBox()
        Me.tbSIPAddr2 = New System.Windows.Forms.TextBox()
        Me.tbSIPAddr1 = New System.Windows.Forms.TextBox()
        Me.btnDial4 = New System.Windows.Forms.Button()
        Me.btnDial3 = New System.Windows.Forms.Button()
        Me.btnDial2 = New System.Windows.Forms.Button()
        Me.btnDial1 = New System.Windows.Forms.Button()
        Me.Chan4Status = New System.Windows.Forms.Label()
        Me.Chan3Status = New System.Windows.Forms.Label()
        Me.Chan2Status = New System.Windows.Forms.Label()
        Me.Chan1Status = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnSIPStart = New System.Windows.Forms.Button()
        Me.btnSIPStop = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.dtmfTimeout = New System.Windows.Forms.TextBox()
        Me.dtmfTermStr = New System.Windows.Forms.TextBox()
        Me.dtmfMaxDigits = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.editCfg)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 7)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(628, 41)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Configuration File"
        '
        'editCfg
        '
        Me.editCfg.Location = New System.Drawing.Point(10, 16)
        Me.editCfg.Name = "editCfg"
        Me.editCfg.ReadOnly = True
        Me.editCfg.Size = New System.Drawing.Size(124, 20)
        Me.editCfg.TabIndex = 1
        Me.editCfg.Text = "c:\GTSIPServerApp.ini"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(142, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(480, 28)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Please copy GTSIPServerApp.ini from ini folder to c:\, then edit it with your con" & _
            "figuration. If under Windows7, please run this app ""as administrator"" to access" & _
            " file on c:\."
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label19)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.Label16)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.cbxApplicationType)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 54)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(625, 232)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Application Type"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(8, 213)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(544, 13)
        Me.Label19.TabIndex = 10
        Me.Label19.Text = "Fax Detection: Tone detection demo. Please set audio codec only G711 mulaw or ala" & _
            "w in INI file for fax detection."
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(8, 196)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(599, 15)
        Me.Label18.TabIndex = 9
        Me.Label18.Text = "RTP Access: Low level interfaces to access incoming and outgoing RTP stream"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(8, 177)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(239, 13)
        Me.Label17.TabIndex = 8
        Me.Label17.Text = "Voice Activity Detection: show your voice activity"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(8, 158)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(445, 13)
        Me.Label16.TabIndex = 7
        Me.Label16.Text = "Conference: connect incoming calls into a conference room, so they can talk with " & _
            "each other"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(8, 141)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(402, 13)
        Me.Label15.TabIndex = 6
        Me.Label15.Text = "Music On Hold: Specify a root folder. SDK will play music files in this folder ra" & _
            "ndomly."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 122)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(512, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "DTMF Detector: Answer calls, and wait for DTMF digits. Digits will be displayed o" & _
            "n the channels' status line."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 103)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(414, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Call Bridge: Full Duplex Connect two channels, so two clients can talk with each " & _
            "other."
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 85)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(253, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Echo Test: A sample to return voice back to sender."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(319, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Record Sound: Answer the call, and record sound into a WAV file."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(394, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Play Sound: Answer the call, and play the sound file specified in the following f" & _
            "ield."
        '
        'cbxApplicationType
        '
        Me.cbxApplicationType.FormattingEnabled = True
        Me.cbxApplicationType.Location = New System.Drawing.Point(11, 18)
        Me.cbxApplicationType.Name = "cbxApplicationType"
        Me.cbxApplicationType.Size = New System.Drawing.Size(316, 21)
        Me.cbxApplicationType.TabIndex = 0
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.btnBrowse)
        Me.GroupBox3.Controls.Add(Me.editSoundFile)
        Me.GroupBox3.Location = New System.Drawing.Point(10, 292)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(620, 71)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Sound File to Play or Record:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(163, 18)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(462, 39)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "For PlaySound and RecordSound Application. Must be 8K Mono PCM, Mulaw or Alaw wa" & _
            "v files. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Get test mulaw files from SDK audio folder." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "For music on hold, please " & _
            "input the root foler of music files."
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(11, 44)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(142, 21)
        Me.btnBrowse.TabIndex = 1
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'editSoundFile
        '
        Me.editSoundFile.Location = New System.Drawing.Point(11, 17)
        Me.editSoundFile.Name = "editSoundFile"
        Me.editSoundFile.Size = New System.Drawing.Size(142, 20)
        Me.editSoundFile.TabIndex = 0
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.tbSIPAddr4)
        Me.GroupBox4.Controls.Add(Me.tbSIPAddr3)
        Me.GroupBox4.Controls.Add(Me.tbSIPAddr2)
        Me.GroupBox4.Controls.Add(Me.tbSIPAddr1)
        Me.GroupBox4.Controls.Add(Me.btnDial4)
        Me.GroupBox4.Controls.Add(Me.btnDial3)
        Me.GroupBox4.Controls.Add(Me.btnDial2)
        Me.GroupBox4.Controls.Add(Me.btnDial1)
        Me.GroupBox4.Controls.Add(Me.Chan4Status)
        Me.GroupBox4.Controls.Add(Me.Chan3Status)
        Me.GroupBox4.Controls.Add(Me.Chan2Status)
        Me.GroupBox4.Controls.Add(Me.Chan1Status)
        Me.GroupBox4.Controls.Add(Me.Label11)
        Me.GroupBox4.Controls.Add(Me.Label10)
        Me.GroupBox4.Controls.Add(Me.Label9)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Location = New System.Drawing.Point(14, 439)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(621, 110)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Channels' Status"
        '
        'tbSIPAddr4
        '
        Me.tbSIPAddr4.Location = New System.Drawing.Point(517, 84)
        Me.tbSIPAddr4.Name = "tbSIPAddr4"
        Me.tbSIPAddr4.Size = New System.Drawing.Size(98, 20)
        Me.tbSIPAddr4.TabIndex = 15
        '
        'tbSIPAddr3
        '
        Me.tbSIPAddr3.Location = New System.Drawing.Point(517, 62)
        Me.tbSIPAddr3.Name = "tbSIPAddr3"
        Me.tbSIPAddr3.Size = New System.Drawing.Size(98, 20)
        Me.tbSIPAddr3.TabIndex = 14
        '
        'tbSIPAddr2
        '
        Me.tbSIPAddr2.Location = New System.Drawing.Point(517, 40)
        Me.tbSIPAddr2.Name = "tbSIPAddr2"
        Me.tbSIPAddr2.Size = New System.Drawing.Size(98, 20)
        Me.tbSIPAddr2.TabIndex = 13
        '
        'tbSIPAddr1
        '
        Me.tbSIPAddr1.Location = New System.Drawing.Point(517, 18)
        Me.tbSIPAddr1.Name = "tbSIPAddr1"
        Me.tbSIPAddr1.Size = New System.Drawing.Size(98, 20)
        Me.tbSIPAddr1.TabIndex = 12
        '
        'btnDial4
        '
        Me.btnDial4.Location = New System.Drawing.Point(443, 84)
        Me.btnDial4.Name = "btnDial4"
        Me.btnDial4.Size = New System.Drawing.Size(68, 21)
        Me.btnDial4.TabIndex = 11
        Me.btnDial4.Text = "Dial"
        Me.btnDial4.UseVisualStyleBackColor = True
        '
        'btnDial3
        '
        Me.btnDial3.Location = New System.Drawing.Point(443, 62)
        Me.btnDial3.Name = "btnDial3"
        Me.btnDial3.Size = New System.Drawing.Size(68, 21)
        Me.btnDial3.TabIndex = 10
        Me.btnDial3.Text = "Dial"
        Me.btnDial3.UseVisualStyleBackColor = True
        '
        'btnDial2
        '
        Me.btnDial2.Location = New System.Drawing.Point(443, 40)
        Me.btnDial2.Name = "btnDial2"
        Me.btnDial2.Size = New System.Drawing.Size(68, 21)
        Me.btnDial2.TabIndex = 9
        Me.btnDial2.Text = "Dial"
        Me.btnDial2.UseVisualStyleBackColor = True
        '
        'btnDial1
        '
        Me.btnDial1.Location = New System.Drawing.Point(443, 18)
        Me.btnDial1.Name = "btnDial1"
        Me.btnDial1.Size = New System.Drawing.Size(68, 21)
        Me.btnDial1.TabIndex = 8
        Me.btnDial1.Text = "Dial"
        Me.btnDial1.UseVisualStyleBackColor = True
        '
        'Chan4Status
        '
        Me.Chan4Status.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Chan4Status.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Chan4Status.Location = New System.Drawing.Point(62, 87)
        Me.Chan4Status.Name = "Chan4Status"
        Me.Chan4Status.Size = New System.Drawing.Size(371, 18)
        Me.Chan4Status.TabIndex = 7
        Me.Chan4Status.Text = "IDLE"
        '
        'Chan3Status
        '
        Me.Chan3Status.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Chan3Status.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Chan3Status.Location = New System.Drawing.Point(62, 65)
        Me.Chan3Status.Name = "Chan3Status"
        Me.Chan3Status.Size = New System.Drawing.Size(371, 18)
        Me.Chan3Status.TabIndex = 6
        Me.Chan3Status.Text = "IDLE"
        '
        'Chan2Status
        '
        Me.Chan2Status.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Chan2Status.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Chan2Status.Location = New System.Drawing.Point(62, 43)
        Me.Chan2Status.Name = "Chan2Status"
        Me.Chan2Status.Size = New System.Drawing.Size(371, 18)
        Me.Chan2Status.TabIndex = 5
        Me.Chan2Status.Text = "IDLE"
        '
        'Chan1Status
        '
        Me.Chan1Status.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Chan1Status.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Chan1Status.Location = New System.Drawing.Point(62, 21)
        Me.Chan1Status.Name = "Chan1Status"
        Me.Chan1Status.Size = New System.Drawing.Size(371, 18)
        Me.Chan1Status.TabIndex = 4
        Me.Chan1Status.Text = "IDLE"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(12, 87)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(44, 13)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "Chan 4:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 65)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(44, 13)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Chan 3:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 43)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(44, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Chan 2:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 21)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(44, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Chan 1:"
        '
        'btnSIPStart
        '
        Me.btnSIPStart.Location = New System.Drawing.Point(19, 557)
        Me.btnSIPStart.Name = "btnSIPStart"
        Me.btnSIPStart.Size = New System.Drawing.Size(158, 30)
        Me.btnSIPStart.TabIndex = 4
        Me.btnSIPStart.Text = "Start SIP Server"
        Me.btnSIPStart.UseVisualStyleBackColor = True
        '
        'btnSIPStop
        '
        Me.btnSIPStop.Location = New System.Drawing.Point(195, 556)
        Me.btnSIPStop.Name = "btnSIPStop"
        Me.btnSIPStop.Size = New System.Drawing.Size(161, 31)
        Me.btnSIPStop.TabIndex = 5
        Me.btnSIPStop.Text = "Stop SIP Server"
        Me.btnSIPStop.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(539, 558)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(92, 29)
        Me.btnExit.TabIndex = 6
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 200
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.dtmfTimeout)
        Me.GroupBox5.Controls.Add(Me.dtmfTermStr)
        Me.GroupBox5.Controls.Add(Me.dtmfMaxDigits)
        Me.GroupBox5.Controls.Add(Me.Label14)
        Me.GroupBox5.Controls.Add(Me.Label13)
        Me.GroupBox5.Controls.Add(Me.Label12)
        Me.GroupBox5.Location = New System.Drawing.Point(12, 369)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(617, 64)
        Me.GroupBox5.TabIndex = 7
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "DTMF"
        '
        'dtmfTimeout
        '
        Me.dtmfTimeout.Location = New System.Drawing.Point(388, 37)
        Me.dtmfTimeout.Name = "dtmfTimeout"
        Me.dtmfTimeout.Size = New System.Drawing.Size(125, 20)
        Me.dtmfTimeout.TabIndex = 5
        '
        'dtmfTermStr
        '
        Me.dtmfTermStr.Location = New System.Drawing.Point(185, 37)
        Me.dtmfTermStr.Name = "dtmfTermStr"
        Me.dtmfTermStr.Size = New System.Drawing.Size(105, 20)
        Me.dtmfTermStr.TabIndex = 4
        '
        'dtmfMaxDigits
        '
        Me.dtmfMaxDigits.Location = New System.Drawing.Point(12, 36)
        Me.dtmfMaxDigits.Name = "dtmfMaxDigits"
        Me.dtmfMaxDigits.Size = New System.Drawing.Size(113, 20)
        Me.dtmfMaxDigits.TabIndex = 3
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(390, 17)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(45, 13)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Timeout"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(196, 17)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(45, 13)
        Me.Label13.TabIndex = 1
        Me.Label13.Text = "Term Digits"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(12, 17)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(154, 13)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Max DTMF Digits(0 = unlimited)"
        '
        'VBSIPServerAppMainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(641, 592)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnSIPStop)
        Me.Controls.Add(Me.btnSIPStart)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "VBSIPServerAppMainForm"
        Me.Text = "VB.NET SIP Server Application Demo"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
