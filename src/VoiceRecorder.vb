' A GroupBox control that records and plays one WAV file per form field, driving the Windows MCI
' waveaudio device through clsWAV, which sends text commands to the single device alias voice1.
' The XML constructor restores layout and the bound field name, looks up the stored file path and
' loads it. The play, stop and record buttons then route to Audio_Play, Audio_Stop and
' Audio_Record. A one-second timer moves the slider during playback, counts seconds during
' recording and ends either when the device stops. Slider values are whole seconds, while clsWAV
' keeps positions and lengths in milliseconds, so WAVSetLoc and the length divisions convert
' between the two.
Option Explicit On
Public Class clsVoiceRecorder
    Inherits GroupBox

    Sub New()
        Me.Height = 80
        Me.Width = 300
        Me.Name = "voicerecorder"
        Controls_Add()
        Me.Tag = "VoiceRecorder"
    End Sub
    ''' <summary>
    ''' ParseFromXML must run before the feature query, because the query needs m_FieldName from the
    ''' XML. The load is quiet, so a missing or unreadable file shows no message box.
    ''' </summary>
    Sub New(x As Xml.Linq.XElement, Optional featureClassPath As String = "", Optional aRelativePath As Boolean = False)
        Me.Height = 80
        Me.Width = 300
        Me.Name = "voicerecorder"
        Controls_Add()
        ParseFromXML(x)
        m_FilePath = FeatureClass_QueryLastFeature(featureClassPath, m_FieldName, aRelativePath)
        Audio_Load(m_FilePath, True)
        Me.Tag = "VoiceRecorder"
    End Sub
    ''' <summary>
    ''' Writes the same attribute names that ParseFromXML reads, so a saved element rebuilds the
    ''' same position, size, colour, font and field name. On an exception the error is reported and
    ''' Nothing is returned.
    ''' </summary>
    Function XMLElement() As Xml.Linq.XElement
        Try
            Dim e = <voicerecorder/>
            e.Add(New XAttribute("left", Me.Left))
            e.Add(New XAttribute("top", Me.Top))
            e.Add(New XAttribute("width", Me.Width))
            e.Add(New XAttribute("height", Me.Height))
            ' The HTML name or #RRGGBB value is stored, so ParseFromXML can rebuild it with
            ' ColorTranslator.
            e.Add(New XAttribute("color", ColorTranslator.ToHtml(Me.ForeColor)))
            Dim FontConverter = ComponentModel.TypeDescriptor.GetConverter(GetType(Font))
            e.Add(New XAttribute("font", FontConverter.ConvertToString(Me.Font)))
            e.Add(New XAttribute("fieldName", m_FieldName))
            Return e
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Each attribute is optional, and a missing one leaves the current value. String values go
    ''' into the integer Left, Top, Width and Height through implicit conversion, so a non-numeric
    ''' value raises an exception. The Catch then skips all remaining attributes.
    ''' </summary>
    Private Sub ParseFromXML(e As Xml.Linq.XElement)
        Try
            If e.Attribute("left") IsNot Nothing Then Me.Left = e.Attribute("left").Value
            If e.Attribute("top") IsNot Nothing Then Me.Top = e.Attribute("top").Value
            If e.Attribute("width") IsNot Nothing Then Me.Width = e.Attribute("width").Value
            If e.Attribute("height") IsNot Nothing Then Me.Height = e.Attribute("height").Value
            If e.Attribute("color") IsNot Nothing Then Me.ForeColor = ColorTranslator.FromHtml(e.Attribute("color").Value)
            Dim FontConverter = ComponentModel.TypeDescriptor.GetConverter(GetType(Font))
            If e.Attribute("font") IsNot Nothing Then Me.Font = FontConverter.ConvertFromString(e.Attribute("font").Value)
            If e.Attribute("fieldName") IsNot Nothing Then m_FieldName = e.Attribute("fieldName").Value
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    ''' <summary>
    ''' Only path from outside that enables cmdStop; Buttons_SetEnabled never turns it on.
    ''' </summary>
    Sub Controls_SetEnabled(isEnabled As Boolean)
        Try
            cmdPlay.Enabled = isEnabled
            cmdStop.Enabled = isEnabled
            cmdRecord.Enabled = isEnabled
            sldrAudio.Enabled = isEnabled
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    ''' <summary>
    ''' All buttons and the slider start disabled, so nothing responds until Controls_SetEnabled is
    ''' called. The timer is created stopped with a 1000 ms interval, so each tick stands for one
    ''' second of slider units.
    ''' </summary>
    Sub Controls_Add()
        Try
            cmdPlay = New Button
            cmdPlay.Left = 5
            cmdPlay.Top = 30
            cmdPlay.Width = 30
            cmdPlay.Height = 30
            cmdPlay.BackgroundImageLayout = ImageLayout.Zoom
            cmdPlay.BackgroundImage = My.Resources.play
            cmdPlay.Enabled = False
            Me.Controls.Add(cmdPlay)
            AddHandler cmdPlay.Click, AddressOf cmdPlay_Click
    
            cmdStop = New Button
            cmdStop.Left = 35
            cmdStop.Top = 30
            cmdStop.Width = 30
            cmdStop.Height = 30
            cmdStop.BackgroundImageLayout = ImageLayout.Stretch
            cmdStop.BackgroundImage = My.Resources._stop
            cmdStop.Enabled = False
            Me.Controls.Add(cmdStop)
            AddHandler cmdStop.Click, AddressOf cmdStop_Click
    
            cmdRecord = New Button
            cmdRecord.Left = 65
            cmdRecord.Top = 30
            cmdRecord.Width = 30
            cmdRecord.Height = 30
            cmdRecord.BackgroundImageLayout = ImageLayout.Zoom
            cmdRecord.BackgroundImage = My.Resources.record
            cmdRecord.Enabled = False
            Me.Controls.Add(cmdRecord)
            AddHandler cmdRecord.Click, AddressOf cmdRecord_Click
    
            sldrAudio = New TrackBar
            sldrAudio.Left = 100
            sldrAudio.Top = 30
            sldrAudio.Width = 150
            sldrAudio.Height = 30
            sldrAudio.Enabled = False
            Me.Controls.Add(sldrAudio)
            AddHandler sldrAudio.MouseUp, AddressOf sldrAudio_MouseUp
    
            lblTime = New Label
            lblTime.Left = 255
            lblTime.Top = 30
            lblTime.AutoSize = True
            Me.Controls.Add(lblTime)
    
            tmrAudio = New Timer
            tmrAudio.Enabled = False
            tmrAudio.Interval = 1000
            AddHandler tmrAudio.Tick, AddressOf tmrAudio_Timer
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a fresh target path in a "voice" folder beside the active form's feature class,
    ''' creating the folder if needed. The file name is "voice" plus a yyyyMMdd_HHmmss timestamp, so
    ''' saves in different seconds get different names. A path with no backslash makes Substring
    ''' throw, and there is no Try here, so the exception reaches the caller.
    ''' </summary>
    Public Sub Set_Default()
        Dim aPath As String = ""
        Dim afname As String = ""
        FeatureClass_GetPath(m_clsSurvey.ActiveForm.FeatureClass, aPath, afname)
        aPath = aPath.Substring(0, aPath.LastIndexOf("\")) & "\voice"
        If (Dir(aPath, vbDirectory)) = "" Then
            System.IO.Directory.CreateDirectory(aPath)
        End If
        m_FilePath = aPath & "\voice" & Format(Now, "yyyyMMdd_HHmmss") & ".wav"
        ' The caption doubles as the path check in Audio_Record, which refuses to record while
        ' Text is empty.
        Text = m_FilePath
    End Sub

    Public Sub Set_Value(ByVal aValue As Object)
        m_FilePath = aValue.ToString
        Me.Text = m_FilePath
    End Sub
    Public Function Get_Value() As Object
        Return m_FilePath
    End Function

#Region "Properties"
    Public Property FieldName() As String
        Get
            Return m_FieldName
        End Get
        Set(ByVal value As String)
            m_FieldName = value
        End Set
    End Property
    Public Property FilePath() As String
        Get
            Return m_FilePath
        End Get
        Set(ByVal value As String)
            m_FilePath = value

        End Set
    End Property
#End Region

#Region "Controls"
    Private cmdPlay As Button
    Private cmdStop As Button
    Private cmdRecord As Button
    Private sldrAudio As TrackBar
    Private lblTime As Label: Private tmrAudio As Timer
    Private toolTip As ToolTip
#End Region
    Private Sub cmdPlay_Click()
        Audio_Play()
    End Sub
    Private Sub cmdRecord_Click()
        Audio_Record()
    End Sub
    Private Sub cmdStop_Click()
        Audio_Stop()
    End Sub
    ''' <summary>
    ''' Resets the label and slider, then closes any previous device first, because every clsWAV
    ''' uses the same alias voice1. An existing file is opened for playback. An empty or missing
    ''' path opens a new empty recording buffer whose later save target is aPath.
    ''' </summary>
    Public Sub Audio_Load(Optional aPath As String = "", Optional isQuiet As Boolean = False)
        Try
            lblTime.Text = 0
            sldrAudio.Value = 0
            sldrAudio.Maximum = 1
            If aWav IsNot Nothing Then aWav.WAVClose()
            If aPath = "" Then aPath = m_FilePath
            aWav = New clsWAV
            If aPath <> "" And Dir(aPath) <> "" Then
                If aWav.WAVOpen(aPath) = False Then
                    If isQuiet = False Then MessageBox.Show("Error reading WAV file at " & aPath)
                    Buttons_SetEnabled("none")
                End If
                ' Length is in milliseconds. For 12345 ms the maximum becomes 12 seconds. For 400
                ' ms, CLng(0.4) is 0, so the maximum stays at 1.
                If CLng(aWav.WAVLength / 1000) > 0 Then
                    sldrAudio.Maximum = aWav.WAVLength / 1000
                End If
            Else
                aWav.WAVOpenNew(aPath)
            End If
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    ''' <summary>
    ''' Plays a start beep, starts MCI recording and starts the timer, which then counts seconds in
    ''' the slider maximum.
    ''' </summary>
    Public Sub Audio_Record()
        Try
            If aWav Is Nothing Then Exit Sub
            If Me.Text = "" Then MsgBox("Couldn't find valid file path") : Exit Sub
            My.Computer.Audio.Play(My.Resources.beep1, AudioPlayMode.Background)
            aWav.WAVStartRecord()
            Buttons_SetEnabled("record")
            tmrAudio.Enabled = True
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Sub
    ''' <summary>
    ''' cmdPlay.Tag holds the toggle state. An empty or "Play" tag starts playback and switches the
    ''' tag to "Pause". Any other tag pauses instead. forcePlay always takes the start branch.
    ''' </summary>
    Public Sub Audio_Play(Optional forcePlay As Boolean = False)
        Dim aState As String
        Try
            If aWav Is Nothing Then Exit Sub
            If forcePlay Then cmdPlay.Tag = "Play"
            Buttons_SetEnabled("play")
            If cmdPlay.Tag Is Nothing Then cmdPlay.Tag = ""
            If cmdPlay.Tag.ToString = "Play" Or cmdPlay.Tag.ToString = "" Then
                ' MCI mode strings are compared by their first six characters, so "stoppe" matches
                ' "stopped". A mode of "playing" leaves the device running and only updates the
                ' button.
                aState = aWav.WAVStatus().Substring(0, 6)
                If aState = "paused" Then aWav.WAVPlay()
                If aState = "stoppe" Then aWav.WAVPlay()
                cmdPlay.Tag = "Pause"
                cmdPlay.BackgroundImage = My.Resources.pause
                tmrAudio.Enabled = True
            Else
                cmdPlay.Tag = "Play"
                cmdPlay.BackgroundImage = My.Resources.play
                If aWav Is Nothing Then Exit Sub
                aWav.WAVPause()
                ' Stores the slider second as the next start point, so a later WAVPlay resumes
                ' from the slider position, rounded to whole seconds.
                aWav.WAVSetLoc(sldrAudio.Value)
                tmrAudio.Enabled = False
            End If
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when there is no device, when the recording was shorter than one second, or
    ''' when it could not be saved.
    ''' </summary>
    Public Function Audio_Stop() As Boolean
        ' Returns True unless one of the early exits below sets it to False.
        Try
            Audio_Stop = True
            cmdPlay.Tag = "Play"
            cmdPlay.BackgroundImage = My.Resources.play
            Buttons_SetEnabled("stop")
            tmrAudio.Enabled = False
            If aWav Is Nothing Then Audio_Stop = False : Exit Function
            ' Recordings under 1000 ms get a double beep and a False result, and the result of
            ' WAVStopRecord is ignored.
            If aWav.WAVStatus().Substring(0, 6) = "record" Then
                If aWav.WAVLength < 1000 Then
                    aWav.WAVStopRecord()
                    My.Computer.Audio.Play(My.Resources.beepbeep, AudioPlayMode.Background)
                    Audio_Stop = False
                    Exit Function
                End If
                ' Recording continues for about one more second before the save, and DoEvents
                ' keeps the form responsive during the wait.
                Dim Start As Double = Microsoft.VisualBasic.Timer
                While (Microsoft.VisualBasic.Timer - Start < 1)
                    Application.DoEvents()
                End While
                ' A recording that could not be saved gets the double beep and a False result.
                If Not aWav.WAVStopRecord() Then
                    My.Computer.Audio.Play(My.Resources.beepbeep, AudioPlayMode.Background)
                    Audio_Stop = False
                    Exit Function
                End If
                My.Computer.Audio.Play(My.Resources.beep2, AudioPlayMode.Background)
            Else
                ' In the playback case, stopping also rewinds the start point to 0.
                aWav.WAVStop()
                aWav.WAVSetLoc(0)
            End If

            sldrAudio.Value = 0
            ' Shows the total length in whole seconds, such as 12 for 12345 ms.
            lblTime.Text = CLng(aWav.WAVLength / 1000)
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Function

    ''' <summary>
    ''' "record" disables play and the slider. "play" disables record. Any other value, such as
    ''' "stop", enables play, record and slider. The first three checks ignore case, but "none" must
    ''' be lower case. It disables play, record and stop, yet leaves the slider enabled.
    ''' </summary>
    Private Sub Buttons_SetEnabled(btn As String)
        Try
            cmdPlay.Enabled = LCase(btn) <> "record"
            sldrAudio.Enabled = LCase(btn) <> "record"
            cmdRecord.Enabled = LCase(btn) <> "play"
            If btn = "none" Then
                cmdPlay.Enabled = False
                cmdRecord.Enabled = False
                cmdStop.Enabled = False
            End If
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Dropping the slider seeks: the start point moves to the chosen second. If audio is already
    ''' playing, WAVPlay restarts it from there.
    ''' </summary>
    Private Sub sldrAudio_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Try
            If aWav Is Nothing Then Exit Sub
            lblTime.Text = (sldrAudio.Value).ToString
            aWav.WAVSetLoc(sldrAudio.Value)
            If aWav.WAVStatus().StartsWith("playing") Then
                aWav.WAVPlay()
            End If
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Fires once per second. While recording, the slider maximum counts elapsed seconds, and
    ''' reaching 60 or more ends the recording and hides the control.
    ''' </summary>
    Private Sub tmrAudio_Timer()
        Try
            If aWav.WAVStatus.StartsWith("recording") Then
                sldrAudio.Maximum += 1
                lblTime.Text = (sldrAudio.Maximum).ToString
                If sldrAudio.Maximum >= 60 Then
                    Audio_Stop()
                    Me.Hide()
                End If
            ElseIf aWav.WAVStatus().Contains("stopped") Then
                Audio_Stop()
            Else
                Dim aNum As Integer = sldrAudio.Value + 1
                If sldrAudio.Maximum < aNum Then
                    sldrAudio.Maximum = aNum
                End If
                sldrAudio.Value += 1
                lblTime.Text = (sldrAudio.Value).ToString
            End If
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    ''' <summary>
    ''' Clears only the field name and path. The open device, caption and slider keep their state.
    ''' </summary>
    Public Sub Reset()
        m_FieldName = ""
        m_FilePath = ""
    End Sub
    Private m_FieldName As String = ""
    Private m_FilePath As String = ""
    Private aWav As clsWAV = Nothing
End Class

''' <summary>
''' A thin wrapper over mciSendString that keeps one waveaudio device open under the fixed alias
''' voice1. It also stores the file name used when saving and the playback start point in
''' milliseconds.
''' </summary>
Public Class clsWAV
    Private Declare Ansi Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (ByVal lpstrCommand As String, ByVal lpstrReturnString As Text.StringBuilder, ByVal uReturnLength As Integer, ByVal hwndCallback As Integer) As Integer
    ''' <summary>
    ''' fName is the save target for WAVStopRecord. flen is the reply buffer for the length query.
    ''' </summary>
    Private fName As String = "", flen As New Text.StringBuilder(255)

    ''' <summary>
    ''' Shared reply buffer for the mode and capability queries.
    ''' </summary>
    Private mssg As New Text.StringBuilder(255)
    Private floc As Long = 0
    ''' <summary>
    ''' Holds the last MCI return code, which WAVStopRecord turns into its result.
    ''' </summary>
    Private i As Object

    ''' <summary>
    ''' Opens an existing file, switches the time format to milliseconds, reads its length into flen
    ''' and returns whether the device reports "true" for playback.
    ''' </summary>
    Public Function WAVOpen(aPath As String) As Boolean
        Try
            fName = aPath
            i = mciSendString("open """ & fName & """ type waveaudio alias voice1", Nothing, 0, 0)
            i = mciSendString("set voice1 time format ms", Nothing, 0, 0)
            i = mciSendString("status voice1 length", flen, 255, 0)
            i = mciSendString("capability voice1 can play", mssg, 255, 0)
            Return Left(mssg.ToString, 4) = "true"
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Opens an empty device for recording at 8 bits per sample and 11025 samples per second. The
    ''' file on disk is written only when WAVStopRecord saves to fName.
    ''' </summary>
    Public Function WAVOpenNew(aPath As String) As Boolean
        Try
            fName = aPath
            i = mciSendString("open new type waveaudio alias voice1", Nothing, 0, 0)
            i = mciSendString("set voice1 bitspersample 8", Nothing, 0, 0)
            i = mciSendString("set voice1 samplespersec 11025", Nothing, 0, 0)
            Return True
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Starts from floc in milliseconds, so a slider value of 12 set through WAVSetLoc plays from
    ''' 12000.
    ''' </summary>
    Public Function WAVPlay() As Boolean
        Try
            i = mciSendString("play voice1 from " & floc, Nothing, 0, 0)
            Return True
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
            Return False
        End Try

    End Function
    Public Function WAVStop() As Boolean
        i = mciSendString("stop voice1", Nothing, 0, 0)
    End Function

    Public Function WAVPause() As Boolean
        i = mciSendString("pause voice1", Nothing, 0, 0)
    End Function

    Public Function WAVResume() As Boolean
        i = mciSendString("resume voice1", Nothing, 0, 0)
    End Function

    Public Function WAVClose() As Boolean
        i = mciSendString("close voice1", Nothing, 0, 0)
    End Function
    ''' <summary>
    ''' Returns the MCI mode text, such as "playing", "paused", "stopped" or "recording". Callers
    ''' match on its start.
    ''' </summary>
    Public Function WAVStatus() As String
        Try
            i = mciSendString("status voice1 mode", mssg, 255, 0)
            WAVStatus = mssg.ToString
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
            Return ""
        End Try
    End Function

    Public Function WAVStartRecord() As Boolean
        i = mciSendString("record voice1", Nothing, 0, 0)
    End Function

    Public Function WAVStopRecord() As Boolean
        ' MCI answers 0 when the file was saved.
        i = mciSendString("save voice1 """ & fName & """", Nothing, 0, 0)
        Return i = 0
    End Function

    ''' <summary>
    ''' Queries the current length in milliseconds. A reply that is not a number is caught, and
    ''' Nothing comes back as 0.
    ''' </summary>
    Public Function WAVLength() As Long
        Try
            i = mciSendString("status voice1 length", flen, 255, 0)
            Return Convert.ToInt64(flen.ToString)
        Catch ex As Exception
            Error_Catch(ex, Reflection.MethodBase.GetCurrentMethod.Name)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts slider seconds to milliseconds, so 5 becomes 5000.
    ''' </summary>
    Public Sub WAVSetLoc(aloc As Long)
        floc = aloc * 1000
    End Sub
End Class
