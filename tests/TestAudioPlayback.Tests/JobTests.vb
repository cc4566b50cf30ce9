Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' One test for each thing the window does, through the form as the program opens it.
Public Class JobTests

    ' The line the stand-in writes for a Play or Stop of the file in the folder.
    Private Shared Function Reported(ByVal vstrAction As String, ByVal vstrFolder As String, ByVal vstrFile As String, ByVal vstrDuration As String, ByVal vintVolume As Integer) As String
        Return "AudioVideoPlayback.Audio." & vstrAction & ": " & PathAndFile(Folder(vstrFolder), vstrFile) & " (duration " & vstrDuration & " s, volume " & vintVolume & ")"
    End Function

    <Fact>
    Public Sub StartFillsTheListsOnceFromTheFolders()
        Using h As New Harness
            WriteMp3(PathAndFile(Folder("DirectX"), "a.mp3"), 10)
            WriteWav(PathAndFile(Folder("DirectX"), "b.wav"), 1)
            WriteWav(PathAndFile(Folder("AudioPlay"), "c.wav"), 1)
            WriteMp3(PathAndFile(Folder("AudioPlay"), "d.mp3"), 10)
            WriteMidi(PathAndFile(Folder("Midi"), "e.mid"))
            WriteWav(PathAndFile(Folder("Midi"), "f.wav"), 1)

            ' The form the application object opens at its start.
            Dim app As TestAudioPlayback.My.MyApplication = Global.TestAudioPlayback.My.Application
            ' Runs the application object's own form creation, so the form shown next is the one
            ' the program opens, not a new instance.
            GetType(TestAudioPlayback.My.MyApplication).GetMethod("OnCreateMainForm", Harness.NONPUBLIC).Invoke(app, Nothing)
            h.Show(Global.TestAudioPlayback.My.Forms.frmTestAudioPlayback)
            Assert.Equal("Audio-Abspielen testen", h.Form.Text)

            ' A second activation; the asserts below still expect each name once, so activating
            ' again must not add the files again.
            GetType(Form).GetMethod("OnActivated", Harness.NONPUBLIC).Invoke(h.Form, {EventArgs.Empty})

            ' The lists hold bare names. The Midi list leaves out f.wav, and the .wav name comes
            ' before the .mp3 name although "a.mp3" sorts first alphabetically.
            Assert.Equal({"b.wav", "a.mp3"}, h.Form.lstDirectX.Items.Cast(Of String)())
            Assert.Equal({"c.wav", "d.mp3"}, h.Form.lstAudioPlay.Items.Cast(Of String)())
            Assert.Equal({"e.mid"}, h.Form.lstMidi.Items.Cast(Of String)())
            Assert.Equal("Methode 1: normal", h.Form.cboDirectXMethod.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DirectXMethod1PlaysAndASecondClickStopsTheFirst()
        Using h As New Harness
            WriteWav(PathAndFile(Folder("DirectX"), "a.wav"), 5)
            WriteMp3(PathAndFile(Folder("DirectX"), "b.mp3"), 100)
            h.Show()

            ' Click returns Nothing when no message box appeared, so Assert.Null here means
            ' playing raised no error.
            Assert.Null(h.Click(h.Form.lstDirectX, 0))
            Assert.Null(h.Click(h.Form.lstDirectX, 1))

            Assert.Equal({Reported("Play", "DirectX", "a.wav", "5.000", 0), Reported("Stop", "DirectX", "a.wav", "5.000", 0), Reported("Play", "DirectX", "b.mp3", "2.612", 0)}, h.Lines)
            ' The third argument compares to three decimal places.
            Assert.Equal(2.612, h.Queue("mDirectX").Duration, 3)
        End Using
    End Sub

    <Fact>
    Public Sub DirectXMethod2ReadsTheDurationAndPlaysFromTheStart()
        Using h As New Harness
            WriteWav(PathAndFile(Folder("DirectX"), "a.wav"), 5)
            h.Show()
            h.Form.cboDirectXMethod.SelectedIndex = 1

            Assert.Null(h.Click(h.Form.lstDirectX, 0))

            Assert.Equal({Reported("Play", "DirectX", "a.wav", "5.000", 0)}, h.Lines)
            ' Just after a play from the start of the 5-second file, less than one second can have
            ' been played.
            Assert.InRange(h.Queue("mDirectX").DurationPlayed, 0, 1)
        End Using
    End Sub

    <Fact>
    Public Sub DirectXMethod3PlaysByItselfWithoutSettingTheVolume()
        Using h As New Harness
            WriteWav(PathAndFile(Folder("DirectX"), "a.wav"), 5)
            h.Show()
            h.Form.cboDirectXMethod.SelectedIndex = 2
            h.Queue("mDirectX").Volume = 10

            Assert.Null(h.Click(h.Form.lstDirectX, 0))

            Assert.Equal({Reported("Play", "DirectX", "a.wav", "5.000", 0)}, h.Lines)
        End Using
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    <InlineData(2)>
    Public Sub AFileThatIsNoAudioGivesTheMessageAndPlaysNothing(ByVal vintMethod As Integer)
        Using h As New Harness
            IO.File.WriteAllText(PathAndFile(Folder("DirectX"), "a.wav"), "no sound")
            h.Show()
            h.Form.cboDirectXMethod.SelectedIndex = vintMethod

            Assert.StartsWith("Fehler beim Aufruf von Microsoft.DirectX.AudioVideoPlayback.Audio.FromFile", h.Click(h.Form.lstDirectX, 0))

            ' No Play line and a Duration of 0 mean the queue kept nothing from the failed file.
            Assert.Empty(h.Lines)
            Assert.Equal(0, h.Queue("mDirectX").Duration)
        End Using
    End Sub

    <Fact>
    Public Sub AudioPlayReadsTheFileFromItsFolder()
        Using h As New Harness
            ' A named pipe: writing to it finishes only when the player opens and reads the file.
            Dim strPipe As String = PathAndFile(Folder("AudioPlay"), "a.wav")
            ' mkfifo makes a named pipe, so this test needs a Unix-like system.
            Process.Start("mkfifo", strPipe).WaitForExit()
            Dim strWav As String = IO.Path.GetTempFileName()
            WriteWav(strWav, 0.1)
            ' cat blocks writing into the pipe until a reader opens it, so its exit proves the
            ' player read the file.
            Dim prcWrite As Process = Process.Start("sh", "-c ""cat '" & strWav & "' > '" & strPipe & "'""")
            h.Show()

            Assert.Null(h.Click(h.Form.lstAudioPlay, 0))

            Dim blnRead As Boolean = prcWrite.WaitForExit(10000)
            ' A writer that never finishes is killed so the test run cannot hang on it.
            If Not blnRead Then prcWrite.Kill()
            Assert.True(blnRead)
            Assert.Empty(h.Lines)
        End Using
    End Sub

    <Fact>
    Public Sub MidiPlaysOnInItsOwnQueueWhileSoundsStart()
        Using h As New Harness
            WriteMidi(PathAndFile(Folder("Midi"), "a.mid"))
            WriteWav(PathAndFile(Folder("DirectX"), "b.wav"), 5)
            h.Show()

            Assert.Null(h.Click(h.Form.lstMidi, 0))
            ' The MIDI stop button is enabled as soon as a MIDI plays.
            Assert.True(h.Form.cmdStopMidi.Enabled)
            Assert.Null(h.Click(h.Form.lstDirectX, 0))

            ' No Stop line between the two Plays: the wav starts while the MIDI goes on. 8.000 is
            ' the eight one-second quarters WriteMidi writes.
            Assert.Equal({Reported("Play", "Midi", "a.mid", "8.000", 0), Reported("Play", "DirectX", "b.wav", "5.000", 0)}, h.Lines)
        End Using
    End Sub

    <Fact>
    Public Sub TheButtonStopsTheMidiAndIsDisabled()
        Using h As New Harness
            WriteMidi(PathAndFile(Folder("Midi"), "a.mid"))
            h.Show()
            Assert.Null(h.Click(h.Form.lstMidi, 0))

            ' Clicking through CatchMessage closes any message box, so an unexpected one fails the
            ' assert instead of blocking the test.
            Assert.Null(Harness.CatchMessage(AddressOf h.Form.cmdStopMidi.PerformClick))

            Assert.Equal(Reported("Stop", "Midi", "a.mid", "8.000", 0), h.Lines.Last())
            Assert.False(h.Form.cmdStopMidi.Enabled)
            ' After the stop the MIDI queue reports a Duration of 0.
            Assert.Equal(0, h.Queue("mDirectXMidi").Duration)
        End Using
    End Sub

End Class
