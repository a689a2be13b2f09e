' Jobs 1-9: the window FrmChilkatFTPBrowser against the local FTP server.
Public Class FormularTests
    Implements IDisposable

    Private ReadOnly Fenster As New FrmChilkatFTPBrowser

    Public Sub New()
        Fenster.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Fenster.Close()
        Fenster.Dispose()
    End Sub

    Private Sub Verbinden(Port As Integer, SSL As String, Passiv As Boolean, Optional Passwort As String = Kennwort)
        Fenster.txtFTPHostname.Text = Host
        Fenster.txtFTPUSERID.Text = Benutzer
        Fenster.txtFTPPASSWORD.Text = Passwort
        Fenster.txtFTPPort.Text = Port.ToString
        Fenster.TxtFTPTimeOut.Text = "5000"
        Fenster.ComboFTPSSL.Text = SSL
        Fenster.chkFTPPassiv.Checked = Passiv
        Fenster.cmdVerbinden.PerformClick()
    End Sub

    <Fact>
    Sub Start_zeigt_Fenster_mit_Symbol_und_Ordnern()
        Assert.Equal("FTP Browser", Fenster.Text)
        Assert.NotNull(Fenster.Icon)
        Assert.Equal(16, Fenster.Icon.Width)
        Assert.Equal("/", Fenster.txtCurrentDir.Text)
        Assert.Equal(Path.GetTempPath(), Fenster.txtDownloadfolder.Text)
    End Sub

    <Theory>
    <InlineData(PortOhne, "ohne", True)>
    <InlineData(PortOhne, "ohne", False)>
    <InlineData(PortImplizit, "implizit", True)>
    <InlineData(PortAuthTls, "auth ssl", False)>
    Sub Verbinden_zeigt_Baum_und_Dateien(Port As Integer, SSL As String, Passiv As Boolean)
        Verbinden(Port, SSL, Passiv)
        Assert.Equal("verbunden mit 127.0.0.1", Fenster.ToolStripStatusVerbunden.Text)
        Dim Wurzel As TreeNode = Fenster.TVFTPFolder.Nodes(0)
        Assert.Equal("..", Wurzel.Text)
        Assert.Equal({"bilder", "dokumente"}, Wurzel.Nodes.Cast(Of TreeNode).Select(Function(k) k.Text).OrderBy(Function(t) t).ToArray())
        Dim Zeilen = Fenster.DGVFTPFiles.Rows.Cast(Of DataGridViewRow).ToDictionary(Function(z) CStr(z.Cells(0).Value))
        Assert.Equal(10240, CInt(Zeilen("daten.bin").Cells(1).Value))
        Assert.Equal(New FileInfo(Path.Combine(Serverordner, "liesmich.txt")).LastWriteTimeUtc.ToString("yyyyMMddHHmm"),
                     CDate(Zeilen("liesmich.txt").Cells(2).Value).ToString("yyyyMMddHHmm"))
        Assert.Equal(Zeilen.Count & " Dateien im Ordner", Fenster.ToolStripStatusAnzahl.Text)
        Assert.Equal(CStr(Fenster.DGVFTPFiles.Rows(0).Cells(0).Value), Fenster.txtCurrentFile.Text)
        Assert.True(Fenster.cmdDownload.Enabled)
    End Sub
End Class
