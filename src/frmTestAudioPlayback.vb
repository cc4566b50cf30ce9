''' <summary>
''' Test form that lists audio files from the DirectX, AudioPlay and Midi subfolders of the
''' application directory and plays an entry when it is clicked. The DirectX list plays through one
''' clsAudioQueue using the method chosen in cboDirectXMethod. The AudioPlay list uses
''' My.Computer.Audio.Play. The Midi list uses a second clsAudioQueue that cmdStopMidi can stop.
''' Both queues are created in the constructor, and the lists are filled on the first Activated
''' event.
''' </summary>
Friend Class frmTestAudioPlayback

    ''' <summary>
    ''' Activated fires every time the form regains focus, so this flag limits list filling to the
    ''' first activation; without it, the lists would gain duplicate entries on each activation.
    ''' </summary>
    Private mblnActivated As Boolean

    Private mstrPATH As String
    Private mstrPATH_DIRECTX As String
    Private mstrPATH_AUDIOPLAY As String
    Private mstrPATH_MIDI As String

    ''' <summary>
    ''' Kept apart from mDirectXMidi so that cmdStopMidi stops only the MIDI queue, leaving playback
    ''' from the DirectX list alone.
    ''' </summary>
    Private mDirectX As clsAudioQueue
    Private mDirectXMidi As clsAudioQueue

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        Try
            ' If construction fails, the field stays Nothing, and every handler using it checks
            ' for Nothing and shows a message instead of calling it.
            mDirectX = New clsAudioQueue(clsAudioQueue.menuPlaybackMode.Normal)
        Catch ex As Exception
            MsgBox("Fehler beim Erstellen von clsAudioQueue für mDirectX: " & ex.Message)
            mDirectX = Nothing
        End Try

        Try
            mDirectXMidi = New clsAudioQueue(clsAudioQueue.menuPlaybackMode.Normal)
        Catch ex As Exception
            MsgBox("Fehler beim Erstellen von clsAudioQueue für mDirectXMidi: " & ex.Message)
            mDirectXMidi = Nothing
        End Try

        mstrPATH = My.Application.Info.DirectoryPath
        mstrPATH_DIRECTX = PathAndPath(mstrPATH, "DirectX")
        mstrPATH_AUDIOPLAY = PathAndPath(mstrPATH, "AudioPlay")
        mstrPATH_MIDI = PathAndPath(mstrPATH, "Midi")

        ' The selected index is passed unchanged to StartPlayBack, so the combo's item order
        ' defines which method number each entry sends.
        cboDirectXMethod.SelectedIndex = 0
        
    End Sub

    Private Sub frmTestAudioPlayback_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        If mblnActivated = True Then Exit Sub

        mblnActivated = True

        ' The DirectX list gets its WAV entries first and its MP3 entries after them, in the order
        ' GetFiles returns them.
        AddToLst(System.IO.Directory.GetFiles(mstrPATH_DIRECTX, "*.wav"), lstDirectX)
        AddToLst(System.IO.Directory.GetFiles(mstrPATH_DIRECTX, "*.mp3"), lstDirectX)
        AddToLst(System.IO.Directory.GetFiles(mstrPATH_AUDIOPLAY, "*.wav"), lstAudioPlay)
        AddToLst(System.IO.Directory.GetFiles(mstrPATH_AUDIOPLAY, "*.mp3"), lstAudioPlay)
        AddToLst(System.IO.Directory.GetFiles(mstrPATH_MIDI, "*.mid"), lstMidi)

    End Sub

    ''' <summary>
    ''' Adds each path after passing it through FileOf; the MouseDown handlers rejoin that text to
    ''' the folder with PathAndFile.
    ''' </summary>
    Private Sub AddToLst(ByVal vstrPathFile() As String, ByVal lst As ListBox)

        ' A Nothing array adds nothing; an empty array also adds nothing, because the loop has no
        ' items.
        If vstrPathFile Is Nothing Then Exit Sub

        Dim strFile As String

        For Each strFile In vstrPathFile
            lst.Items.Add(FileOf(strFile))
        Next

    End Sub

    Private Sub lstDirectX_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstDirectX.MouseDown

        Dim strFile As String = lstDirectX.Text
        ' A click while the list has no selected text does nothing.
        If String.IsNullOrEmpty(strFile) Then Exit Sub

        Dim strPathFile As String

        strPathFile = PathAndFile(mstrPATH_DIRECTX, strFile)

        If mDirectX Is Nothing Then
            MsgBox("Diese Funktion kann nicht aufgerufen werden, da die Variable mDirectX nicht erstellt werden konnte!")
            Exit Sub
        End If

        mDirectX.StartPlayBack(strPathFile, cboDirectXMethod.SelectedIndex)

    End Sub

    Private Sub lstAudioPlay_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstAudioPlay.MouseDown

        Dim strFile As String = lstAudioPlay.Text
        If String.IsNullOrEmpty(strFile) Then Exit Sub

        Dim strPathFile As String

        strPathFile = PathAndFile(mstrPATH_AUDIOPLAY, strFile)

        ' Audio.Play takes only WAV data and throws for an .mp3 from this list.
        Try
            ' Background mode returns at once, and a new call replaces any sound still playing.
            My.Computer.Audio.Play(strPathFile, AudioPlayMode.Background)
        Catch ex As Exception
            MsgBox("Fehler beim Aufruf von My.Computer.Audio.Play: " & ex.Message)
        End Try

    End Sub

    Private Sub cmdStopMidi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStopMidi.Click

        If mDirectXMidi Is Nothing Then
            MsgBox("Diese Funktion kann nicht aufgerufen werden, da die Variable mDirectXMidi nicht erstellt werden konnte!")
            Exit Sub
        End If

        mDirectXMidi.StopPlayback()

        ' Re-enabled by lstMidi_MouseDown whenever a MIDI file starts.
        cmdStopMidi.Enabled = False

    End Sub

    Private Sub lstMidi_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstMidi.MouseDown

        Dim strFile As String = lstMidi.Text
        If String.IsNullOrEmpty(strFile) Then Exit Sub

        Dim strPathFile As String

        strPathFile = PathAndFile(mstrPATH_MIDI, strFile)

        If mDirectXMidi Is Nothing Then
            MsgBox("Diese Funktion kann nicht aufgerufen werden, da die Variable mDirectXMidi nicht erstellt werden konnte!")
            Exit Sub
        End If

        ' MIDI always uses method 0, unlike the DirectX list, which takes its method from the
        ' combo.
        mDirectXMidi.StartPlayBack(strPathFile, 0)

        cmdStopMidi.Enabled = True

    End Sub

End Class
