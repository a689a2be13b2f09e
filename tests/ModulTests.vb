' The calls of the module mdlChilkat, against the local FTP server or on temp files.
Public Class ModulTests
    Implements IDisposable

    ' Each test works in a folder of its own on the server and on this machine.
    Private ReadOnly Remoteordner As String = "/modul-" & Guid.NewGuid().ToString("N")
    ''' <summary>
    ''' Each test instance gets a fresh temp folder from NeuerOrdner. Dispose deletes it, so no
    ''' files are carried from one test to the next.
    ''' </summary>
    Private ReadOnly Lokal As String = NeuerOrdner()

    ''' <summary>
    ''' The tests share module-level state and do not run in parallel. So the display flag, the log
    ''' and the connection are reset here for the next test. The server folder is deleted only if it
    ''' exists, because tests that never write to the server leave no Remoteordner behind.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        FTPStatusAnzeigen = False
        Protokoll = Nothing
        ChilkatFTP_Verbindung_Trennen()
        If Directory.Exists(AufDemServer("")) Then Directory.Delete(AufDemServer(""), True)
        Directory.Delete(Lokal, True)
    End Sub

    ''' <summary>
    ''' The file holds bytes i Mod 251, so 500 bytes run 0..250 and then 0..248. A byte comparison
    ''' after a round trip therefore catches shifted or truncated data, not only a wrong length.
    ''' </summary>
    Private Function LokaleDatei(Name As String, Bytes As Integer) As String
        Dim Datei As String = Path.Combine(Lokal, Name)
        File.WriteAllBytes(Datei, Enumerable.Range(0, Bytes).Select(Function(i) CByte(i Mod 251)).ToArray())
        Return Datei
    End Function

    ''' <summary>
    ''' Substring(1) drops the leading "/" of Remoteordner. A rooted argument would make
    ''' Path.Combine discard Serverordner. With Name "" the result is the test's folder itself.
    ''' </summary>
    Private Function AufDemServer(Name As String) As String
        Return Path.Combine(Serverordner, Remoteordner.Substring(1), Name)
    End Function

    <Fact>
    Sub FTP_Sitzung_aufbauen_und_trennen()
        ' The unlock reports False here, yet the connect that follows still succeeds.
        Assert.False(ChilkatFTP_Unlock_and_initialize())
        ModulVerbinden()
        Assert.True(ChilkatFTP.IsConnected)
        Assert.Equal("/", ChilkatFTP.GetCurrentRemoteDir())
        ' An empty string means the disconnect went through.
        Assert.Equal("", ChilkatFTP_Verbindung_Trennen())
        Assert.False(ChilkatFTP.IsConnected)
        Dim Falsch As New Chilkat_FTPZugang_Struktur
        Falsch.FTP_Benutzername = Benutzer
        Falsch.FTP_Kennwort = "falsch"
        ' A wrong password gives back an error text containing "Login:" and leaves the session
        ' closed.
        Assert.Contains("Login:", ChilkatFtp_Verbindung_Aufbauen(True, Falsch))
        Assert.False(ChilkatFTP.IsConnected)
    End Sub

    <Fact>
    Sub Listen_der_Ordner_und_Dateien()
        ModulVerbinden()
        ' ToDictionary throws on a repeated Filename, so this also checks that each root entry is
        ' listed once.
        Dim Liste = ChilkatFTP_GetDirList("/").ToDictionary(Function(d) d.Filename)
        Assert.Equal({"bilder", "daten.bin", "dokumente", "liesmich.txt"}, Liste.Keys.OrderBy(Function(n) n).ToArray())
        Assert.True(Liste("dokumente").IsDirectory)
        Assert.False(Liste("daten.bin").IsDirectory)
        Assert.Equal(10240, Liste("daten.bin").FileLength)
        ' FullFileName joins the folder "/" and a "/" before the name, which gives the double
        ' slash.
        Assert.Equal("//daten.bin", Liste("daten.bin").FullFileName)
        ' The server listing is only compared to the minute, so seconds are cut on both sides.
        Assert.Equal(File.GetLastWriteTimeUtc(Path.Combine(Serverordner, "daten.bin")).ToString("yyyyMMddHHmm"), Liste("daten.bin").LastWriteTime.ToString("yyyyMMddHHmm"))
        ' A missing folder yields an empty list, not an exception.
        Assert.Empty(ChilkatFTP_GetDirList("/fehlt"))

        ' Entries come back as full paths, each prefixed with the folder asked for.
        Assert.Equal({"/dokumente/archiv", "/dokumente/brief.txt"}, ChilkatFTP_GetFileAndDirList("/dokumente").OrderBy(Function(n) n).ToArray())
        Assert.Equal({"bilder", "dokumente"}, ChilKatFTP_GetSubDirsList("/").OrderBy(Function(n) n).ToArray())
        Assert.Empty(ChilKatFTP_GetSubDirsList("/fehlt"))
        ' Two subfolders: whatever order the server lists in, one is read before another entry of its folder.
        For Each Datei In {"gross.dat", "meier/m.txt", "schulz/s.txt"}
            ' The files are written straight into the served folder, so the listing below does not
            ' depend on the module's own upload.
            Directory.CreateDirectory(Path.GetDirectoryName(AufDemServer(Datei)))
            File.WriteAllText(AufDemServer(Datei), Datei)
        Next
        ' With True, the listing also descends into subfolders, giving each folder and its files,
        ' all prefixed with Remoteordner.
        Assert.Equal({"/gross.dat", "/meier", "/meier/m.txt", "/schulz", "/schulz/s.txt"}.Select(Function(n) Remoteordner & n).ToArray(),
                     ChilkatFTP_GetFileAndDirList(Remoteordner, True).OrderBy(Function(n) n).ToArray())
    End Sub

    <Fact>
    Sub Dateien_auf_dem_Server()
        ModulVerbinden()
        Assert.True(ChilkatFTP_ExistsFile("/dokumente/brief.txt"))
        Assert.False(ChilkatFTP_ExistsFile("/dokumente/fehlt.txt"))
        Assert.False(ChilkatFTP_ExistsFile("/fehlt/brief.txt"))
        Assert.True(ChilKatFTP_ExistsDir("/dokumente/archiv"))
        Assert.False(ChilKatFTP_ExistsDir("/fehlt"))
        ' A missing file reports -1 rather than 0.
        Assert.Equal(10240, ChilkatFTP_GetFileSize("/daten.bin"))
        Assert.Equal(-1, ChilkatFTP_GetFileSize("/fehlt.bin"))

        ' With the default arguments, the upload succeeds although Remoteordner did not exist on
        ' the server before.
        Assert.Equal(Chilkat_Upload_Result.success, ChilkatFTP_Uploadfile(LokaleDatei("a.bin", 500), Remoteordner & "/a.bin"))
        Assert.True(ChilKatFTP_RenameFile(Remoteordner & "/a.bin", Remoteordner & "/b.bin"))
        Assert.False(File.Exists(AufDemServer("a.bin")))
        Assert.Equal(500, New FileInfo(AufDemServer("b.bin")).Length)
        ' Downloadfile returns nothing to check, so the result is judged by comparing bytes with
        ' the original a.bin.
        ChilkatFTP_Downloadfile(Remoteordner & "/b.bin", Path.Combine(Lokal, "zurueck.bin"))
        Assert.Equal(File.ReadAllBytes(Path.Combine(Lokal, "a.bin")), File.ReadAllBytes(Path.Combine(Lokal, "zurueck.bin")))
        ChilkatFTP_Removefile(Remoteordner & "/b.bin")
        Assert.False(File.Exists(AufDemServer("b.bin")))
    End Sub

    <Fact>
    Sub Hochladen_Ergebnisse()
        ModulVerbinden()
        Assert.Equal(Chilkat_Upload_Result.sourcenotfound, ChilkatFTP_Uploadfile(Path.Combine(Lokal, "fehlt.bin"), Remoteordner & "/x.bin"))
        Dim Datei As String = LokaleDatei("x.bin", 1000)
        ' With False as the third argument, a missing remote subfolder makes the upload fail, and
        ' no folder is created.
        Assert.Equal(Chilkat_Upload_Result.error, ChilkatFTP_Uploadfile(Datei, Remoteordner & "/neu/x.bin", False))
        Assert.False(Directory.Exists(AufDemServer("neu")))
        ' Not connected: the upload connects again through ChilkatFtp_Verbindung_Aufbauen.
        ChilkatFTP_Verbindung_Trennen()
        ' With both flags True, missing folders two levels deep are created after the upload has
        ' reconnected by itself.
        Assert.Equal(Chilkat_Upload_Result.success, ChilkatFTP_Uploadfile(Datei, Remoteordner & "/neu/tief/x.bin", True, True))
        Assert.Equal(File.ReadAllBytes(Datei), File.ReadAllBytes(AufDemServer("neu/tief/x.bin")))
        ' An upload of unchanged content over an existing file reports existing. Once the local
        ' file has changed (1000 bytes down to 3), it is uploaded over the old one and reports
        ' success.
        Assert.Equal(Chilkat_Upload_Result.existing, ChilkatFTP_Uploadfile(Datei, Remoteordner & "/neu/tief/x.bin", True, True))
        File.WriteAllBytes(Datei, {1, 2, 3})
        Assert.Equal(Chilkat_Upload_Result.success, ChilkatFTP_Uploadfile(Datei, Remoteordner & "/neu/tief/x.bin", True, True))
        Assert.Equal({CByte(1), CByte(2), CByte(3)}, File.ReadAllBytes(AufDemServer("neu/tief/x.bin")))
    End Sub

    <Fact>
    Sub Fortschrittsfenster_bei_Upload_Download_und_Abbruch()
        ModulVerbinden()
        ' Turning this on makes transfers show FrmChilkat. Dispose turns it off again.
        FTPStatusAnzeigen = True
        Dim Gesehen As New List(Of String)
        Dim Abbrechen As Boolean = False
        ' On every progress event, the handler records the form's state. Once Abbrechen is set, it
        ' clicks the cancel button at 50 percent or more.
        AddHandler ChilkatFTP.OnPercentDone, Sub(s, e)
                                                 Dim F As FrmChilkat = RalreVan.My.MyProject.Forms.FrmChilkat
                                                 ' Each record reads visible|title|bar value|file
                                                 ' label|image present. The asserts below split it at
                                                 ' "|".
                                                 Gesehen.Add(F.Visible & "|" & F.Text & "|" & F.PBFortschritt.Value & "|" & F.lblDateiFortschritt.Text & "|" & (F.PicBoxUpload.Image IsNot Nothing))
                                                 If Abbrechen And e.PercentDone >= 50 Then F.cmdAbbruch.PerformClick()
                                             End Sub
        Dim Bild As String = Path.Combine(Lokal, "bild.png")
        ' A 600x600 PNG with one pixel per column is small. The 400000 bytes appended below make
        ' the upload long enough for several progress events.
        Using B As New Drawing.Bitmap(600, 600)
            For i = 0 To 599
                B.SetPixel(i, (i * 7) Mod 600, Drawing.Color.FromArgb(i Mod 256, 0, 0))
            Next
            B.Save(Bild, Drawing.Imaging.ImageFormat.Png)
        End Using
        Dim Gross As String = LokaleDatei("gross.bin", 400000)
        Using Z As New FileStream(Bild, FileMode.Append)
            Z.Write(File.ReadAllBytes(Gross), 0, 400000)
        End Using

        Assert.Equal(Chilkat_Upload_Result.success, ChilkatFTP_Uploadfile(Bild, Remoteordner & "/bild.png"))
        ' The title is taken from the file extension, and a PNG upload shows an image preview.
        Assert.Contains(Gesehen, Function(z) z.StartsWith("True|(PNG) Upload...|") AndAlso z.EndsWith("|True") AndAlso z.Split("|"c)(2) <> "0")
        ' The file label reads as an amount done over a total; one event must show 131072 done.
        Assert.Contains(Gesehen, Function(z) z.Split("|"c)(3).StartsWith("131072 / "))
        ' The form is hidden again once the transfer ends.
        Assert.False(RalreVan.My.MyProject.Forms.FrmChilkat.Visible)

        Gesehen.Clear()
        ChilkatFTP_Downloadfile(Remoteordner & "/bild.png", Path.Combine(Lokal, "zurueck.bin"))
        ' The download is titled "(BIN)" although the remote file is bild.png, so the title
        ' follows the local target's extension.
        Assert.Contains(Gesehen, Function(z) z.StartsWith("True|(BIN) Download...|"))
        Assert.False(RalreVan.My.MyProject.Forms.FrmChilkat.Visible)

        Abbrechen = True
        ' A click on cancel mid-transfer makes the upload report error and leaves a partial file
        ' on the server.
        Assert.Equal(Chilkat_Upload_Result.error, ChilkatFTP_Uploadfile(Gross, Remoteordner & "/gross.bin"))
        Assert.True(New FileInfo(AufDemServer("gross.bin")).Length < 400000)
    End Sub

    <Fact>
    Sub NET_FTP_Datum_und_Liste()
        Dim Link As String = "ftp://" & Host & ":" & PortOhne & "/liesmich.txt"
        Assert.Equal(File.GetLastWriteTimeUtc(Path.Combine(Serverordner, "liesmich.txt")).ToString("yyyyMMddHHmmss"),
                     NET_FTPGetTimeDate(Benutzer, Kennwort, Link).ToUniversalTime().ToString("yyyyMMddHHmmss"))
        ' A missing file gives 1 January 1900 instead of an exception.
        Assert.Equal(New Date(1900, 1, 1), NET_FTPGetTimeDate(Benutzer, Kennwort, Link & ".fehlt"))
        Dim Zugang As New Chilkat_FTPZugang_Struktur
        Zugang.FTP_Benutzername = Benutzer
        Zugang.FTP_Kennwort = Kennwort
        Zugang.FTP_Ordneradresse = "ftp://" & Host & ":" & PortOhne & "/"
        Assert.True(Net_FTPGetDirectoryList(Zugang))
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("zipkennwort")>
    Sub ZIP_packen_und_entpacken(Passwort As String)
        Dim Datei As String = LokaleDatei("daten.bin", 5000)
        Dim Zipdatei As String = Path.Combine(Lokal, "archiv.zip")
        Assert.True(ChilkatZIP_ZipFile(Datei, Zipdatei, Passwort))
        Assert.True(ChilkatZIP_UnzipFile(Zipdatei, Path.Combine(Lokal, "aus"), Passwort))
        Assert.Equal(File.ReadAllBytes(Datei), File.ReadAllBytes(Path.Combine(Lokal, "aus", "daten.bin")))
        ' With an empty password, unzipping with a wrong password or none succeeds. With a
        ' password, both attempts fail, so the expected value is Passwort <> "". And evaluates
        ' both calls.
        Assert.Equal(Passwort <> "", Not ChilkatZIP_UnzipFile(Zipdatei, Path.Combine(Lokal, "falsch"), "falsch") And Not ChilkatZIP_UnzipFile(Zipdatei, Path.Combine(Lokal, "ohne")))
        ' A missing source reports False instead of throwing.
        Assert.False(ChilkatZIP_ZipFile(Path.Combine(Lokal, "fehlt.bin"), Zipdatei))
    End Sub

    <Fact>
    Sub Base64_hin_und_zurueck()
        ' 3001 is not a multiple of 3 (3001 = 3·1000 + 1), so the Base64 text ends in "=="
        ' padding. The comparison with Convert checks that padding too.
        Dim Datei As String = LokaleDatei("daten.bin", 3001)
        Dim Text As String = Chilkat_FileToBase64(Datei)
        Assert.Equal(Convert.ToBase64String(File.ReadAllBytes(Datei)), Text)
        Assert.True(Chilkat_Base64ToFile(Text, Path.Combine(Lokal, "zurueck.bin")))
        Assert.Equal(File.ReadAllBytes(Datei), File.ReadAllBytes(Path.Combine(Lokal, "zurueck.bin")))
        ' A missing file gives the text "FEHLER" instead of an exception.
        Assert.Equal("FEHLER", Chilkat_FileToBase64(Path.Combine(Lokal, "fehlt.bin")))
        ' A target in a missing folder reports False; the folder is not created.
        Assert.False(Chilkat_Base64ToFile(Text, Path.Combine(Lokal, "fehlt", "x.bin")))
    End Sub

    <Fact>
    Sub MD5_eines_Textes()
        ' Only the hex digits matter, so the letter case of the result is ignored.
        Assert.Equal("9e107d9d372bb6826bd81d3542a419d6", ChilkatCrypt_GetMD5("The quick brown fox jumps over the lazy dog"), ignoreCase:=True)
    End Sub

    <Theory>
    <InlineData("recv failed: WSAECONNABORTED", True)>
    <InlineData("socket error 0x2745", True)>
    <InlineData("socket error 0x2746", True)>
    <InlineData("responseStatusCode: 403", True)>
    <InlineData("responseStatusCode: 404", False)>
    Sub REST_Fehler_erkennen(Fehlertext As String, Bekannt As Boolean)
        ' The connection-abort text, both socket codes and status 403 count as known errors; 404
        ' does not.
        Assert.Equal(Bekannt, ChilkatRest_CheckLastErrors(Fehlertext, 1))
    End Sub

    <Fact>
    Sub Lizenz_verweigert_und_protokolliert()
        Dim Datei As String = Path.Combine(Lokal, "protokoll.txt")
        ' Log lines go to this file. Dispose clears Protokoll again.
        Protokoll = New Protokollierung(Datei)
        ChilkatFTP.ChangeRemoteDir("/")   ' leaves ChilkatFTP another LastErrorText than the refusal
        Assert.False(ChilkatZIP_Unlock_and_initialize())
        Assert.False(ChilkatGLOB_Unlock_and_initialize())
        Assert.False(ChilkatHTTP_Unlock_and_initialize())
        Assert.False(ChilkatSFTP_Unlock_and_initialize())
        Dim Zeilen As String() = File.ReadAllLines(Datei)
        ' Each of the four refused unlocks writes exactly one line, whatever ChilkatFTP's own last
        ' error says. The loop below checks each module by name, not the order of the lines.
        Assert.Equal(4, Zeilen.Length)
        For Each Modul In {"SFTP", "HTTP", "Zip", "Global"}
            Assert.Contains(Zeilen, Function(z) z.Contains("Fehler beim Initialisieren des Chilkat " & Modul & " Moduls: UnlockComponent"))
        Next
    End Sub
End Class
