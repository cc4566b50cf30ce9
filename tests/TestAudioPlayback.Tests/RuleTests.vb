Imports System.Windows.Forms
Imports Xunit

' The rules the window rests on: joining paths, the volume scale and clicks that hit no name; and the
' file helpers beside PathAndFile.
Public Class RuleTests

    ''' <summary>
    ''' Cases: a slash on both sides collapses to one; an empty path gives the file alone; an empty
    ''' file gives the path unchanged; "C:\f.wav" comes back as it is; a double slash inside the
    ''' file part is kept.
    ''' </summary>
    <Theory>
    <InlineData("/a/b/", "/f.wav", "/a/b/f.wav")>
    <InlineData("/a/b", "f.wav", "/a/b/f.wav")>
    <InlineData("", "f.wav", "f.wav")>
    <InlineData("/a", "", "/a")>
    <InlineData("/a", "C:\f.wav", "C:\f.wav")>
    <InlineData("/a", "x//f.wav", "x//f.wav")>
    Public Sub PathAndFileAndPathAndPathJoinWithOneSeparator(ByVal vstrPath As String, ByVal vstrFile As String, ByVal vstrExpected As String)
        Assert.Equal(vstrExpected, PathAndFile(vstrPath, vstrFile))
        Assert.Equal(vstrExpected, PathAndPath(vstrPath, vstrFile))
    End Sub

    ''' <summary>
    ''' Points on the mapping: 100 gives 0, 10 gives -5000, 1 and 0 both give -10000, and 150 is
    ''' held at 0.
    ''' </summary>
    <Theory>
    <InlineData(100, 0)>
    <InlineData(10, -5000)>
    <InlineData(1, -10000)>
    <InlineData(0, -10000)>
    <InlineData(150, 0)>
    Public Sub TheQueueVolumeMapsOntoTheDirectXScale(ByVal vintVolume As Integer, ByVal vintDirectX As Integer)
        Using h As New Harness
            Dim strWav As String = PathAndFile(Folder("DirectX"), "a.wav")
            WriteWav(strWav, 5)
            Dim q As New clsAudioQueue(clsAudioQueue.menuPlaybackMode.Normal)
            q.Volume = vintVolume
            q.StartPlayBack(strWav, 0)
            q.StopPlayback()

            Assert.EndsWith("volume " & vintDirectX & ")", h.Lines(0))
        End Using
    End Sub

    <Theory>
    <InlineData("lstDirectX")>
    <InlineData("lstAudioPlay")>
    <InlineData("lstMidi")>
    Public Sub AClickBelowTheNamesDoesNothing(ByVal vstrList As String)
        Using h As New Harness
            WriteWav(PathAndFile(Folder("DirectX"), "a.wav"), 5)
            WriteWav(PathAndFile(Folder("AudioPlay"), "a.wav"), 5)
            WriteMidi(PathAndFile(Folder("Midi"), "a.mid"))
            h.Show()
            Dim lst As ListBox = DirectCast(h.Form.Controls(vstrList), ListBox)

            ' Index -1 presses five pixels above the bottom of the list, below every name; nothing
            ' may play, and the MIDI stop button stays disabled.
            Assert.Null(h.Click(lst, -1))

            Assert.Empty(h.Lines)
            Assert.False(h.Form.cmdStopMidi.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub FileCountWithoutAPatternCountsEveryFile()
        Using h As New Harness
            WriteWav(PathAndFile(Folder("DirectX"), "a.wav"), 1)
            WriteMidi(PathAndFile(Folder("DirectX"), "b.mid"))

            ' With no pattern, the .wav and the .mid are both counted.
            Assert.Equal(2, FileCount(Folder("DirectX")))
        End Using
    End Sub

    <Theory>
    <InlineData(False, False)>
    <InlineData(True, True)>
    Public Sub ADotIsAnInvalidFileNameCharOnlyWhenDisallowed(ByVal vblnDisallowDot As Boolean, ByVal vblnExpected As Boolean)
        ' With the third argument True, a dot counts as invalid; with False it does not.
        Assert.Equal(vblnExpected, IsInvalidFileNameChar("."c, False, vblnDisallowDot))
    End Sub

End Class
