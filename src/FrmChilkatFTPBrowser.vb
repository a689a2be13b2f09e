''' <summary>
''' Lets a user connect to an FTP server through the shared ChilkatFTP object, browse its folders in
''' a tree, list the files of the chosen folder in a grid and download one file into a local folder.
''' CmdVerbinden_Click connects through FTPVerbinden, then rebuilds the tree and loads the root
''' through Knotenclick. Each node click lists that folder's subfolders and then calls Listfiles.
''' txtCurrentDir and txtCurrentFile hold the current selection, and CmdDownload_Click reads them to
''' build the server and local paths, so a folder must be loaded before a download can start.
''' Messages appear in lblMeldung, which Timer_Meldung hides again.
''' </summary>
Public Class FrmChilkatFTPBrowser
    Private Sub CmdShowPass_Click(sender As Object, e As EventArgs) Handles cmdShowPass.Click
        ' ChrW(0) means the text box shows its text unmasked, so each click switches between
        ' masked with "*" and plain text.
        If txtFTPPASSWORD.PasswordChar = ChrW(0) Then
            txtFTPPASSWORD.PasswordChar = "*"c
        Else
            txtFTPPASSWORD.PasswordChar = ChrW(0)
        End If
    End Sub
    Private Sub FrmChilkatFTPBrowser_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtCurrentDir.Text = "/"
        'Standard Download Pfad erstellen 
        If IsIde() Then
            txtDownloadfolder.Text = "C:\TEMP"
        Else
            txtDownloadfolder.Text = System.IO.Path.GetTempPath()
        End If
    End Sub
    Private Sub CmdVerbinden_Click(sender As Object, e As EventArgs) Handles cmdVerbinden.Click
        ' The button stays disabled while the connection runs, so a second click cannot start a
        ' parallel attempt. Both branches below enable it again.
        cmdVerbinden.Enabled = False
        txtCurrentDir.Text = ""
        txtCurrentFile.Text = ""
        DGVFTPFiles.DataSource = Nothing
        TVFTPFolder.Sort()
        cmdDownload.Enabled = False
        ' The SFTP option is only switched off here. The connection then goes ahead as plain FTP
        ' or FTPS, depending on ComboFTPSSL.
        If CHKFTPSSH.Checked Then
            MessageBox.Show("Eine SFTP Verbindung kann aktuell noch nicht geprüft werden.")
            CHKFTPSSH.Checked = False
        End If
        ' FTPVerbinden connects synchronously on the UI thread, so the wait cursor stays until the
        ' end of this handler.
        Cursor.Current = Cursors.WaitCursor
        If Not FTPVerbinden() Then
            '11.03.2020 Fehler in der Verbindung daher Meldung ausgeben
            lblMeldung.Visible = True
            ' The error label is hidden again after 10 seconds. Timer_Meldung_Tick only hides the
            ' label, and the timer is stopped only when the label is clicked.
            Timer_Meldung.Enabled = True
            Timer_Meldung.Interval = 10000
            Timer_Meldung.Start()
            cmdVerbinden.Enabled = True
            ToolStripStatusVerbunden.Text = "nicht verbunden!"
            ToolStripStatusAnzahl.Text = ""
        Else
            ToolStripStatusVerbunden.Text = "verbunden mit " & txtFTPHostname.Text
            ToolStripStatusAnzahl.Text = ""
            cmdDownload.Enabled = True
            TVFTPFolder.BeginUpdate()
            'Die Verzeichnisstruktur löschen um sie neu aufzubauen.
            TVFTPFolder.Nodes.Clear()
            TVFTPFolder.ShowPlusMinus = True
            TVFTPFolder.ShowLines = True
            TVFTPFolder.ShowRootLines = True
            TreeView_keys.Clear()
            'Die "ersten Unterverzeichnisse holen
            ChilKatFTP_GetSubDirsList("/")
            ' The single root node has the key "/" and the text "..". Knotenclick turns its
            ' FullPath ".." into "/..", and CmdDownload_Click treats that as the server root.
            TVFTPFolder.Nodes.Add("/", "..")
            TVFTPFolder.EndUpdate()
            TVFTPFolder.Enabled = True
            ' Selecting the root and running Knotenclick on it fills the first level of folders
            ' and the file grid right away, without a click by the user.
            If TVFTPFolder.Nodes.Count > 0 Then
                TVFTPFolder.SelectedNode = TVFTPFolder.Nodes(0)
                Knotenclick(TVFTPFolder.Nodes(0))
            End If
            cmdVerbinden.Enabled = True
        End If
        Cursor.Current = Cursors.Default
    End Sub
    Private Sub TVFTPFolder_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TVFTPFolder.NodeMouseClick
        Knotenclick(e.Node)
    End Sub
    Sub Knotenclick(Knoten As TreeNode)
        Dim directories As List(Of String)
        With Knoten
            If .FullPath = ".." Then
                txtCurrentDir.Text = "/.."
            Else
                ' The "/.." prefix that comes from the root node's text is removed, so a child of
                ' the root maps to a server path that starts at "/".
                txtCurrentDir.Text = Replace("/" & .FullPath.ToString, "/..", "")
            End If
            'Unterordner listen
            directories = ChilKatFTP_GetSubDirsList(txtCurrentDir.Text)
            'Nur Unterordner im Baum auswählen
            For Each item As String In directories
                ' Keys are full server paths, so clicking a node again adds only folders that are
                ' not yet present. Nodes are never removed here; only a reconnect clears the tree.
                If Not .Nodes.ContainsKey(txtCurrentDir.Text & "/" & item) Then
                    .Nodes.Add(txtCurrentDir.Text & "/" & item, item)
                    .Expand()
                End If
            Next
        End With
        TVFTPFolder.EndUpdate()
        TVFTPFolder.Refresh()
        'Jetzt könnte man die Dateien anzeigen lassen.
        Listfiles(txtCurrentDir.Text)
    End Sub
    ''' <summary>
    ''' Builds a new DataTable on every call with the columns name, size and date, and fills it only
    ''' with entries from ChilkatFTP_GetDirList that are not directories. The table then becomes the
    ''' grid's data source, which replaces the previous listing.
    ''' </summary>
    Public Sub Listfiles(Pfad As String)
        Dim DS As DataSet
        Dim RW As DataRow
        Dim col As DataColumn
        DS = New DataSet
        DS.Tables.Add("Dateien")
        'die Spalten erstellen
        col = New DataColumn
        col.DataType = System.Type.GetType("System.String")
        col.ColumnName = "Dateiname"
        col.ReadOnly = True
        col.Unique = False
        DS.Tables("Dateien").Columns.Add(col)

        col = New DataColumn
        col.DataType = System.Type.GetType("System.Int64")
        col.ColumnName = "Dateigröße"
        col.ReadOnly = True
        col.Unique = False
        DS.Tables("Dateien").Columns.Add(col)

        col = New DataColumn
        col.DataType = System.Type.GetType("System.DateTime")
        col.ColumnName = "Datum"
        col.ReadOnly = True
        col.Unique = False
        DS.Tables("Dateien").Columns.Add(col)

        'Jetzt die echten Dateidaten
        Dim FTPListe As List(Of Chilkat_FTPDatei_struktur)
        FTPListe = ChilkatFTP_GetDirList(Pfad)
        For Each Datei As Chilkat_FTPDatei_struktur In FTPListe
            If Datei.IsDirectory = False Then
                'Echte Datei, keine Ordner
                RW = DS.Tables("Dateien").NewRow
                RW("Dateiname") = Datei.Filename
                RW("Datum") = Datei.LastWriteTime
                RW("Dateigröße") = Datei.FileLength
                DS.Tables("Dateien").Rows.Add(RW)
            End If
        Next

        DGVFTPFiles.DataSource = DS.Tables("Dateien")
        ' The column settings are applied after DataSource is set, because the grid creates its
        ' columns from the table only at that point.
        DGVFTPFiles.Columns("Dateigröße").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        ' The date is shown in German day.month.year order with seconds, for example 05.03.2020
        ' 14:07:09.
        DGVFTPFiles.Columns("Datum").DefaultCellStyle.Format = "dd.MM.yyyy HH:mm:ss"
        DGVFTPFiles.Columns("Datum").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DGVFTPFiles.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        DGVFTPFiles.RowHeadersVisible = False
        ' The first file is preselected so that download works without clicking a row. A folder
        ' without files clears the choice.
        If DS.Tables("Dateien").Rows.Count > 0 Then txtCurrentFile.Text = DGVFTPFiles.Rows(0).Cells(0).Value.ToString Else txtCurrentFile.Text = ""
        ToolStripStatusAnzahl.Text = DS.Tables("Dateien").Rows.Count.ToString & " Dateien im Ordner"
    End Sub
    ''' <summary>
    ''' Returns True only when Connect succeeds. On failure it builds a readable message from
    ''' ConnectFailReason and LastErrorText, shows it in lblMeldung and writes it to Protokoll if
    ''' that object exists.
    ''' </summary>
    Private Function FTPVerbinden() As Boolean
        Try

            ' Any earlier connection is closed and released first. Errors are ignored so that a
            ' broken connection cannot block a new attempt.
            If Not IsNothing(ChilkatFTP) Then
                ChilkatFTP.Disconnect()
                ChilkatFTP.Dispose()
                ChilkatFTP = Nothing
            End If
        Catch ex As Exception

        End Try
        ' If Disconnect or Dispose threw, ChilkatFTP is still set, so it is not created again, and
        ' the old object simply gets the new settings below.
        If IsNothing(ChilkatFTP) Then
            ChilkatFTP_Unlock_and_initialize()
        End If

        ChilkatFTP.Hostname = txtFTPHostname.Text
        ChilkatFTP.Username = txtFTPUSERID.Text
        ChilkatFTP.Password = txtFTPPASSWORD.Text
        ChilkatFTP.Port = IntegerNotDBNull(txtFTPPort.Text, 21)
        ' An empty timeout field gives 30. For a filled field, the text is passed to
        ' IntegerNotDBNull with 0 as the second argument.
        If Not TxtFTPTimeOut.Text.Trim = "" Then
            ChilkatFTP.ConnectTimeout = IntegerNotDBNull(TxtFTPTimeOut.Text, 0)
        Else
            ChilkatFTP.ConnectTimeout = 30
        End If
        ChilkatFTP.IdleTimeoutMs = 30000

        If chkFTPPassiv.Checked Then
            ChilkatFTP.Passive = True
        Else
            ChilkatFTP.Passive = False
        End If
        ' The comparison ignores case, so "Implizit" also selects implicit TLS from the start of
        ' the connection. "auth ssl" selects an upgrade through AUTH TLS after connecting, and any
        ' other text leaves the connection unencrypted.
        Select Case ComboFTPSSL.Text.ToLower
            Case "implizit"
                'implizites ssl
                ChilkatFTP.Ssl = True
                ChilkatFTP.AuthTls = False
            Case "auth ssl"
                ChilkatFTP.Ssl = False
                ChilkatFTP.AuthTls = True
            Case Else
                ChilkatFTP.Ssl = False
                ChilkatFTP.AuthTls = False
        End Select
        Dim success As Boolean

        'Den Versuch zu verbinden starten
        Try
            ' An exception counts as a failed connect, so ConnectFailReason is read afterwards in
            ' both cases.
            success = ChilkatFTP.Connect
        Catch ex As Exception
            success = False
        End Try
        Dim Fehlergrund As Integer
        If Not success Then
            Fehlergrund = ChilkatFTP.ConnectFailReason
            Meldung = "Fehler beim Herstellen der FTP Verbindung: " & vbNewLine
            ' A code with no case here, for example 0, leaves only the heading line, and
            ' LastErrorText then carries the detail.
            Select Case Fehlergrund
                Case 1 'empty hostname
                    Meldung = Meldung & "empty hostname (kein Hostname angegeben)"
                Case 2
                    Meldung = Meldung & "DNS lookup failes (kann Hostname nicht ermitteln)"
                Case 3
                    Meldung = Meldung & "DNS timeout (Zeitüberschreitung beim DNS)"
                Case 4
                    Meldung = Meldung & "Aborted by application. (Abbruch)"
                Case 5
                    Meldung = Meldung & "Internal failure (interner Fehler)"
                Case 6
                    Meldung = Meldung & "Connect Timed Out (Zeitüberschreitung)"
                Case 7
                    Meldung = Meldung & "Connect Rejected (or failed for some other reason) - Verbindung abgelehnt Port prüfen!"
                Case 100
                    Meldung = Meldung & "Internal schannel error (internet SSL Fehler)"
                Case 101
                    Meldung = Meldung & "Failed to create credentials (Zugangsdaten beim SSL Zugang falsch)"
                Case 102
                    Meldung = Meldung & "Failed to send initial message to proxy. (Proxy Fehler)"
                Case 103
                    Meldung = Meldung & "Handshake failed. (Aushandlung fehlgeschlagen)"
                Case 104
                    Meldung = Meldung & "Failed to obtain remote certificate. (Konnte Zertifikat nicht erhalten)"
                Case 300
                    Meldung = Meldung & "asynch op in progress - Da läuft schon ein Vorgang..."
                Case 301
                    Meldung = Meldung & "Login failure (Benutzername oder Kennwort falsch)"
            End Select

            Meldung = Meldung & vbNewLine & vbNewLine 'Zeilenumsprünge
            ' When the log contains "Login:", only the part from that word onward is appended.
            ' InStr is 1-based, which matches what Mid expects.
            If ChilkatFTP.LastErrorText.Contains("Login:") Then
                Meldung = Meldung & Mid(ChilkatFTP.LastErrorText, InStr(ChilkatFTP.LastErrorText, "Login:"))
            Else
                Meldung = Meldung & ChilkatFTP.LastErrorText
            End If
            lblMeldung.Text = Meldung
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry(Meldung)
            End If
            TVFTPFolder.Enabled = False
            DGVFTPFiles.Enabled = True
            FTPVerbinden = False
        Else
            FTPVerbinden = True
            ' On success the old tree and grid contents are cleared, and the caller then rebuilds
            ' them starting from "/".
            txtCurrentDir.Text = "/"
            TVFTPFolder.Nodes.Clear()
            DGVFTPFiles.DataSource = Nothing
        End If
    End Function
    Private Sub CmdDownloadfolder_Click(sender As Object, e As EventArgs) Handles cmdDownloadfolder.Click
        Dim Downloadordner_suchen As New FolderBrowserDialog
        'Download Ordner Suche
        Cursor.Current = Cursors.WaitCursor
        Downloadordner_suchen.ShowNewFolderButton = True
        ' The preset path is set inside Try, so an invalid stored path does not prevent the dialog
        ' from opening.
        If Len(txtDownloadfolder.Text) > 0 Then
            Try
                Downloadordner_suchen.SelectedPath = txtDownloadfolder.Text
            Catch ex As Exception

            End Try
        End If
        Cursor.Current = Cursors.Default
        If Downloadordner_suchen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtDownloadfolder.Text = Downloadordner_suchen.SelectedPath
        End If
        Try
            Downloadordner_suchen.Dispose()
        Catch ex As Exception
            'nicht wichtig
        End Try

    End Sub
    Private Sub LblMeldung_Click(sender As Object, e As EventArgs) Handles lblMeldung.Click
        Timer_Meldung.Stop()
        lblMeldung.Visible = False
    End Sub
    Private Sub Timer_Meldung_Tick(sender As Object, e As EventArgs) Handles Timer_Meldung.Tick
        lblMeldung.Visible = False
    End Sub
    Private Sub TxtDownloadfolder_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles txtDownloadfolder.MouseDoubleClick
        Downloadordner_öffnen()
    End Sub
    ''' <summary>
    ''' Starts the folder path as a process so that it opens in a window. Any failure, such as a
    ''' missing folder, shows a message for 4 seconds.
    ''' </summary>
    Sub Downloadordner_öffnen()
        Dim StartInfo As New System.Diagnostics.ProcessStartInfo
        Try
            StartInfo.FileName = txtDownloadfolder.Text
            StartInfo.WindowStyle = ProcessWindowStyle.Normal
            System.Diagnostics.Process.Start(StartInfo)
        Catch ex As Exception
            Meldung = "Ordner konnte nicht geöffnet werden!"
            Showmeldung(Meldung, 4000)
        End Try
    End Sub
    Private Sub CmdDownload_Click(sender As Object, e As EventArgs) Handles cmdDownload.Click
        Dim ServerPfad As String
        Dim DownloadPfad As String
        ' The name comes from the first row preselected by Listfiles or from a click in the grid,
        ' so it is empty only when the folder has no files.
        If txtCurrentFile.Text.Trim = "" Then
            Meldung = "Keine Datei ausgewählt."
            Showmeldung(Meldung, 4000)
            Exit Sub
        End If
        ' "/.." stands for the root node. For example, "/pub" with "a.txt" gives "/pub/a.txt", but
        ' "/.." with "a.txt" gives "/a.txt".
        If txtCurrentDir.Text = "/.." Then
            ServerPfad = "/" & txtCurrentFile.Text
        Else
            ServerPfad = txtCurrentDir.Text & "/" & txtCurrentFile.Text
        End If
        ' The target folder is checked before the path checks below, so a missing folder gets its
        ' own message.
        If Not System.IO.Directory.Exists(txtDownloadfolder.Text) Then
            Meldung = "Das Zielverzeichnis:" & vbNewLine
            Meldung = Meldung & txtDownloadfolder.Text & vbNewLine
            Meldung = Meldung & "existiert nicht!"
            Showmeldung(Meldung, 4000)
            Exit Sub
        End If
        ' The separators are joined first, doubled separators are collapsed next, and forward
        ' slashes become backslashes last. For example, "C:\TEMP\" plus "a.txt" gives
        ' "C:\TEMP\\a.txt", which becomes "C:\TEMP\a.txt". A share path such as "\\server\share"
        ' gets its leading double backslash back.
        DownloadPfad = txtDownloadfolder.Text & "\" & txtCurrentFile.Text
        DownloadPfad = DownloadPfad.Replace("\\", "\")
        DownloadPfad = DownloadPfad.Replace("//", "/")
        DownloadPfad = DownloadPfad.Replace("/", "\")
        If txtDownloadfolder.Text.Replace("/", "\").StartsWith("\\") Then DownloadPfad = "\" & DownloadPfad

        Dim ZielImOrdner As Boolean
        Try
            ' The base path gets exactly one trailing separator (a backslash on Windows, "/" under
            ' Mono, as GetFullPath gives it) so that a sibling such as C:\TEMP2 does not count as
            ' inside C:\TEMP. A name like "..\x.txt" resolves to C:\x.txt, which fails the
            ' StartsWith test and is rejected. If GetFullPath throws on invalid characters, the
            ' download is rejected too.
            Dim BasisPfad As String = System.IO.Path.GetFullPath(txtDownloadfolder.Text).TrimEnd("\"c, "/"c) & System.IO.Path.DirectorySeparatorChar
            Dim ZielPfad As String = System.IO.Path.GetFullPath(DownloadPfad)
            ZielImOrdner = ZielPfad.StartsWith(BasisPfad, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            ZielImOrdner = False
        End Try
        If Not ZielImOrdner Then
            Meldung = "Ungültiger Dateiname:" & vbNewLine
            Meldung = Meldung & txtCurrentFile.Text
            Showmeldung(Meldung, 4000)
            Exit Sub
        End If

        ' When GetFile returns False the message shows LastErrorText and the folder is not opened.
        ' An exception from GetFile is ignored, and the folder is opened anyway.
        Try

            If Not ChilkatFTP.GetFile(ServerPfad, DownloadPfad) Then
                Meldung = "Fehler: " & vbNewLine
                Meldung = Meldung & ChilkatFTP.LastErrorText
                Showmeldung(Meldung, 4000)
                Exit Sub
            End If
        Catch ex As Exception

        End Try
        Downloadordner_öffnen()
    End Sub
    ''' <summary>
    ''' Shows a message and starts the timer with the given duration in milliseconds. The timer's
    ''' next tick hides the label.
    ''' </summary>
    Sub Showmeldung(ByVal Fehlermeldung As String, ByVal dauer As Integer)
        lblMeldung.Text = Fehlermeldung
        lblMeldung.Visible = True
        Timer_Meldung.Interval = dauer
        Timer_Meldung.Start()
    End Sub
    Private Sub DGVFTPFiles_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVFTPFiles.CellClick
        'Key Down der Datei im Text anzeigen
        Try
            ' A click on the header row passes RowIndex -1, so Rows(-1) throws, and the empty
            ' Catch leaves the current file unchanged. Cell 0 is the file name column.
            txtCurrentFile.Text = DGVFTPFiles.Rows(e.RowIndex).Cells(0).Value.ToString
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DGVFTPFiles_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVFTPFiles.CellDoubleClick
        'Die ausgewählte Datei runterladen
        Try
            txtCurrentFile.Text = DGVFTPFiles.Rows(e.RowIndex).Cells(0).Value.ToString
            ' PerformClick runs the same handler as the button, so the same file and path checks
            ' apply to a download started by a double-click.
            cmdDownload.PerformClick()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub CmdOpenFolder_Click(sender As Object, e As EventArgs) Handles cmdOpenFolder.Click
        Downloadordner_öffnen()
    End Sub
End Class
