<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmChilkat
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PBFortschritt = New System.Windows.Forms.ProgressBar()
        Me.lblDateiFortschritt = New System.Windows.Forms.Label()
        Me.lblSpeed = New System.Windows.Forms.Label()
        Me.lblTimeLeft = New System.Windows.Forms.Label()
        Me.cmdAbbruch = New System.Windows.Forms.Button()
        Me.PicBoxUpload = New System.Windows.Forms.PictureBox()
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.PicBoxUpload, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PBFortschritt
        '
        Me.PBFortschritt.Location = New System.Drawing.Point(12, 12)
        Me.PBFortschritt.Name = "PBFortschritt"
        Me.PBFortschritt.Size = New System.Drawing.Size(276, 20)
        Me.PBFortschritt.TabIndex = 0
        '
        'lblDateiFortschritt
        '
        Me.lblDateiFortschritt.AutoSize = True
        Me.lblDateiFortschritt.Location = New System.Drawing.Point(12, 38)
        Me.lblDateiFortschritt.Name = "lblDateiFortschritt"
        Me.lblDateiFortschritt.TabIndex = 1
        '
        'lblSpeed
        '
        Me.lblSpeed.AutoSize = True
        Me.lblSpeed.Location = New System.Drawing.Point(200, 38)
        Me.lblSpeed.Name = "lblSpeed"
        Me.lblSpeed.TabIndex = 2
        '
        'lblTimeLeft
        '
        Me.lblTimeLeft.AutoSize = True
        Me.lblTimeLeft.Location = New System.Drawing.Point(12, 58)
        Me.lblTimeLeft.Name = "lblTimeLeft"
        Me.lblTimeLeft.TabIndex = 3
        '
        'cmdAbbruch
        '
        Me.cmdAbbruch.Location = New System.Drawing.Point(213, 55)
        Me.cmdAbbruch.Name = "cmdAbbruch"
        Me.cmdAbbruch.Size = New System.Drawing.Size(75, 20)
        Me.cmdAbbruch.TabIndex = 4
        Me.cmdAbbruch.Text = "Abbruch"
        Me.cmdAbbruch.UseVisualStyleBackColor = True
        '
        'PicBoxUpload
        '
        Me.PicBoxUpload.Location = New System.Drawing.Point(12, 85)
        Me.PicBoxUpload.Name = "PicBoxUpload"
        Me.PicBoxUpload.Size = New System.Drawing.Size(276, 120)
        Me.PicBoxUpload.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PicBoxUpload.TabIndex = 5
        Me.PicBoxUpload.TabStop = False
        '
        'ImageList: Images(0) ist das Bild für einen PDF Upload (leerer Platzhalter).
        '
        Me.ImageList.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList.Images.Add(New System.Drawing.Bitmap(32, 32))
        '
        'FrmChilkat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(300, 215)
        Me.ControlBox = False
        Me.Controls.Add(Me.PicBoxUpload)
        Me.Controls.Add(Me.cmdAbbruch)
        Me.Controls.Add(Me.lblTimeLeft)
        Me.Controls.Add(Me.lblSpeed)
        Me.Controls.Add(Me.lblDateiFortschritt)
        Me.Controls.Add(Me.PBFortschritt)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FrmChilkat"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Übertragung..."
        CType(Me.PicBoxUpload, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PBFortschritt As ProgressBar
    Friend WithEvents lblDateiFortschritt As Label
    Friend WithEvents lblSpeed As Label
    Friend WithEvents lblTimeLeft As Label
    Friend WithEvents cmdAbbruch As Button
    Friend WithEvents PicBoxUpload As PictureBox
    Friend WithEvents ImageList As ImageList
End Class
