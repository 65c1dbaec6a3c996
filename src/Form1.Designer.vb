Partial Class Form1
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.prevEnabled = New System.Windows.Forms.CheckBox
        Me.nextEnabled = New System.Windows.Forms.CheckBox
        Me.stretchButton = New System.Windows.Forms.Button
        Me.loveOn = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.playerPanel = New PlayerPanel
        Me.ratingOn = New System.Windows.Forms.CheckBox
        Me.spectrumOn = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.reloadButton = New System.Windows.Forms.Button
        Me.compileButton = New System.Windows.Forms.Button
        Me.progressButtonOn = New System.Windows.Forms.CheckBox
        Me.bufferOn = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'prevEnabled
        '
        Me.prevEnabled.AutoSize = True
        Me.prevEnabled.Checked = True
        Me.prevEnabled.CheckState = System.Windows.Forms.CheckState.Checked
        Me.prevEnabled.Location = New System.Drawing.Point(46, 4)
        Me.prevEnabled.Name = "prevEnabled"
        Me.prevEnabled.Size = New System.Drawing.Size(67, 17)
        Me.prevEnabled.TabIndex = 2
        Me.prevEnabled.Text = "Previous"
        Me.prevEnabled.UseVisualStyleBackColor = True
        '
        'nextEnabled
        '
        Me.nextEnabled.AutoSize = True
        Me.nextEnabled.Checked = True
        Me.nextEnabled.CheckState = System.Windows.Forms.CheckState.Checked
        Me.nextEnabled.Location = New System.Drawing.Point(115, 4)
        Me.nextEnabled.Name = "nextEnabled"
        Me.nextEnabled.Size = New System.Drawing.Size(48, 17)
        Me.nextEnabled.TabIndex = 3
        Me.nextEnabled.Text = "Next"
        Me.nextEnabled.UseVisualStyleBackColor = True
        '
        'stretchButton
        '
        Me.stretchButton.Location = New System.Drawing.Point(548, 0)
        Me.stretchButton.Name = "stretchButton"
        Me.stretchButton.Size = New System.Drawing.Size(75, 23)
        Me.stretchButton.TabIndex = 7
        Me.stretchButton.Text = "Stretch"
        Me.stretchButton.UseVisualStyleBackColor = True
        '
        'loveOn
        '
        Me.loveOn.AutoSize = True
        Me.loveOn.Checked = True
        Me.loveOn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.loveOn.Location = New System.Drawing.Point(294, 4)
        Me.loveOn.Name = "loveOn"
        Me.loveOn.Size = New System.Drawing.Size(50, 17)
        Me.loveOn.TabIndex = 13
        Me.loveOn.Text = "Love"
        Me.loveOn.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(179, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "show:"
        '
        'playerPanel
        '
        Me.playerPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.playerPanel.Location = New System.Drawing.Point(0, 105)
        Me.playerPanel.Name = "playerPanel"
        Me.playerPanel.Size = New System.Drawing.Size(992, 1)
        Me.playerPanel.TabIndex = 0
        '
        'ratingOn
        '
        Me.ratingOn.AutoSize = True
        Me.ratingOn.Checked = True
        Me.ratingOn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ratingOn.Location = New System.Drawing.Point(351, 4)
        Me.ratingOn.Name = "ratingOn"
        Me.ratingOn.Size = New System.Drawing.Size(57, 17)
        Me.ratingOn.TabIndex = 15
        Me.ratingOn.Text = "Rating"
        Me.ratingOn.UseVisualStyleBackColor = True
        '
        'spectrumOn
        '
        Me.spectrumOn.AutoSize = True
        Me.spectrumOn.Checked = True
        Me.spectrumOn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.spectrumOn.Location = New System.Drawing.Point(220, 4)
        Me.spectrumOn.Name = "spectrumOn"
        Me.spectrumOn.Size = New System.Drawing.Size(71, 17)
        Me.spectrumOn.TabIndex = 16
        Me.spectrumOn.Text = "Spectrum"
        Me.spectrumOn.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(0, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(42, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "enable:"
        '
        'reloadButton
        '
        Me.reloadButton.Location = New System.Drawing.Point(804, 0)
        Me.reloadButton.Name = "reloadButton"
        Me.reloadButton.Size = New System.Drawing.Size(75, 23)
        Me.reloadButton.TabIndex = 18
        Me.reloadButton.Text = "Reload"
        Me.reloadButton.UseVisualStyleBackColor = True
        '
        'compileButton
        '
        Me.compileButton.Location = New System.Drawing.Point(888, 0)
        Me.compileButton.Name = "compileButton"
        Me.compileButton.Size = New System.Drawing.Size(75, 23)
        Me.compileButton.TabIndex = 19
        Me.compileButton.Text = "Save"
        Me.compileButton.UseVisualStyleBackColor = True
        '
        'progressButtonOn
        '
        Me.progressButtonOn.AutoSize = True
        Me.progressButtonOn.Checked = True
        Me.progressButtonOn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.progressButtonOn.Location = New System.Drawing.Point(414, 4)
        Me.progressButtonOn.Name = "progressButtonOn"
        Me.progressButtonOn.Size = New System.Drawing.Size(57, 17)
        Me.progressButtonOn.TabIndex = 20
        Me.progressButtonOn.Text = "Button"
        Me.progressButtonOn.UseVisualStyleBackColor = True
        '
        'bufferOn
        '
        Me.bufferOn.AutoSize = True
        Me.bufferOn.Location = New System.Drawing.Point(477, 4)
        Me.bufferOn.Name = "bufferOn"
        Me.bufferOn.Size = New System.Drawing.Size(54, 17)
        Me.bufferOn.TabIndex = 21
        Me.bufferOn.Text = "Buffer"
        Me.bufferOn.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(992, 106)
        Me.Controls.Add(Me.bufferOn)
        Me.Controls.Add(Me.progressButtonOn)
        Me.Controls.Add(Me.compileButton)
        Me.Controls.Add(Me.reloadButton)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.spectrumOn)
        Me.Controls.Add(Me.ratingOn)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.loveOn)
        Me.Controls.Add(Me.stretchButton)
        Me.Controls.Add(Me.nextEnabled)
        Me.Controls.Add(Me.prevEnabled)
        Me.Controls.Add(Me.playerPanel)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents playerPanel As PlayerPanel
    Friend WithEvents prevEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents nextEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents stretchButton As System.Windows.Forms.Button
    Friend WithEvents loveOn As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ratingOn As System.Windows.Forms.CheckBox
    Friend WithEvents spectrumOn As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents reloadButton As System.Windows.Forms.Button
    Friend WithEvents compileButton As System.Windows.Forms.Button
    Friend WithEvents progressButtonOn As System.Windows.Forms.CheckBox
    Friend WithEvents bufferOn As System.Windows.Forms.CheckBox

End Class
