Imports System.Reflection
Imports System.Windows.Forms

' Writes the tiny sound files the tests play and drives frmTestAudioPlayback as a user would.
Friend Module Sounds

    Friend Function Folder(ByVal vstrName As String) As String
        Return PathAndPath(Global.TestAudioPlayback.My.Application.Info.DirectoryPath, vstrName)
    End Function

    ' 8 kHz, 8-bit mono silence.
    Friend Sub WriteWav(ByVal vstrPathFile As String, ByVal vdblSeconds As Double)
        Dim intSamples As Integer = CInt(vdblSeconds * 8000)
        Using bwr As New IO.BinaryWriter(IO.File.Create(vstrPathFile))
            bwr.Write("RIFF".ToCharArray()) : bwr.Write(36 + intSamples) : bwr.Write("WAVEfmt ".ToCharArray())
            bwr.Write(16) : bwr.Write(1S) : bwr.Write(1S) : bwr.Write(8000) : bwr.Write(8000) : bwr.Write(1S) : bwr.Write(8S)
            bwr.Write("data".ToCharArray()) : bwr.Write(intSamples)
            bwr.Write(Enumerable.Repeat(CByte(128), intSamples).ToArray())
        End Using
    End Sub

    ' MPEG-1 layer III frames at 128 kbit/s and 44.1 kHz, 1152 samples each, with empty audio data.
    Friend Sub WriteMp3(ByVal vstrPathFile As String, ByVal vintFrames As Integer)
        Dim bytFrame(416) As Byte
        bytFrame(0) = &HFF : bytFrame(1) = &HFB : bytFrame(2) = &H90
        Using fst As IO.FileStream = IO.File.Create(vstrPathFile)
            For intI As Integer = 1 To vintFrames
                fst.Write(bytFrame, 0, bytFrame.Length)
            Next
        End Using
    End Sub

    ' One note of eight quarters at one second a quarter: 8 seconds.
    Friend Sub WriteMidi(ByVal vstrPathFile As String)
        IO.File.WriteAllBytes(vstrPathFile, New Byte() {
            &H4D, &H54, &H68, &H64, 0, 0, 0, 6, 0, 0, 0, 1, 0, 96,
            &H4D, &H54, &H72, &H6B, 0, 0, 0, 20,
            0, &HFF, &H51, 3, &HF, &H42, &H40,
            0, &H90, 60, 100,
            &H86, 0, &H80, 60, 0,
            0, &HFF, &H2F, 0})
    End Sub

End Module

''' <summary>
''' Empties the three folders beside the program, lets the test fill them, shows the form until it
''' has been activated, catches what the stand-in writes to standard output and closes any message box.
''' </summary>
Friend NotInheritable Class Harness
    Implements IDisposable

    Friend Const NONPUBLIC As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Friend Form As frmTestAudioPlayback
    Friend ReadOnly Output As New IO.StringWriter
    Private ReadOnly mtwrConsole As IO.TextWriter = Console.Out

    Friend Sub New()
        For Each strName As String In {"DirectX", "AudioPlay", "Midi"}
            If IO.Directory.Exists(Folder(strName)) Then IO.Directory.Delete(Folder(strName), True)
            IO.Directory.CreateDirectory(Folder(strName))
        Next
        Console.SetOut(Output)
    End Sub

    Friend Sub Show(Optional ByVal frm As frmTestAudioPlayback = Nothing)
        Form = If(frm, New frmTestAudioPlayback)
        Form.Show()
        Dim dtmUntil As DateTime = DateTime.Now.AddSeconds(10)
        Do Until CBool(GetType(frmTestAudioPlayback).GetField("mblnActivated", NONPUBLIC).GetValue(Form)) OrElse DateTime.Now > dtmUntil
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Friend Function Queue(ByVal vstrField As String) As clsAudioQueue
        Return DirectCast(GetType(frmTestAudioPlayback).GetField(vstrField, NONPUBLIC).GetValue(Form), clsAudioQueue)
    End Function

    ''' <summary>A mouse press on item vintIndex of the list, or below the items for -1.</summary>
    Friend Function Click(ByVal lst As ListBox, ByVal vintIndex As Integer) As String
        Dim pt As Drawing.Point
        If vintIndex < 0 Then
            pt = New Drawing.Point(5, lst.ClientSize.Height - 5)
        Else
            pt = lst.GetItemRectangle(vintIndex).Location + New Drawing.Size(2, 2)
        End If
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0)
        Return CatchMessage(Sub()
                                GetType(Control).GetMethod("OnMouseDown", NONPUBLIC).Invoke(lst, {e})
                                GetType(Control).GetMethod("OnMouseUp", NONPUBLIC).Invoke(lst, {e})
                            End Sub)
    End Function

    ''' <summary>Runs the action and returns the text of the message box it showed, or Nothing.</summary>
    Friend Shared Function CatchMessage(ByVal action As Action) As String
        Dim strText As String = Nothing
        Using tmr As New Timer With {.Interval = 50}
            AddHandler tmr.Tick, Sub()
                                     For Each frm As Form In Application.OpenForms
                                         If frm.GetType().Name = "MessageBoxForm" Then
                                             strText = CStr(frm.GetType().GetField("msgbox_text", NONPUBLIC).GetValue(frm))
                                             frm.Close()
                                             Exit For
                                         End If
                                     Next
                                 End Sub
            tmr.Start()
            action()
        End Using
        Return strText
    End Function

    Friend ReadOnly Property Lines() As String()
        Get
            Return Output.ToString().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Console.SetOut(mtwrConsole)
        If Form IsNot Nothing Then
            Queue("mDirectX").StopPlayback()
            Queue("mDirectXMidi").StopPlayback()
            Form.Close()
            Form.Dispose()
        End If
    End Sub

End Class
