' Stand-in for Managed DirectX's Microsoft.DirectX.AudioVideoPlayback, which is Windows-only and
' served by no registry. It makes no sound: it reads each file's length (WAV, MP3 and MIDI through
' NAudio), keeps the playing position with the clock, raises Ending and Stopping, and writes one
' line to standard output for each Play and Stop.

Public Enum SeekPositionFlags
    AbsolutePositioning = 1
End Enum

Public Class Audio
    Implements IDisposable

    Public Event Ending As EventHandler
    Public Event Stopping As EventHandler

    Private ReadOnly mstrFileName As String
    Private ReadOnly mdblDuration As Double
    Private ReadOnly mobjLock As New Object
    Private ReadOnly mswClock As New System.Diagnostics.Stopwatch
    Private mtmrEnding As System.Threading.Timer
    Private mdblStartPosition As Double
    Private mblnPlaying As Boolean
    Private mintVolume As Integer

    Private Sub New(ByVal vstrFileName As String)
        mstrFileName = vstrFileName
        mdblDuration = ReadDuration(vstrFileName)
    End Sub

    ''' <summary>
    ''' Throws when the file is missing or cannot be read as audio; with autoRun it plays at once.
    ''' </summary>
    Public Shared Function FromFile(ByVal fileName As String, ByVal autoRun As Boolean) As Audio
        Dim audNew As New Audio(fileName)
        If autoRun Then audNew.Play()
        Return audNew
    End Function

    Private Shared Function ReadDuration(ByVal vstrFileName As String) As Double
        Select Case System.IO.Path.GetExtension(vstrFileName).ToLowerInvariant()
            Case ".mid", ".midi"
                Return MidiSeconds(New NAudio.Midi.MidiFile(vstrFileName, False))
            Case ".mp3"
                Dim dblSeconds As Double
                Using fst As System.IO.FileStream = System.IO.File.OpenRead(vstrFileName)
                    Dim frm As NAudio.Wave.Mp3Frame = NAudio.Wave.Mp3Frame.LoadFromStream(fst)
                    If frm Is Nothing Then Throw New System.IO.InvalidDataException("No MP3 frame in " & vstrFileName)
                    Do While frm IsNot Nothing
                        dblSeconds += frm.SampleCount / frm.SampleRate
                        frm = NAudio.Wave.Mp3Frame.LoadFromStream(fst)
                    Loop
                End Using
                Return dblSeconds
            Case Else
                Using wfr As New NAudio.Wave.WaveFileReader(vstrFileName)
                    Return wfr.TotalTime.TotalSeconds
                End Using
        End Select
    End Function

    ' The last tick of any track, counted in seconds through every tempo change before it.
    Private Shared Function MidiSeconds(ByVal mid As NAudio.Midi.MidiFile) As Double
        Dim lngEndTick As Long
        Dim tempos As New List(Of NAudio.Midi.TempoEvent)
        For intTrack As Integer = 0 To mid.Tracks - 1
            For Each evt As NAudio.Midi.MidiEvent In mid.Events(intTrack)
                lngEndTick = Math.Max(lngEndTick, evt.AbsoluteTime)
                If TypeOf evt Is NAudio.Midi.TempoEvent Then tempos.Add(DirectCast(evt, NAudio.Midi.TempoEvent))
            Next
        Next
        tempos.Sort(Function(a, b) a.AbsoluteTime.CompareTo(b.AbsoluteTime))

        Dim dblSeconds As Double
        Dim lngTick As Long
        Dim intMicrosecondsPerQuarter As Integer = 500000
        For Each tmp As NAudio.Midi.TempoEvent In tempos
            If tmp.AbsoluteTime >= lngEndTick Then Exit For
            dblSeconds += (tmp.AbsoluteTime - lngTick) * intMicrosecondsPerQuarter / 1000000.0 / mid.DeltaTicksPerQuarterNote
            lngTick = tmp.AbsoluteTime
            intMicrosecondsPerQuarter = tmp.MicrosecondsPerQuarterNote
        Next
        Return dblSeconds + (lngEndTick - lngTick) * intMicrosecondsPerQuarter / 1000000.0 / mid.DeltaTicksPerQuarterNote
    End Function

    Public ReadOnly Property Duration() As Double
        Get
            Return mdblDuration
        End Get
    End Property

    Public ReadOnly Property CurrentPosition() As Double
        Get
            SyncLock mobjLock
                If Not mblnPlaying Then Return mdblStartPosition
                Return Math.Min(mdblStartPosition + mswClock.Elapsed.TotalSeconds, mdblDuration)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property Playing() As Boolean
        Get
            Return mblnPlaying
        End Get
    End Property

    ''' <summary>-10000 (silent) to 0 (full).</summary>
    Public Property Volume() As Integer
        Get
            Return mintVolume
        End Get
        Set(ByVal value As Integer)
            mintVolume = value
        End Set
    End Property

    Public Sub Play()
        SyncLock mobjLock
            mblnPlaying = True
            mswClock.Restart()
            ScheduleEnding()
        End SyncLock
        Report("Play")
    End Sub

    Public Sub [Stop]()
        SyncLock mobjLock
            mblnPlaying = False
            mdblStartPosition = 0
            If mtmrEnding IsNot Nothing Then mtmrEnding.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        End SyncLock
        Report("Stop")
        RaiseEvent Stopping(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The flags argument is never read, so every position is taken as absolute and clamped to
    ''' 0..Duration; Managed DirectX also defines relative positioning, which this stub neither
    ''' declares nor honours.
    ''' </summary>
    Public Sub SeekCurrentPosition(ByVal position As Double, ByVal flags As SeekPositionFlags)
        SyncLock mobjLock
            mdblStartPosition = Math.Max(0, Math.Min(position, mdblDuration))
            mswClock.Restart()
            If mblnPlaying Then ScheduleEnding()
        End SyncLock
    End Sub

    Private Sub ScheduleEnding()
        Dim lngDueMs As Long = CLng(Math.Ceiling((mdblDuration - mdblStartPosition) * 1000))
        If mtmrEnding Is Nothing Then
            mtmrEnding = New System.Threading.Timer(AddressOf OnEnding, Nothing, lngDueMs, System.Threading.Timeout.Infinite)
        Else
            mtmrEnding.Change(lngDueMs, System.Threading.Timeout.Infinite)
        End If
    End Sub

    Private Sub OnEnding(ByVal state As Object)
        SyncLock mobjLock
            If Not mblnPlaying Then Exit Sub
            mblnPlaying = False
            mdblStartPosition = mdblDuration
        End SyncLock
        RaiseEvent Ending(Me, EventArgs.Empty)
    End Sub

    Private Sub Report(ByVal vstrAction As String)
        Console.WriteLine(String.Format(System.Globalization.CultureInfo.InvariantCulture,
            "AudioVideoPlayback.Audio.{0}: {1} (duration {2:0.000} s, volume {3})", vstrAction, mstrFileName, mdblDuration, mintVolume))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock mobjLock
            mblnPlaying = False
            If mtmrEnding IsNot Nothing Then mtmrEnding.Dispose()
            mtmrEnding = Nothing
        End SyncLock
    End Sub

End Class
