' The window FrmChilkatFTPBrowser against the local FTP server.
Public Class FormularTests
    Implements IDisposable

    ''' <summary>
    ''' The test framework makes a new instance for each test and disposes it afterwards, so every
    ''' test starts with a fresh, unconnected window.
    ''' </summary>
    Private ReadOnly Fenster As New FrmChilkatFTPBrowser

    Public Sub New()
        ' Show raises the form's Load event, so whatever Load sets up is in place before the first
        ' assert of a test.
        Fenster.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Fenster.Close()
        Fenster.Dispose()
    End Sub

    ''' <summary>
    ''' Fills every connection field and clicks Connect. The timeout field is set to 5 seconds, and
    ''' Passwort stays Kennwort unless a test passes a wrong one.
    ''' </summary>
    Private Sub Verbinden(Port As Integer, SSL As String, Passiv As Boolean, Optional Passwort As String = Kennwort)
        Fenster.txtFTPHostname.Text = Host
        Fenster.txtFTPUSERID.Text = Benutzer
        Fenster.txtFTPPASSWORD.Text = Passwort
        Fenster.txtFTPPort.Text = Port.ToString
        Fenster.TxtFTPTimeOut.Text = "5"
        Fenster.ComboFTPSSL.Text = SSL
        Fenster.chkFTPPassiv.Checked = Passiv
        Fenster.cmdVerbinden.PerformClick()
    End Sub

    <Fact>
    Sub Start_zeigt_Fenster_mit_Symbol_und_Ordnern()
        ' Checks the window as it stands straight after Show, with no connection yet: the root "/"
        ' as current folder and the temp folder as download target.
        Assert.Equal("FTP Browser", Fenster.Text)
        Assert.NotNull(Fenster.Icon)
        Assert.Equal(16, Fenster.Icon.Width)
        Assert.Equal("/", Fenster.txtCurrentDir.Text)
        Assert.Equal(Path.GetTempPath(), Fenster.txtDownloadfolder.Text)
    End Sub

    ''' <summary>
    ''' Each row is one run on its own port: plain FTP in passive mode, plain FTP in active mode,
    ''' implicit TLS, and explicit AUTH TLS in active mode.
    ''' </summary>
    <Theory>
    <InlineData(PortOhne, "ohne", True)>
    <InlineData(PortOhne, "ohne", False)>
    <InlineData(PortImplizit, "implizit", True)>
    <InlineData(PortAuthTls, "auth ssl", False)>
    Sub Verbinden_zeigt_Baum_und_Dateien(Port As Integer, SSL As String, Passiv As Boolean)
        Verbinden(Port, SSL, Passiv)
        Assert.Equal("verbunden mit 127.0.0.1", Fenster.ToolStripStatusVerbunden.Text)
        ' The first tree node stands for the root and shows "..". Its children are the top-level
        ' folders, sorted here so that the listing order does not matter.
        Dim Wurzel As TreeNode = Fenster.TVFTPFolder.Nodes(0)
        Assert.Equal("..", Wurzel.Text)
        Assert.Equal({"bilder", "dokumente"}, Wurzel.Nodes.Cast(Of TreeNode).Select(Function(k) k.Text).OrderBy(Function(t) t).ToArray())
        ' Rows are keyed by the name in column 0. Column 1 holds the size and column 2 the
        ' modification time.
        Dim Zeilen = Fenster.DGVFTPFiles.Rows.Cast(Of DataGridViewRow).ToDictionary(Function(z) CStr(z.Cells(0).Value))
        Assert.Equal(10240, CInt(Zeilen("daten.bin").Cells(1).Value))
        ' The times are compared only to the minute, with the server file's write time taken in
        ' UTC.
        Assert.Equal(New FileInfo(Path.Combine(Serverordner, "liesmich.txt")).LastWriteTimeUtc.ToString("yyyyMMddHHmm"),
                     CDate(Zeilen("liesmich.txt").Cells(2).Value).ToString("yyyyMMddHHmm"))
        Assert.Equal(Zeilen.Count & " Dateien im Ordner", Fenster.ToolStripStatusAnzahl.Text)
        ' After a listing, the name in the first row becomes the current file.
        Assert.Equal(CStr(Fenster.DGVFTPFiles.Rows(0).Cells(0).Value), Fenster.txtCurrentFile.Text)
        Assert.True(Fenster.cmdDownload.Enabled)
    End Sub

    <Fact>
    Sub Kennwort_zeigen_und_verbergen()
        Assert.Equal("*"c, Fenster.txtFTPPASSWORD.PasswordChar)
        Fenster.cmdShowPass.PerformClick()
        ' ChrW(0) as PasswordChar shows the text in the clear. The second click brings the
        ' asterisk mask back.
        Assert.Equal(ChrW(0), Fenster.txtFTPPASSWORD.PasswordChar)
        Fenster.cmdShowPass.PerformClick()
        Assert.Equal("*"c, Fenster.txtFTPPASSWORD.PasswordChar)
    End Sub

    ''' <summary>
    ''' The rows are: an empty hostname, a port with no server on it, an empty port field, and a
    ''' wrong password. Only the wrong password expects the server reply to start with "Login:".
    ''' </summary>
    <Theory>
    <InlineData("", "2121", Kennwort, "empty hostname", "")>
    <InlineData(Host, "2999", Kennwort, "Verbindung abgelehnt", "")>
    <InlineData(Host, "", Kennwort, "Verbindung abgelehnt", "")>
    <InlineData(Host, "2121", "falsch", "Benutzername oder Kennwort falsch", "Login:")>
    Sub Fehlgeschlagene_Verbindung_zeigt_Grund(Hostname As String, Port As String, Passwort As String, Grund As String, Fehlertext As String)
        ' This first attempt uses the row's password. The fields are then overwritten and Connect
        ' is clicked again, so the asserts below see the second attempt.
        Verbinden(PortOhne, "ohne", True, Passwort)
        Fenster.txtFTPHostname.Text = Hostname
        Fenster.txtFTPPort.Text = Port
        ' With the timeout field empty, ChilkatFTP.ConnectTimeout is expected to be 30 seconds.
        Fenster.TxtFTPTimeOut.Text = ""
        Fenster.cmdVerbinden.PerformClick()
        Assert.Equal(30, ChilkatFTP.ConnectTimeout)
        Assert.True(Fenster.lblMeldung.Visible)
        Assert.StartsWith("Fehler beim Herstellen der FTP Verbindung", Fenster.lblMeldung.Text)
        Assert.Contains(Grund, Fenster.lblMeldung.Text)
        ' The reason text follows one blank line. An empty Fehlertext makes this check require
        ' only that blank line.
        Assert.Contains(vbNewLine & vbNewLine & Fehlertext, Fenster.lblMeldung.Text)
        Assert.Equal("nicht verbunden!", Fenster.ToolStripStatusVerbunden.Text)
        Assert.True(Fenster.cmdVerbinden.Enabled)
        Assert.False(Fenster.cmdDownload.Enabled)
        ' Connection errors stay on screen for 10000 ms. The download errors below stay for 4000
        ' ms.
        Assert.Equal(10000, Fenster.Timer_Meldung.Interval)
        ' Clicking the message hides it before the timer runs out.
        Ereignis(Fenster.lblMeldung, "OnClick", EventArgs.Empty)
        Assert.False(Fenster.lblMeldung.Visible)
    End Sub

    <Fact>
    Sub Ordner_anklicken_listet_Dateien_und_Unterordner_einmal()
        Verbinden(PortOhne, "ohne", True)
        Dim Dokumente As TreeNode = Fenster.TVFTPFolder.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(k) k.Text = "dokumente")
        ' The folder is clicked twice. The second click must not add the subfolder node again, so
        ' archiv stays the only child and the file count stays 1.
        For Klick = 1 To 2
            Ereignis(Fenster.TVFTPFolder, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(Dokumente, MouseButtons.Left, 1, 0, 0))
            Assert.Equal("/dokumente", Fenster.txtCurrentDir.Text)
            Assert.Equal({"archiv"}, Dokumente.Nodes.Cast(Of TreeNode).Select(Function(k) k.Text).ToArray())
            Assert.Equal("brief.txt", Fenster.DGVFTPFiles.Rows(0).Cells(0).Value)
            Assert.Equal("1 Dateien im Ordner", Fenster.ToolStripStatusAnzahl.Text)
        Next
        Ereignis(Fenster.TVFTPFolder, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(Dokumente.Nodes(0), MouseButtons.Left, 1, 0, 0))
        Assert.Equal("/dokumente/archiv", Fenster.txtCurrentDir.Text)
        Assert.Equal("alt.txt", Fenster.DGVFTPFiles.Rows(0).Cells(0).Value)
        ' A file of 3 GB, kept sparse on this machine.
        Dim Gross As String = Path.Combine(Serverordner, "gross-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Gross)
        Try
            Using Datei As New FileStream(Path.Combine(Gross, "gross.iso"), FileMode.Create)
                ' SetLength makes the file 3221225472 bytes long without writing any data. That is
                ' more than Integer.MaxValue (2147483647), so the size column must hold the full
                ' Long.
                Datei.SetLength(3L * 1024 * 1024 * 1024)
            End Using
            ' Clicking the root lists it again, so the newly made folder appears as a node.
            Ereignis(Fenster.TVFTPFolder, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(Fenster.TVFTPFolder.Nodes(0), MouseButtons.Left, 1, 0, 0))
            Dim Knoten As TreeNode = Fenster.TVFTPFolder.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(k) k.Text = Path.GetFileName(Gross))
            Ereignis(Fenster.TVFTPFolder, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(Knoten, MouseButtons.Left, 1, 0, 0))
            Assert.Equal(3L * 1024 * 1024 * 1024, CLng(Fenster.DGVFTPFiles.Rows(0).Cells(1).Value))
        Finally
            ' This runs even when an assert above fails, so the large file does not stay in the
            ' server folder.
            Directory.Delete(Gross, True)
        End Try
    End Sub

    <Fact>
    Sub Datei_waehlen_und_herunterladen()
        Verbinden(PortOhne, "ohne", True)
        Dim Ziel As String = NeuerOrdner()
        Fenster.txtDownloadfolder.Text = Ziel
        Dim Zeile As Integer = Fenster.DGVFTPFiles.Rows.Cast(Of DataGridViewRow).First(Function(z) CStr(z.Cells(0).Value) = "daten.bin").Index
        ' A click on a cell makes that row's file the current file. The download goes into a new
        ' empty folder and must match the server file byte for byte.
        Ereignis(Fenster.DGVFTPFiles, "OnCellClick", New DataGridViewCellEventArgs(0, Zeile))
        Assert.Equal("daten.bin", Fenster.txtCurrentFile.Text)
        Fenster.cmdDownload.PerformClick()
        Assert.Equal(File.ReadAllBytes(Path.Combine(Serverordner, "daten.bin")), File.ReadAllBytes(Path.Combine(Ziel, "daten.bin")))
        Assert.DoesNotContain("Fehler", Fenster.lblMeldung.Text)

        Zeile = Fenster.DGVFTPFiles.Rows.Cast(Of DataGridViewRow).First(Function(z) CStr(z.Cells(0).Value) = "liesmich.txt").Index
        ' A double-click downloads the file at once. Its text must arrive with its single LF line
        ' ending intact.
        Ereignis(Fenster.DGVFTPFiles, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, Zeile))
        Assert.Equal("Hallo vom FTP Server" & vbLf, File.ReadAllText(Path.Combine(Ziel, "liesmich.txt")))
    End Sub

    ''' <summary>
    ''' The rows are: no file chosen, a download folder that does not exist, a name that points out
    ''' of the folder, and a file the server lacks.
    ''' </summary>
    <Theory>
    <InlineData("", "", "Keine Datei ausgewählt.")>
    <InlineData("liesmich.txt", "fehlt", "existiert nicht!")>
    <InlineData("..\x.txt", "", "Ungültiger Dateiname:")>
    <InlineData("fehlt.txt", "", "Fehler: ")>
    Sub Herunterladen_Fehler_zeigt_Meldung(Datei As String, Unterordner As String, Text As String)
        Verbinden(PortOhne, "ohne", True)
        Dim Ziel As String = NeuerOrdner()
        Fenster.txtDownloadfolder.Text = Path.Combine(Ziel, Unterordner)
        Fenster.txtCurrentFile.Text = Datei
        Fenster.cmdDownload.PerformClick()
        Assert.True(Fenster.lblMeldung.Visible)
        Assert.Contains(Text, Fenster.lblMeldung.Text)
        Assert.Equal(4000, Fenster.Timer_Meldung.Interval)
        ' No file may appear under any folder whose name starts with the target's name. x.txt must
        ' not appear one level up either, which is where "..\x.txt" points.
        Assert.Empty(Directory.GetFileSystemEntries(Path.GetDirectoryName(Ziel), Path.GetFileName(Ziel) & "*", SearchOption.AllDirectories).Where(Function(e) File.Exists(e)))
        Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(Ziel), "x.txt")))
    End Sub

    ' An empty folder field makes Process.Start fail, through the button and the double-click alike.
    <Fact>
    Sub Downloadordner_oeffnen_Fehler_zeigt_Meldung()
        Fenster.txtDownloadfolder.Text = ""
        Fenster.cmdOpenFolder.PerformClick()
        Assert.True(Fenster.lblMeldung.Visible)
        Assert.Equal("Ordner konnte nicht geöffnet werden!", Fenster.lblMeldung.Text)
        Assert.Equal(4000, Fenster.Timer_Meldung.Interval)
        ' The first message is hidden here. The double-click on the field must then show a message
        ' again.
        Ereignis(Fenster.lblMeldung, "OnClick", EventArgs.Empty)
        Ereignis(Fenster.txtDownloadfolder, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
        Assert.True(Fenster.lblMeldung.Visible)
    End Sub

    ' The dialog opens preset to the field's folder, and OK puts its choice into the field.
    <Fact>
    Sub Downloadordner_waehlen()
        Dim Ziel As String = NeuerOrdner()
        Fenster.txtDownloadfolder.Text = Ziel
        ' The folder dialog is modal and blocks inside PerformClick. This timer, started
        ' beforehand, ticks every 300 ms on the message loop the dialog runs, finds the dialog and
        ' presses its OK button.
        Dim Knopfdruck As New Timer With {.Interval = 300}
        Dim Titel As String = ""
        AddHandler Knopfdruck.Tick, Sub()
                                        ' Any open form other than the window counts as the
                                        ' dialog. Until one appears, the tick returns and tries
                                        ' again on the next tick.
                                        Dim Dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot Fenster)
                                        If Dialog Is Nothing Then Exit Sub
                                        Knopfdruck.Stop()
                                        Titel = Dialog.Text
                                        ' The field is emptied before OK is pressed. The final
                                        ' check therefore proves the text came back from the
                                        ' dialog's preset choice, not from the old field value.
                                        Fenster.txtDownloadfolder.Text = ""
                                        Dialog.AcceptButton.PerformClick()
                                    End Sub
        Knopfdruck.Start()
        Fenster.cmdDownloadfolder.PerformClick()
        ' The title identifies the standard folder browser dialog.
        Assert.Equal("Browse For Folder", Titel)
        Assert.Equal(Ziel, Fenster.txtDownloadfolder.Text)
    End Sub
End Class
