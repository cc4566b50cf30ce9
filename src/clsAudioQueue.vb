''' <summary>
''' Wraps one DirectX Audio object that plays a single file at a time. StartPlayBack loads the file
''' in one of three ways, and StopPlayback releases it; StartPlayBack calls StopPlayback first, so a
''' new file replaces the old one. The stored volume (100 by default) lasts across files. It is
''' converted to the DirectX range whenever it is set while a file is loaded, and again after each
''' load in methods 0 and 1. The duration properties read the loaded object and report 0 when none
''' is loaded, and library errors are shown in message boxes rather than thrown.
''' </summary>
Friend Class clsAudioQueue

    Friend Enum menuPlaybackMode
        Normal = 0
        NormalLoop = 1
        RandomLoop = 2
    End Enum

    ''' <summary>
    ''' WithEvents lets the Ending and Stopping handlers below attach to whatever object is assigned
    ''' here; the field is Nothing whenever no file is loaded.
    ''' </summary>
    Private WithEvents maudPlayback As Microsoft.DirectX.AudioVideoPlayback.Audio

    Private mintVolume As Integer = 100
    Private meintPlaybackMode As menuPlaybackMode


    '--- Constructor -------------------------------------------
    Friend Sub New(ByVal veintPlaybackMode As menuPlaybackMode)

        maudPlayback = Nothing
        meintPlaybackMode = veintPlaybackMode

    End Sub


    '--- Playback ----------------------------------------------
    Friend Sub StartPlayBack(ByVal vstrPathFile As String, ByVal vintMethod As Integer)

        ' The previous object is disposed before anything else, so only one is ever held; this
        ' happens even when vintMethod matches no case, which leaves nothing loaded.
        If Not maudPlayback Is Nothing Then StopPlayback()

        Select Case vintMethod

            ' Method 0 loads without autoplay so the stored volume can be applied before Play
            ' starts.
            Case 0

                Try
                    maudPlayback = Microsoft.DirectX.AudioVideoPlayback.Audio.FromFile(vstrPathFile, False)
                Catch ex As Exception
                    MsgBox("Fehler beim Aufruf von Microsoft.DirectX.AudioVideoPlayback.Audio.FromFile: " & ex.Message)
                    maudPlayback = Nothing
                    Exit Sub
                End Try

                Volume = mintVolume

                maudPlayback.Play()

            Case 1

                Dim dblDuration As Double

                Try
                    maudPlayback = Microsoft.DirectX.AudioVideoPlayback.Audio.FromFile(vstrPathFile, False)
                Catch ex As Exception
                    MsgBox("Fehler beim Aufruf von Microsoft.DirectX.AudioVideoPlayback.Audio.FromFile: " & ex.Message)
                    maudPlayback = Nothing
                    Exit Sub
                End Try

                dblDuration = maudPlayback.Duration

                Try
                    ' Method 1 seeks to the end and back to the start before applying the volume
                    ' and playing; if either seek fails, the freshly loaded object is disposed so
                    ' no half-prepared file stays loaded.
                    maudPlayback.SeekCurrentPosition(dblDuration, Microsoft.DirectX.AudioVideoPlayback.SeekPositionFlags.AbsolutePositioning)
                    maudPlayback.SeekCurrentPosition(0, Microsoft.DirectX.AudioVideoPlayback.SeekPositionFlags.AbsolutePositioning)
                Catch ex As Exception
                    MsgBox("Fehler beim Aufruf von AudioPlayback.SeekCurrentPosition: " & ex.Message)
                    maudPlayback.Dispose()
                    maudPlayback = Nothing
                    Exit Sub
                End Try

                Volume = mintVolume

                maudPlayback.Play()

            Case 2

                Try
                    ' Method 2 passes True so playback starts at once, without the stored volume
                    ' being applied; if loading fails, the field is still Nothing from the earlier
                    ' stop.
                    maudPlayback = Microsoft.DirectX.AudioVideoPlayback.Audio.FromFile(vstrPathFile, True)
                Catch ex As Exception
                    MsgBox("Fehler beim Aufruf von Microsoft.DirectX.AudioVideoPlayback.Audio.FromFile!")
                End Try

        End Select

    End Sub

    Friend Property PlaybackMode() As menuPlaybackMode
        Get
            PlaybackMode = meintPlaybackMode
        End Get
        Set(ByVal Value As menuPlaybackMode)
            meintPlaybackMode = Value
        End Set
    End Property


    Friend Property Volume() As Integer
        Get
            Volume = mintVolume
        End Get
        Set(ByVal Value As Integer)

            ' The value is kept even with nothing loaded, so the next load in methods 0 or 1
            ' applies it.
            mintVolume = Value

            If Not maudPlayback Is Nothing Then
                Try
                    ' Converts the level to DirectX hundredths of a decibel: 100 gives
                    ' log10(100)*5000-10000 = 0, and 10 gives -5000. A value of 0 is raised to 1
                    ' by MaxInt, so log10 gives 0 and the result is -10000. The result then goes
                    ' through MinMaxInt with bounds -10000 and 0.
                    maudPlayback.Volume = MinMaxInt(CInt(Math.Log10(MaxInt(mintVolume, 1)) * 5000) - 10000, -10000, 0)
                Catch ex As Exception
                    MsgBox("Fehler in clsAudioQueue.set_Volume(value = " & CultStr(Value, True) & "): " & ex.Message)
                End Try
            End If

        End Set
    End Property


    Friend ReadOnly Property Duration() As Double
        Get
            If Not maudPlayback Is Nothing Then
                Duration = maudPlayback.Duration
            Else
                Duration = 0
            End If
        End Get
    End Property

    Friend ReadOnly Property DurationPlayed() As Double
        Get
            If Not maudPlayback Is Nothing Then
                DurationPlayed = maudPlayback.CurrentPosition
            Else
                DurationPlayed = 0
            End If
        End Get
    End Property

    Friend ReadOnly Property DurationRemaining() As Double
        Get
            If Not maudPlayback Is Nothing Then
                ' Seconds left in the loaded file, in the same units as Duration and
                ' CurrentPosition.
                DurationRemaining = maudPlayback.Duration - maudPlayback.CurrentPosition
            Else
                DurationRemaining = 0
            End If
        End Get
    End Property

    Friend Sub StopPlayback()

        If Not maudPlayback Is Nothing Then
            ' Stop is called only while playing, but Dispose follows either way, and the cleared
            ' field makes the duration properties fall back to 0.
            If maudPlayback.Playing Then maudPlayback.Stop()
            maudPlayback.Dispose()
            maudPlayback = Nothing
        End If

    End Sub

    Private Sub maudPlayback_Ending(ByVal sender As Object, ByVal e As System.EventArgs) Handles maudPlayback.Ending

    End Sub

    Private Sub maudPlayback_Stopping(ByVal sender As Object, ByVal e As System.EventArgs) Handles maudPlayback.Stopping

    End Sub


End Class
