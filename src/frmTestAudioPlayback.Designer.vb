<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTestAudioPlayback
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstDirectX = New System.Windows.Forms.ListBox
        Me.lstAudioPlay = New System.Windows.Forms.ListBox
        Me.lblDirectX = New System.Windows.Forms.Label
        Me.lblAudioPlay = New System.Windows.Forms.Label
        Me.cmdStopMidi = New System.Windows.Forms.Button
        Me.lstMidi = New System.Windows.Forms.ListBox
        Me.lblMidi = New System.Windows.Forms.Label
        Me.cboDirectXMethod = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'lstDirectX
        '
        Me.lstDirectX.FormattingEnabled = True
        Me.lstDirectX.Location = New System.Drawing.Point(24, 40)
        Me.lstDirectX.Name = "lstDirectX"
        Me.lstDirectX.Size = New System.Drawing.Size(200, 316)
        Me.lstDirectX.TabIndex = 0
        '
        'lstAudioPlay
        '
        Me.lstAudioPlay.FormattingEnabled = True
        Me.lstAudioPlay.Location = New System.Drawing.Point(232, 40)
        Me.lstAudioPlay.Name = "lstAudioPlay"
        Me.lstAudioPlay.Size = New System.Drawing.Size(200, 316)
        Me.lstAudioPlay.TabIndex = 2
        '
        'lblDirectX
        '
        Me.lblDirectX.AutoSize = True
        Me.lblDirectX.Location = New System.Drawing.Point(24, 16)
        Me.lblDirectX.Name = "lblDirectX"
        Me.lblDirectX.Size = New System.Drawing.Size(120, 13)
        Me.lblDirectX.TabIndex = 3
        Me.lblDirectX.Text = "A) Abspielen mit DirectX"
        '
        'lblAudioPlay
        '
        Me.lblAudioPlay.AutoSize = True
        Me.lblAudioPlay.Location = New System.Drawing.Point(232, 16)
        Me.lblAudioPlay.Name = "lblAudioPlay"
        Me.lblAudioPlay.Size = New System.Drawing.Size(135, 13)
        Me.lblAudioPlay.TabIndex = 4
        Me.lblAudioPlay.Text = "B) Abspielen mit Audio.Play"
        '
        'cmdStopMidi
        '
        Me.cmdStopMidi.Enabled = False
        Me.cmdStopMidi.Location = New System.Drawing.Point(440, 368)
        Me.cmdStopMidi.Name = "cmdStopMidi"
        Me.cmdStopMidi.Size = New System.Drawing.Size(200, 24)
        Me.cmdStopMidi.TabIndex = 6
        Me.cmdStopMidi.Text = "Hintergrundmusik beenden"
        Me.cmdStopMidi.UseVisualStyleBackColor = True
        '
        'lstMidi
        '
        Me.lstMidi.FormattingEnabled = True
        Me.lstMidi.Location = New System.Drawing.Point(440, 40)
        Me.lstMidi.Name = "lstMidi"
        Me.lstMidi.Size = New System.Drawing.Size(200, 316)
        Me.lstMidi.TabIndex = 7
        '
        'lblMidi
        '
        Me.lblMidi.AutoSize = True
        Me.lblMidi.Location = New System.Drawing.Point(440, 16)
        Me.lblMidi.Name = "lblMidi"
        Me.lblMidi.Size = New System.Drawing.Size(155, 13)
        Me.lblMidi.TabIndex = 8
        Me.lblMidi.Text = "Midi-Hintergrundmusik (DirectX)"
        '
        'cboDirectXMethod
        '
        Me.cboDirectXMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDirectXMethod.FormattingEnabled = True
        Me.cboDirectXMethod.Items.AddRange(New Object() {"Methode 1: normal", "Methode 2: Dauer abfragen", "Methode 3: AutoRun"})
        Me.cboDirectXMethod.Location = New System.Drawing.Point(24, 368)
        Me.cboDirectXMethod.Name = "cboDirectXMethod"
        Me.cboDirectXMethod.Size = New System.Drawing.Size(200, 21)
        Me.cboDirectXMethod.TabIndex = 9
        '
        'frmTestAudioPlayback
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(659, 414)
        Me.Controls.Add(Me.cboDirectXMethod)
        Me.Controls.Add(Me.lblMidi)
        Me.Controls.Add(Me.lstMidi)
        Me.Controls.Add(Me.cmdStopMidi)
        Me.Controls.Add(Me.lblAudioPlay)
        Me.Controls.Add(Me.lblDirectX)
        Me.Controls.Add(Me.lstAudioPlay)
        Me.Controls.Add(Me.lstDirectX)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmTestAudioPlayback"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Audio-Abspielen testen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstDirectX As System.Windows.Forms.ListBox
    Friend WithEvents lstAudioPlay As System.Windows.Forms.ListBox
    Friend WithEvents lblDirectX As System.Windows.Forms.Label
    Friend WithEvents lblAudioPlay As System.Windows.Forms.Label
    Friend WithEvents cmdStopMidi As System.Windows.Forms.Button
    Friend WithEvents lstMidi As System.Windows.Forms.ListBox
    Friend WithEvents lblMidi As System.Windows.Forms.Label
    Friend WithEvents cboDirectXMethod As System.Windows.Forms.ComboBox

End Class
