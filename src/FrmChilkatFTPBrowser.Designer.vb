<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmChilkatFTPBrowser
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmChilkatFTPBrowser))
        Me.TVFTPFolder = New System.Windows.Forms.TreeView()
        Me.lblFTPHostname = New System.Windows.Forms.Label()
        Me.txtFTPHostname = New System.Windows.Forms.TextBox()
        Me.grpBoxZugangsdaten = New System.Windows.Forms.GroupBox()
        Me.CHKFTPSSH = New System.Windows.Forms.CheckBox()
        Me.LblFTPTimeOut = New System.Windows.Forms.Label()
        Me.TxtFTPTimeOut = New System.Windows.Forms.TextBox()
        Me.LblFTPSSL = New System.Windows.Forms.Label()
        Me.ComboFTPSSL = New System.Windows.Forms.ComboBox()
        Me.txtFTPPort = New System.Windows.Forms.TextBox()
        Me.lblFTPPort = New System.Windows.Forms.Label()
        Me.chkFTPPassiv = New System.Windows.Forms.CheckBox()
        Me.cmdShowPass = New System.Windows.Forms.Button()
        Me.lblFTPPASSWORD = New System.Windows.Forms.Label()
        Me.txtFTPPASSWORD = New System.Windows.Forms.TextBox()
        Me.lblFTPUSERID = New System.Windows.Forms.Label()
        Me.txtFTPUSERID = New System.Windows.Forms.TextBox()
        Me.lblCurrentDir = New System.Windows.Forms.Label()
        Me.txtCurrentDir = New System.Windows.Forms.TextBox()
        Me.cmdVerbinden = New System.Windows.Forms.Button()
        Me.DGVFTPFiles = New System.Windows.Forms.DataGridView()
        Me.txtCurrentFile = New System.Windows.Forms.TextBox()
        Me.lblCurrentFile = New System.Windows.Forms.Label()
        Me.lblMeldung = New System.Windows.Forms.Label()
        Me.lblDownloadfolder = New System.Windows.Forms.Label()
        Me.txtDownloadfolder = New System.Windows.Forms.TextBox()
        Me.cmdDownloadfolder = New System.Windows.Forms.Button()
        Me.cmdDownload = New System.Windows.Forms.Button()
        Me.Timer_Meldung = New System.Windows.Forms.Timer(Me.components)
        Me.cmdOpenFolder = New System.Windows.Forms.Button()
        Me.StatusLeiste = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusVerbunden = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusPipe1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusAnzahl = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpBoxZugangsdaten.SuspendLayout()
        CType(Me.DGVFTPFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusLeiste.SuspendLayout()
        Me.SuspendLayout()
        '
        'TVFTPFolder
        '
        Me.TVFTPFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TVFTPFolder.Location = New System.Drawing.Point(25, 171)
        Me.TVFTPFolder.Name = "TVFTPFolder"
        Me.TVFTPFolder.PathSeparator = "/"
        Me.TVFTPFolder.Size = New System.Drawing.Size(300, 351)
        Me.TVFTPFolder.TabIndex = 1
        '
        'lblFTPHostname
        '
        Me.lblFTPHostname.AutoSize = True
        Me.lblFTPHostname.Location = New System.Drawing.Point(10, 27)
        Me.lblFTPHostname.Name = "lblFTPHostname"
        Me.lblFTPHostname.Size = New System.Drawing.Size(55, 13)
        Me.lblFTPHostname.TabIndex = 2
        Me.lblFTPHostname.Text = "Hostname"
        '
        'txtFTPHostname
        '
        Me.txtFTPHostname.Location = New System.Drawing.Point(71, 24)
        Me.txtFTPHostname.Name = "txtFTPHostname"
        Me.txtFTPHostname.Size = New System.Drawing.Size(120, 20)
        Me.txtFTPHostname.TabIndex = 3
        '
        'grpBoxZugangsdaten
        '
        Me.grpBoxZugangsdaten.Controls.Add(Me.CHKFTPSSH)
        Me.grpBoxZugangsdaten.Controls.Add(Me.LblFTPTimeOut)
        Me.grpBoxZugangsdaten.Controls.Add(Me.TxtFTPTimeOut)
        Me.grpBoxZugangsdaten.Controls.Add(Me.LblFTPSSL)
        Me.grpBoxZugangsdaten.Controls.Add(Me.ComboFTPSSL)
        Me.grpBoxZugangsdaten.Controls.Add(Me.txtFTPPort)
        Me.grpBoxZugangsdaten.Controls.Add(Me.lblFTPPort)
        Me.grpBoxZugangsdaten.Controls.Add(Me.chkFTPPassiv)
        Me.grpBoxZugangsdaten.Controls.Add(Me.cmdShowPass)
        Me.grpBoxZugangsdaten.Controls.Add(Me.lblFTPPASSWORD)
        Me.grpBoxZugangsdaten.Controls.Add(Me.txtFTPPASSWORD)
        Me.grpBoxZugangsdaten.Controls.Add(Me.lblFTPUSERID)
        Me.grpBoxZugangsdaten.Controls.Add(Me.txtFTPUSERID)
        Me.grpBoxZugangsdaten.Controls.Add(Me.lblFTPHostname)
        Me.grpBoxZugangsdaten.Controls.Add(Me.txtFTPHostname)
        Me.grpBoxZugangsdaten.Location = New System.Drawing.Point(12, 12)
        Me.grpBoxZugangsdaten.Name = "grpBoxZugangsdaten"
        Me.grpBoxZugangsdaten.Size = New System.Drawing.Size(601, 82)
        Me.grpBoxZugangsdaten.TabIndex = 4
        Me.grpBoxZugangsdaten.TabStop = False
        Me.grpBoxZugangsdaten.Text = "Zugangsdaten"
        '
        'CHKFTPSSH
        '
        Me.CHKFTPSSH.AutoSize = True
        Me.CHKFTPSSH.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CHKFTPSSH.Location = New System.Drawing.Point(354, 56)
        Me.CHKFTPSSH.Name = "CHKFTPSSH"
        Me.CHKFTPSSH.Size = New System.Drawing.Size(53, 17)
        Me.CHKFTPSSH.TabIndex = 16
        Me.CHKFTPSSH.Text = "SFTP"
        Me.CHKFTPSSH.UseVisualStyleBackColor = True
        '
        'LblFTPTimeOut
        '
        Me.LblFTPTimeOut.AutoSize = True
        Me.LblFTPTimeOut.Location = New System.Drawing.Point(202, 55)
        Me.LblFTPTimeOut.Name = "LblFTPTimeOut"
        Me.LblFTPTimeOut.Size = New System.Drawing.Size(47, 13)
        Me.LblFTPTimeOut.TabIndex = 14
        Me.LblFTPTimeOut.Text = "TimeOut"
        '
        'TxtFTPTimeOut
        '
        Me.TxtFTPTimeOut.Location = New System.Drawing.Point(257, 53)
        Me.TxtFTPTimeOut.Name = "TxtFTPTimeOut"
        Me.TxtFTPTimeOut.Size = New System.Drawing.Size(75, 20)
        Me.TxtFTPTimeOut.TabIndex = 15
        '
        'LblFTPSSL
        '
        Me.LblFTPSSL.AutoSize = True
        Me.LblFTPSSL.Location = New System.Drawing.Point(10, 56)
        Me.LblFTPSSL.Name = "LblFTPSSL"
        Me.LblFTPSSL.Size = New System.Drawing.Size(27, 13)
        Me.LblFTPSSL.TabIndex = 13
        Me.LblFTPSSL.Text = "SSL"
        '
        'ComboFTPSSL
        '
        Me.ComboFTPSSL.FormattingEnabled = True
        Me.ComboFTPSSL.Items.AddRange(New Object() {"ohne", "implizit", "auth ssl"})
        Me.ComboFTPSSL.Location = New System.Drawing.Point(71, 53)
        Me.ComboFTPSSL.Name = "ComboFTPSSL"
        Me.ComboFTPSSL.Size = New System.Drawing.Size(120, 21)
        Me.ComboFTPSSL.TabIndex = 12
        '
        'txtFTPPort
        '
        Me.txtFTPPort.Location = New System.Drawing.Point(563, 23)
        Me.txtFTPPort.Name = "txtFTPPort"
        Me.txtFTPPort.Size = New System.Drawing.Size(22, 20)
        Me.txtFTPPort.TabIndex = 11
        '
        'lblFTPPort
        '
        Me.lblFTPPort.AutoSize = True
        Me.lblFTPPort.Location = New System.Drawing.Point(559, 8)
        Me.lblFTPPort.Name = "lblFTPPort"
        Me.lblFTPPort.Size = New System.Drawing.Size(26, 13)
        Me.lblFTPPort.TabIndex = 10
        Me.lblFTPPort.Text = "Port"
        '
        'chkFTPPassiv
        '
        Me.chkFTPPassiv.AutoSize = True
        Me.chkFTPPassiv.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkFTPPassiv.Location = New System.Drawing.Point(501, 24)
        Me.chkFTPPassiv.Name = "chkFTPPassiv"
        Me.chkFTPPassiv.Size = New System.Drawing.Size(56, 17)
        Me.chkFTPPassiv.TabIndex = 9
        Me.chkFTPPassiv.Text = "passiv"
        Me.chkFTPPassiv.UseVisualStyleBackColor = True
        '
        'cmdShowPass
        '
        Me.cmdShowPass.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdShowPass.Location = New System.Drawing.Point(475, 22)
        Me.cmdShowPass.Name = "cmdShowPass"
        Me.cmdShowPass.Size = New System.Drawing.Size(20, 20)
        Me.cmdShowPass.TabIndex = 8
        Me.cmdShowPass.Text = "*"
        Me.cmdShowPass.UseVisualStyleBackColor = False
        '
        'lblFTPPASSWORD
        '
        Me.lblFTPPASSWORD.AutoSize = True
        Me.lblFTPPASSWORD.Location = New System.Drawing.Point(338, 27)
        Me.lblFTPPASSWORD.Name = "lblFTPPASSWORD"
        Me.lblFTPPASSWORD.Size = New System.Drawing.Size(50, 13)
        Me.lblFTPPASSWORD.TabIndex = 6
        Me.lblFTPPASSWORD.Text = "Passwort"
        '
        'txtFTPPASSWORD
        '
        Me.txtFTPPASSWORD.Location = New System.Drawing.Point(394, 23)
        Me.txtFTPPASSWORD.Name = "txtFTPPASSWORD"
        Me.txtFTPPASSWORD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtFTPPASSWORD.Size = New System.Drawing.Size(75, 20)
        Me.txtFTPPASSWORD.TabIndex = 7
        '
        'lblFTPUSERID
        '
        Me.lblFTPUSERID.AutoSize = True
        Me.lblFTPUSERID.Location = New System.Drawing.Point(202, 26)
        Me.lblFTPUSERID.Name = "lblFTPUSERID"
        Me.lblFTPUSERID.Size = New System.Drawing.Size(49, 13)
        Me.lblFTPUSERID.TabIndex = 4
        Me.lblFTPUSERID.Text = "Benutzer"
        '
        'txtFTPUSERID
        '
        Me.txtFTPUSERID.Location = New System.Drawing.Point(257, 24)
        Me.txtFTPUSERID.Name = "txtFTPUSERID"
        Me.txtFTPUSERID.Size = New System.Drawing.Size(75, 20)
        Me.txtFTPUSERID.TabIndex = 5
        '
        'lblCurrentDir
        '
        Me.lblCurrentDir.AutoSize = True
        Me.lblCurrentDir.Location = New System.Drawing.Point(21, 129)
        Me.lblCurrentDir.Name = "lblCurrentDir"
        Me.lblCurrentDir.Size = New System.Drawing.Size(106, 13)
        Me.lblCurrentDir.TabIndex = 5
        Me.lblCurrentDir.Text = "aktuelles Verzeichnis"
        '
        'txtCurrentDir
        '
        Me.txtCurrentDir.Location = New System.Drawing.Point(24, 145)
        Me.txtCurrentDir.Name = "txtCurrentDir"
        Me.txtCurrentDir.Size = New System.Drawing.Size(390, 20)
        Me.txtCurrentDir.TabIndex = 6
        '
        'cmdVerbinden
        '
        Me.cmdVerbinden.Location = New System.Drawing.Point(11, 100)
        Me.cmdVerbinden.Name = "cmdVerbinden"
        Me.cmdVerbinden.Size = New System.Drawing.Size(82, 20)
        Me.cmdVerbinden.TabIndex = 9
        Me.cmdVerbinden.Text = "verbinden"
        Me.cmdVerbinden.UseVisualStyleBackColor = True
        '
        'DGVFTPFiles
        '
        Me.DGVFTPFiles.AllowUserToAddRows = False
        Me.DGVFTPFiles.AllowUserToDeleteRows = False
        Me.DGVFTPFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGVFTPFiles.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.DGVFTPFiles.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.DGVFTPFiles.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVFTPFiles.Location = New System.Drawing.Point(331, 171)
        Me.DGVFTPFiles.MultiSelect = False
        Me.DGVFTPFiles.Name = "DGVFTPFiles"
        Me.DGVFTPFiles.ReadOnly = True
        Me.DGVFTPFiles.RowTemplate.ReadOnly = True
        Me.DGVFTPFiles.Size = New System.Drawing.Size(282, 351)
        Me.DGVFTPFiles.TabIndex = 10
        '
        'txtCurrentFile
        '
        Me.txtCurrentFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCurrentFile.Location = New System.Drawing.Point(438, 145)
        Me.txtCurrentFile.Name = "txtCurrentFile"
        Me.txtCurrentFile.Size = New System.Drawing.Size(174, 20)
        Me.txtCurrentFile.TabIndex = 11
        '
        'lblCurrentFile
        '
        Me.lblCurrentFile.AutoSize = True
        Me.lblCurrentFile.Location = New System.Drawing.Point(420, 148)
        Me.lblCurrentFile.Name = "lblCurrentFile"
        Me.lblCurrentFile.Size = New System.Drawing.Size(12, 13)
        Me.lblCurrentFile.TabIndex = 12
        Me.lblCurrentFile.Text = "/"
        '
        'lblMeldung
        '
        Me.lblMeldung.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMeldung.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMeldung.Location = New System.Drawing.Point(46, 183)
        Me.lblMeldung.Name = "lblMeldung"
        Me.lblMeldung.Size = New System.Drawing.Size(551, 326)
        Me.lblMeldung.TabIndex = 13
        Me.lblMeldung.Text = "Meldung"
        Me.lblMeldung.Visible = False
        '
        'lblDownloadfolder
        '
        Me.lblDownloadfolder.AutoSize = True
        Me.lblDownloadfolder.Location = New System.Drawing.Point(106, 104)
        Me.lblDownloadfolder.Name = "lblDownloadfolder"
        Me.lblDownloadfolder.Size = New System.Drawing.Size(82, 13)
        Me.lblDownloadfolder.TabIndex = 14
        Me.lblDownloadfolder.Text = "Download nach"
        '
        'txtDownloadfolder
        '
        Me.txtDownloadfolder.Location = New System.Drawing.Point(194, 100)
        Me.txtDownloadfolder.Name = "txtDownloadfolder"
        Me.txtDownloadfolder.Size = New System.Drawing.Size(276, 20)
        Me.txtDownloadfolder.TabIndex = 15
        '
        'cmdDownloadfolder
        '
        Me.cmdDownloadfolder.Location = New System.Drawing.Point(476, 99)
        Me.cmdDownloadfolder.Name = "cmdDownloadfolder"
        Me.cmdDownloadfolder.Size = New System.Drawing.Size(20, 20)
        Me.cmdDownloadfolder.TabIndex = 16
        Me.cmdDownloadfolder.Text = "-"
        Me.cmdDownloadfolder.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolTip.SetToolTip(Me.cmdDownloadfolder, "Downloadordner auswählen")
        Me.cmdDownloadfolder.UseVisualStyleBackColor = True
        '
        'cmdDownload
        '
        Me.cmdDownload.Enabled = False
        Me.cmdDownload.Location = New System.Drawing.Point(528, 100)
        Me.cmdDownload.Name = "cmdDownload"
        Me.cmdDownload.Size = New System.Drawing.Size(84, 20)
        Me.cmdDownload.TabIndex = 17
        Me.cmdDownload.Text = "download"
        Me.ToolTip.SetToolTip(Me.cmdDownload, "Datei laden")
        Me.cmdDownload.UseVisualStyleBackColor = True
        '
        'Timer_Meldung
        '
        Me.Timer_Meldung.Interval = 10000
        '
        'cmdOpenFolder
        '
        Me.cmdOpenFolder.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdOpenFolder.Location = New System.Drawing.Point(502, 99)
        Me.cmdOpenFolder.Name = "cmdOpenFolder"
        Me.cmdOpenFolder.Size = New System.Drawing.Size(20, 20)
        Me.cmdOpenFolder.TabIndex = 18
        Me.cmdOpenFolder.Text = "O"
        Me.ToolTip.SetToolTip(Me.cmdOpenFolder, "Downloadordner öffnen")
        Me.cmdOpenFolder.UseVisualStyleBackColor = False
        '
        'StatusLeiste
        '
        Me.StatusLeiste.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusVerbunden, Me.ToolStripStatusPipe1, Me.ToolStripStatusAnzahl})
        Me.StatusLeiste.Location = New System.Drawing.Point(0, 532)
        Me.StatusLeiste.Name = "StatusLeiste"
        Me.StatusLeiste.Size = New System.Drawing.Size(642, 22)
        Me.StatusLeiste.TabIndex = 19
        '
        'ToolStripStatusVerbunden
        '
        Me.ToolStripStatusVerbunden.Name = "ToolStripStatusVerbunden"
        Me.ToolStripStatusVerbunden.Size = New System.Drawing.Size(97, 17)
        Me.ToolStripStatusVerbunden.Text = "nicht verbunden!"
        '
        'ToolStripStatusPipe1
        '
        Me.ToolStripStatusPipe1.Name = "ToolStripStatusPipe1"
        Me.ToolStripStatusPipe1.Size = New System.Drawing.Size(10, 17)
        Me.ToolStripStatusPipe1.Text = "|"
        '
        'ToolStripStatusAnzahl
        '
        Me.ToolStripStatusAnzahl.Name = "ToolStripStatusAnzahl"
        Me.ToolStripStatusAnzahl.Size = New System.Drawing.Size(0, 17)
        '
        'FrmChilkatFTPBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(642, 554)
        Me.Controls.Add(Me.StatusLeiste)
        Me.Controls.Add(Me.cmdOpenFolder)
        Me.Controls.Add(Me.cmdDownload)
        Me.Controls.Add(Me.cmdDownloadfolder)
        Me.Controls.Add(Me.txtDownloadfolder)
        Me.Controls.Add(Me.lblDownloadfolder)
        Me.Controls.Add(Me.lblMeldung)
        Me.Controls.Add(Me.lblCurrentFile)
        Me.Controls.Add(Me.txtCurrentFile)
        Me.Controls.Add(Me.DGVFTPFiles)
        Me.Controls.Add(Me.cmdVerbinden)
        Me.Controls.Add(Me.txtCurrentDir)
        Me.Controls.Add(Me.lblCurrentDir)
        Me.Controls.Add(Me.grpBoxZugangsdaten)
        Me.Controls.Add(Me.TVFTPFolder)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(650, 350)
        Me.Name = "FrmChilkatFTPBrowser"
        Me.Text = "FTP Browser"
        Me.grpBoxZugangsdaten.ResumeLayout(False)
        Me.grpBoxZugangsdaten.PerformLayout()
        CType(Me.DGVFTPFiles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusLeiste.ResumeLayout(False)
        Me.StatusLeiste.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TVFTPFolder As TreeView
    Friend WithEvents lblFTPHostname As Label
    Friend WithEvents txtFTPHostname As TextBox
    Friend WithEvents grpBoxZugangsdaten As GroupBox
    Friend WithEvents cmdShowPass As Button
    Friend WithEvents lblFTPPASSWORD As Label
    Friend WithEvents txtFTPPASSWORD As TextBox
    Friend WithEvents lblFTPUSERID As Label
    Friend WithEvents txtFTPUSERID As TextBox
    Friend WithEvents lblCurrentDir As Label
    Friend WithEvents txtCurrentDir As TextBox
    Friend WithEvents txtFTPPort As TextBox
    Friend WithEvents lblFTPPort As Label
    Friend WithEvents chkFTPPassiv As CheckBox
    Friend WithEvents cmdVerbinden As Button
    Friend WithEvents DGVFTPFiles As DataGridView
    Friend WithEvents txtCurrentFile As TextBox
    Friend WithEvents lblCurrentFile As Label
    Friend WithEvents lblMeldung As Label
    Friend WithEvents lblDownloadfolder As Label
    Friend WithEvents txtDownloadfolder As TextBox
    Friend WithEvents cmdDownloadfolder As Button
    Friend WithEvents cmdDownload As Button
    Friend WithEvents Timer_Meldung As Timer
    Friend WithEvents cmdOpenFolder As Button
    Friend WithEvents StatusLeiste As StatusStrip
    Friend WithEvents ToolStripStatusVerbunden As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusPipe1 As ToolStripStatusLabel
    Friend WithEvents ToolStripStatusAnzahl As ToolStripStatusLabel
    Friend WithEvents ToolTip As ToolTip
    Friend WithEvents ComboFTPSSL As ComboBox
    Friend WithEvents LblFTPSSL As Label
    Friend WithEvents CHKFTPSSH As CheckBox
    Friend WithEvents LblFTPTimeOut As Label
    Friend WithEvents TxtFTPTimeOut As TextBox
End Class
