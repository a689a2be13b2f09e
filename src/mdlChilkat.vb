Imports System
Imports System.Net
Imports System.IO

''' <summary>
''' Wraps Chilkat FTP, SFTP, HTTP, SSH tunnel, ZIP, REST and crypto objects as shared module-level
''' instances, with helper functions that return "" or an error text, a Boolean, a size or a
''' Chilkat_Upload_Result, and log through Protokoll whenever it is set. The FTP helpers share one
''' ChilkatFTP session and its current remote directory. Most of them wait up to 5 s for
''' ChilkatFTP_EXECUTE to clear, set it, move between remote directories (several first go back to
''' "/"), and clear it again before returning. The WithEvents handlers turn transfer events from
''' ChilkatFTP and ChilKatHTTP into the progress window FrmChilkat when FTPStatusAnzeigen is True;
''' they share ChilkatFTP_Startzeit, ChilKatFTP_Filesize and the saved window position with the
''' upload code. The FTP, SFTP, HTTP, ZIP and global unlock functions return at once when their flag
''' is set and the object exists; otherwise they dispose and recreate the object before unlocking
''' it.
''' </summary>
Module mdlChilkat

    ''' <summary>
    ''' Created only by ChilkatGLOB_Unlock_and_initialize. ChilKatGlob_Unlocked turns True only
    ''' after UnlockBundle has succeeded, and the two together let that function skip re-creation on
    ''' later calls.
    ''' </summary>
    Public ChilkatGlob As Chilkat.Global
    Public ChilKatGlob_Unlocked As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to it. Assigning a new object to a
    ''' WithEvents field moves the handlers to that object, so the re-creation in
    ''' ChilkatFTP_Unlock_and_initialize keeps the progress and abort handlers attached.
    ''' </summary>
    Public WithEvents ChilkatFTP As New Chilkat.Ftp2
    ''' <summary>
    ''' Set True by ChilkatFTP_Unlock_and_initialize after a successful unlock, and reset to False
    ''' while it rebuilds the object.
    ''' </summary>
    Public ChilKatFTP_Unlocked As Boolean = False
    ''' <summary>
    ''' SFTP counterpart. It is rebuilt by ChilkatSFTP_Unlock_and_initialize and disconnected
    ''' together with FTP in ChilkatFTP_Verbindung_Trennen.
    ''' </summary>
    Public WithEvents ChilkatSFTP As New Chilkat.SFtp
    Public ChilkatSFTP_Unlocked As Boolean = False

    '#####################################################################
    '### Chilkat HTTP
    Public ChilKatHTTP_Unlocked As Boolean = False
    ''' <summary>
    ''' Its OnPercentDone, OnHttpBeginReceive, OnHttpEndReceive and OnReceiveRate events drive the
    ''' same FrmChilkat window as the FTP transfers. ChilkatHTTP_Unlock_and_initialize replaces this
    ''' object, and the WithEvents binding moves along with it.
    ''' </summary>
    Public WithEvents ChilKatHTTP As New Chilkat.Http
    Public ChilkatHttpResponse As Chilkat.HttpResponse

    ''' <summary>
    ''' Value type holding the inputs of one HTTP request (address, query, verb target, credentials,
    ''' timeout in seconds, SSL switch, upload file) and the answer fields. Because it is a
    ''' structure, assigning it copies all fields.
    ''' </summary>
    Structure Chilkat_HTTPDaten_Struktur
        'Daten fürs Einlesen eines PDFs. 
        Public HTTPLink As String
        Public HTTP_FrageString As String
        Public VerbZiel As String
        Public Benutzername As String
        Public Kennwort As String
        Public Timeout_in_sekunden As Integer
        Public UseSsl As Boolean
        Public Requestfile As String  '## Datei die sie hochladen müssen

        '##############
        '### Antworten
        '### Falls in die Zieladresse der Antwortheader erfasst werden soll:
        Public Antwortdatei As String
        Public AntwortfileHeader As String      '## Enthält die komplette Partition des Web-Antwortheaders (Header).
        Public AntwortStringBase64 As String    '## Enthält die komplette Rückgabe als Base64.
        Public Antwortstring As String
    End Structure

    ''' <summary>
    ''' Module-wide instance of the structure above. As a value-type field it starts with every
    ''' string Nothing, a timeout of 0 and UseSsl False.
    ''' </summary>
    Public Chilkat_HTTP_Daten As Chilkat_HTTPDaten_Struktur
    Public ChilkatHTTP_Execute As Boolean = False
    '#####################################################################
    '### ChilkatSSHTunnel
    Public WithEvents ChilKatSSHTunnel As New Chilkat.SshTunnel
    '### ChilkatSSHTunnel
    '#####################################################################
    '### ChilkatFTP

    Public FTPStatusAnzeigen As Boolean = False   '### Mit TRUE wird der Blinkende Punkt beim Upload angezeigt
    Public FTPRetryConnectWaitTimeInSeconds As Integer = 1  '## Wartezeit vor erneutem Verbindungsaufbau
    ''' <summary>
    ''' Filled by ChilkatFTP_Uploadfile for .jpg, .png and .gif sources while FTPStatusAnzeigen is
    ''' True. Chilkatftp_OnBeginUploadFile shows it as a preview, and the upload sets it back to
    ''' Nothing after PutFile.
    ''' </summary>
    Public ChilkatFTP_FTPIMGStream As Image   '## Möglichkeit wenn es ein Bild ist, das hochgeladen werden soll, dann auch noch das Bild beim Upload anzeigen.
    ''' <summary>
    ''' Set by the begin-transfer handlers. Both OnPercentDone handlers measure elapsed time from
    ''' this value for their remaining-time estimate.
    ''' </summary>
    Public ChilkatFTP_Startzeit As DateTime
    Public ChilkatFTP_FTPDiagnoseprotokollierung As Boolean = False
    ''' <summary>
    ''' When True, Chilkatftp_OnAbortCheck consumes it once by setting args.Abort and resetting it.
    ''' ChilkatFTP_Uploadfile clears it before each upload, so an earlier click cannot cancel a new
    ''' transfer.
    ''' </summary>
    Public Chilkatftp_AbortButtonPressed As Boolean = False
    ''' <summary>
    ''' Set from FileLen in ChilkatFTP_Uploadfile. The begin handlers show it as the total when
    ''' args.NumBytes is 0, and the checksize test compares the remote size against it.
    ''' </summary>
    Public ChilKatFTP_Filesize As Long = 0    '### wichtig um den Fortschritt beim Upload korrekt anzuzeigen.
    ''' <summary>
    ''' Busy marker for the shared ChilkatFTP session. Helpers poll it for up to 500 × 10 ms = 5 s,
    ''' then set it whether or not it has cleared, and reset it before returning.
    ''' </summary>
    Public ChilkatFTP_EXECUTE As Boolean = False ' Aufträge ausfürhen
    Public Chilkatftp_SessionLogPath As String    '### Dateinamen für die Ausgabe z.B: "c:/temp/ftpsessionlog.txt"

    '#####################################################################
    '### ChilkatZIP
    Public ChilkatZIP_Unlocked As Boolean = False
    ''' <summary>
    ''' ZIP object, replaced by ChilkatZIP_Unlock_and_initialize, which ChilkatZIP_ZipFile and
    ''' ChilkatZIP_UnzipFile call before each use.
    ''' </summary>
    Public WithEvents ChilkatZIP As New Chilkat.Zip

    ''' <summary>
    ''' One remote directory entry, built by ChilkatFTP_GetDirList. List.Contains compares
    ''' structures through ValueType.Equals, so two entries count as duplicates only when all seven
    ''' fields are equal.
    ''' </summary>
    Structure Chilkat_FTPDatei_struktur
        Public Pathname As String
        Public FullFileName As String
        Public Filename As String
        Public IsDirectory As Boolean
        Public Permissions As String
        Public LastWriteTime As DateTime
        Public FileLength As Long
    End Structure

    ''' <summary>
    ''' Login data. ChilkatFtp_Verbindung_Aufbauen uses only the user name and password;
    ''' Net_FTPGetDirectoryList also uses the folder address as the request URI.
    ''' </summary>
    Structure Chilkat_FTPZugang_Struktur
        Public FTP_Benutzername As String
        Public FTP_Kennwort As String
        Public FTP_Ordneradresse As String
    End Structure

    ''' <summary>
    ''' Settings for ChilkatSSHTunnel_Verbindung_Aufbauen. Host and port reach the SSH server,
    ''' RemotePort and ListenIP become the tunnel's DestPort and DestHostname, and LocalPort is the
    ''' local port on which BeginAccepting listens.
    ''' </summary>
    Structure Chilkat_SSHTunnel_Struktur
        Public SSHTunnelHost As String
        Public SSHTunnelPort As Integer
        Public SSHTunnelUsername As String
        Public SSHTunnelPassword As String
        Public SSHTunnelRemotePort As Integer
        Public SSHTunnelListenIP As String
        Public SSHTunnelLocalPort As Integer
    End Structure

    ''' <summary>
    ''' Outcome of ChilkatFTP_Uploadfile. "existing" means the checksize test found a remote file of
    ''' equal length and nothing was sent; "sourcenotfound" is returned before any network activity.
    ''' </summary>
    Enum Chilkat_Upload_Result
        success
        [error]
        existing
        sourcenotfound
    End Enum

    ''' <summary>
    ''' Deletes relative to the current remote directory left by earlier calls. Nothing is returned,
    ''' so a caller can learn of a failure only through ChilkatFTP.LastErrorText.
    ''' </summary>
    Sub ChilkatFTP_Removefile(ByVal FTPDateiname As String)
        ChilkatFTP.DeleteRemoteFile(FTPDateiname)
    End Sub

    ''' <summary>
    ''' The remote name resolves against the current remote directory and the local file is written
    ''' by GetFile. The Boolean result of GetFile is not passed on.
    ''' </summary>
    Sub ChilkatFTP_Downloadfile(ByVal Quelldateiname As String, ByVal Zieldateiname As String)
        ChilkatFTP.GetFile(Quelldateiname, Zieldateiname)
    End Sub

    '### Baut die FTP Verbindung mit den Einstellungen von ChilkatFTP (neu) auf. Rückgabe "" oder der Fehlertext.
    Function ChilkatFtp_Verbindung_Aufbauen(ByVal ResetVerbindung As Boolean, ByVal FTPZugangsdaten As Chilkat_FTPZugang_Struktur) As String

        ' Returns "" on success or LastErrorText on failure; with ResetVerbindung True, both the
        ' FTP and SFTP sessions are dropped first. Credentials are replaced only when a user name
        ' is given. ChilkatFTP_Uploadfile passes Nothing, whose fields are all Nothing, so the
        ' user name and password already set on ChilkatFTP are reused.
        If ResetVerbindung = True Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry("FTP Verbindung wird zunächst getrennt.", 10)
            End If
            ' The return text of the disconnect is not examined here; a failed disconnect does not
            ' stop the Connect attempt below.
            ChilkatFTP_Verbindung_Trennen()
        End If

        ' The component is recreated and unlocked only when the field has become Nothing; an
        ' existing object is used as it is.
        If IsNothing(ChilkatFTP) Then
            ChilkatFTP_Unlock_and_initialize()
        End If

        If Not String.IsNullOrEmpty(FTPZugangsdaten.FTP_Benutzername) Then
            ChilkatFTP.Username = FTPZugangsdaten.FTP_Benutzername
            ChilkatFTP.Password = FTPZugangsdaten.FTP_Kennwort
        End If

        ' Connect uses the hostname, port and other properties already present on ChilkatFTP; this
        ' function sets none of them.
        If ChilkatFTP.Connect() Then
            Return ""
        End If
        If Not IsNothing(Protokoll) Then
            Protokoll.WriteErrorEntry("---Fehler beim Aufbau der FTP Verbindung: " & ChilkatFTP.LastErrorText)
        End If
        Return ChilkatFTP.LastErrorText

    End Function

    ''' <summary>
    ''' Returns "" or the FTP LastErrorText. If Disconnect returns False, the error is returned at
    ''' once and ChilkatSFTP is not touched. An exception from Disconnect maps to True and is
    ''' treated like success, so processing continues with SFTP, whose exceptions are swallowed and
    ''' which always yields "".
    ''' </summary>
    Function ChilkatFTP_Verbindung_Trennen() As String


        Dim FunktionRückgabe As String = ""

        If IsNothing(ChilkatFTP) And IsNothing(ChilkatSFTP) Then
            FunktionRückgabe = ""
            Return FunktionRückgabe
        End If

        If Not IsNothing(ChilkatFTP) Then

            Dim Disconnectedfehler As Boolean

            Try
                Disconnectedfehler = ChilkatFTP.Disconnect()
            Catch ex As Exception
                Disconnectedfehler = True
            End Try

            If Disconnectedfehler = False Then
                Try
                    FunktionRückgabe = ChilkatFTP.LastErrorText
                Catch ex As Exception
                    FunktionRückgabe = ""
                End Try
                Return FunktionRückgabe
            End If

        End If

        If Not IsNothing(ChilkatSFTP) Then
            Try
                ChilkatSFTP.Disconnect()
            Catch ex As Exception
            End Try
            FunktionRückgabe = ""
        End If


        Return FunktionRückgabe

    End Function

    ''' <summary>
    ''' Updates FrmChilkat during FTP transfers, and only when FTPStatusAnzeigen is True. For 1 to
    ''' 99 % it sets the bar and estimates the remaining time by scaling the elapsed time: with Zeit
    ''' = 30 and PercentDone = 25, (100 × 30) / 25 − 30 = 90, shown as "verbleibende Zeit: 90 s".
    ''' Each UI call has its own Try, so an exception from a closed or disposed form is swallowed
    ''' instead of reaching the Chilkat event.
    ''' </summary>
    Private Sub Chilkatftp_OnPercentDone(sender As Object, args As Chilkat.PercentDoneEventArgs) Handles ChilkatFTP.OnPercentDone

        If FTPStatusAnzeigen = False Then
            Exit Sub
        End If

        Dim Zeit As Long = 0

        ' Requiring PercentDone > 0 also keeps the division in the estimate below from dividing by
        ' zero; 100 and any other value fall to the Else branch.
        If args.PercentDone > 0 And args.PercentDone < 100 Then
            Try
                FrmChilkat.PBFortschritt.Value = args.PercentDone
            Catch ex As Exception
            End Try
            Try
                ' If ZeitdifferenzZweiUhrzeiten throws, Zeit stays 0, the estimate becomes 0 and
                ' the label is cleared.
                Zeit = ZeitdifferenzZweiUhrzeiten(Now, ChilkatFTP_Startzeit)
            Catch ex As Exception
            End Try

            Try
                ' CLng rounds the quotient half to even before Zeit is subtracted. An estimate of
                ' exactly 0 clears the label instead of showing "0 s".
                Dim Wartezeit As Long = CLng((100 * Zeit) / args.PercentDone) - Zeit
                If Wartezeit = 0 Then
                    FrmChilkat.lblTimeLeft.Text = ""
                Else
                    FrmChilkat.lblTimeLeft.Text = "verbleibende Zeit: " & Wartezeit.ToString & " s"
                End If
            Catch ex As Exception
            End Try

        Else
            If args.PercentDone = 100 Then
                Try
                    FrmChilkat.PBFortschritt.Value = 100
                    FrmChilkat.lblTimeLeft.Text = "letzter Block wird übertragen..."
                Catch ex As Exception
                End Try
            Else
                Try
                    FrmChilkat.PBFortschritt.Value = 0
                    FrmChilkat.lblTimeLeft.Text = "Dauer wird berechnet..."
                Catch ex As Exception
                End Try
            End If

        End If


        ' Refresh repaints the form at once instead of waiting for the message loop.
        Try
            '### Formular ganz nach vorne....
            FrmChilkat.Refresh()
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' This handler and the next four are subscribed but empty, so the event arguments pass through
    ''' unchanged.
    ''' </summary>
    Private Sub Chilkatftp_OnVerifyDeleteDir(sender As Object, args As Chilkat.FtpTreeEventArgs) Handles ChilkatFTP.OnVerifyDeleteDir

    End Sub

    Private Sub Chilkatftp_OnVerifyDeleteFile(sender As Object, args As Chilkat.FtpTreeEventArgs) Handles ChilkatFTP.OnVerifyDeleteFile

    End Sub

    Private Sub Chilkatftp_OnVerifyDownloadDir(sender As Object, args As Chilkat.FtpTreeEventArgs) Handles ChilkatFTP.OnVerifyDownloadDir

    End Sub

    Private Sub Chilkatftp_OnVerifyUploadDir(sender As Object, args As Chilkat.FtpTreeEventArgs) Handles ChilkatFTP.OnVerifyUploadDir

    End Sub

    Private Sub Chilkatftp_OnTaskCompleted(sender As Object, args As Chilkat.TaskCompletedEventArgs) Handles ChilkatFTP.OnTaskCompleted

    End Sub

    ''' <summary>
    ''' Checks whether a remote file exists by changing into its folder and asking for its size. The
    ''' path is split locally with Path, then backslashes become slashes: "kunden\rechnung.pdf"
    ''' gives folder "kunden" and file "rechnung.pdf". A GetSizeByName result below 0 counts as
    ''' missing, so a zero-length file still counts as existing.
    ''' </summary>
    Function ChilkatFTP_ExistsFile(ByVal Pfad_mit_Dateiname As String) As Boolean

        '########### Pfad ohne datei und Dateiname ermitteln ...
        Dim ChilkatFTP_pfadname As String = Path.GetDirectoryName(Pfad_mit_Dateiname)
        Dim ChilkatFTP_Dateiname As String = Path.GetFileName(Pfad_mit_Dateiname)
        Dim FTPFolder_NachExists As String = ""

        ' The current folder is read before the wait below, so it reflects the session state at
        ' call time.
        FTPFolder_NachExists = ChilkatFTP.GetCurrentRemoteDir
        ChilkatFTP_pfadname = Replacestr(ChilkatFTP_pfadname, "\", "/")
        ChilkatFTP_Dateiname = Replacestr(ChilkatFTP_Dateiname, "\", "/")

        ' The loop polls at most 500 times with 10 ms sleeps, about 5 s, blocking the calling
        ' thread; after the limit it goes on even if the flag is still set.
        Dim WartezeitFürExecute As Integer = 0

        '###### Bis zu 5 Sekunden warten, wenn ChilkatFTP_Execute TRUE ist. Bei 10ms warten und max 500 Wiederholungen: 
        Do While ChilkatFTP_EXECUTE = True And WartezeitFürExecute < 500
            Threading.Thread.Sleep(10)
            WartezeitFürExecute += 1
        Loop

        '### Globale-Execute Variable setzen, sodass es zu keiner gegenseitigen Beinflussung kommen kann:
        ChilkatFTP_EXECUTE = True

        ' Only when the session is not already in the target folder is it sent to "/". The
        ' relative ChangeRemoteDir below then starts from the root, so "kunden" from "/" ends in
        ' "/kunden".
        If FTPFolder_NachExists <> ChilkatFTP_pfadname Then
            ChilkatFTP.ChangeRemoteDir("/")
        End If

        ' A failure to enter the folder is answered as "file does not exist", without logging.
        If Not ChilkatFTP.ChangeRemoteDir(ChilkatFTP_pfadname) Then
            ChilkatFTP_ExistsFile = False
        Else
            If ChilkatFTP.GetSizeByName(ChilkatFTP_Dateiname) < 0 Then
                ChilkatFTP_ExistsFile = False
            Else
                ChilkatFTP_ExistsFile = True
            End If
        End If

        '### Alles abgearbeitet, den Executestatus wieder auf FALSE:
        ChilkatFTP_EXECUTE = False


    End Function

    ''' <summary>
    ''' Renames a file inside the folder taken from the new name; the old name contributes only its
    ''' file name. So "a\alt.txt" → "b\neu.txt" renames "alt.txt" to "neu.txt" within "b". True
    ''' means RenameRemoteFile returned without throwing, because its Boolean result is not
    ''' inspected. An exception is logged with LastErrorText and gives False.
    ''' </summary>
    Function ChilKatFTP_RenameFile(ByVal AlterNameMitPfadangabe As String, ByVal NeuerNameMitPfadangabe As String) As Boolean

        '########### Pfad ohne datei und Dateiname ermitteln ...
        Dim ChilkatFTP_pfadname As String = Path.GetDirectoryName(NeuerNameMitPfadangabe)
        Dim ChilkatFTP_Dateiname As String = Path.GetFileName(NeuerNameMitPfadangabe)
        Dim ChilkatFTP_alterDateiname As String = Path.GetFileName(AlterNameMitPfadangabe)
        Dim FTPFolder_NachExists As String = ""

        FTPFolder_NachExists = ChilkatFTP.GetCurrentRemoteDir
        ChilkatFTP_pfadname = Replacestr(ChilkatFTP_pfadname, "\", "/")
        ChilkatFTP_Dateiname = Replacestr(ChilkatFTP_Dateiname, "\", "/")
        ChilkatFTP_alterDateiname = Replacestr(ChilkatFTP_alterDateiname, "\", "/")

        Dim WartezeitFürExecute As Integer = 0

        '###### Bis zu 5 Sekunden warten, wenn ChilkatFTP_Execute TRUE ist. Bei 10ms warten und max 500 Wiederholungen: 
        Do While ChilkatFTP_EXECUTE = True And WartezeitFürExecute < 500
            Threading.Thread.Sleep(10)
            WartezeitFürExecute += 1
        Loop

        '### Globale-Execute Variable setzen, sodass es zu keiner gegenseitigen Beinflussung kommen kann:
        ChilkatFTP_EXECUTE = True

        ' Same root reset as in ChilkatFTP_ExistsFile, so the relative change below starts from
        ' "/" whenever the session was elsewhere.
        If FTPFolder_NachExists <> ChilkatFTP_pfadname Then
            ChilkatFTP.ChangeRemoteDir("/")
        End If

        ' The flag is cleared before this early exit, so waiting callers are not held for the full
        ' 5 s.
        If Not ChilkatFTP.ChangeRemoteDir(ChilkatFTP_pfadname) Then
            ChilKatFTP_RenameFile = False
            '### Alles abgearbeitet, den Executestatus wieder auf FALSE:
            ChilkatFTP_EXECUTE = False
            Exit Function
        End If

        Try
            ChilkatFTP.RenameRemoteFile(ChilkatFTP_alterDateiname, ChilkatFTP_Dateiname)

        Catch ex As Exception
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry(ChilkatFTP.LastErrorText)
            End If
            ChilKatFTP_RenameFile = False
            ChilkatFTP_EXECUTE = False
            Exit Function
        End Try
        ChilKatFTP_RenameFile = True

        '### Alles abgearbeitet, den Executestatus wieder auf FALSE:
        ChilkatFTP_EXECUTE = False

    End Function

    ''' <summary>
    ''' Tests a folder by changing into it from the current remote directory, without first
    ''' returning to "/", so a relative name depends on where earlier calls left the session. On
    ''' success it returns to "/" and answers True even if that return fails, which is only logged.
    ''' On failure it stays where it was and answers False.
    ''' </summary>
    Function ChilKatFTP_ExistsDir(ByVal Pfadname As String) As Boolean

        Dim WartezeitFürExecute As Integer = 0

        '###### Bis zu 5 Sekunden warten, wenn ChilkatFTP_Execute TRUE ist. Bei 10ms warten und max 500 Wiederholungen: 
        Do While ChilkatFTP_EXECUTE = True And WartezeitFürExecute < 500
            Threading.Thread.Sleep(10)
            WartezeitFürExecute += 1
        Loop

        '### Globale-Execute Variable setzen, sodass es zu keiner gegenseitigen Beinflussung kommen kann:
        ChilkatFTP_EXECUTE = True

        If ChilkatFTP.ChangeRemoteDir(Pfadname) Then
            '### Zurück wieder ins Home:
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry("Ordner: " & Pfadname & " existiert", 10)
            End If
            If Not ChilkatFTP.ChangeRemoteDir("/") Then
                If Not IsNothing(Protokoll) Then
                    Protokoll.WriteErrorEntry("---Der Ordner: " & Pfadname & " existiert - es konnte aber nicht wieder einen Ordner höher gewechselt werden." & vbNewLine &
                                              ChilkatFTP.LastErrorText)
                End If
            End If
            ChilKatFTP_ExistsDir = True
        Else
            ChilKatFTP_ExistsDir = False
        End If

        '### Alles abgearbeitet, den Executestatus wieder auf FALSE:
        ChilkatFTP_EXECUTE = False

    End Function

    ''' <summary>
    ''' Uploads one local file. Missing remote folders are created when CreateDirs is True, and with
    ''' checksize the upload is skipped when a remote file of equal length exists. Order: check the
    ''' local file, reconnect if needed, record the size and reset the abort flag, split the
    ''' destination, wait for and take ChilkatFTP_EXECUTE, walk the folders from "/", compare sizes,
    ''' prepare an image preview, call PutFile, then log. Each return after taking the flag clears
    ''' it first.
    ''' </summary>
    Function ChilkatFTP_Uploadfile(ByVal Sourcefile As String, ByVal Destinationfile As String, Optional ByVal CreateDirs As Boolean = True, Optional checksize As Boolean = False) As Chilkat_Upload_Result

        Dim FTPFilename As String = "", Remotedir As String
        Dim success As Boolean = False
        Dim NeuerOrdnerAngelegt As Boolean = False

        ' Checked before connecting, so a missing source costs no network call and does not touch
        ' the busy flag.
        If Not File.Exists(Sourcefile) Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry("---Die Quelldatei: " & Sourcefile & " existiert nicht!")
            End If
            ChilkatFTP_Uploadfile = Chilkat_Upload_Result.sourcenotfound
            Exit Function
        End If

        '### Chilkat Handle wieder reinholen und für Upload initialisieren:
        Dim initializerror As String = ""

        If Not ChilkatFTP.IsConnected Then
            ' Passing Nothing gives an access structure whose fields are all Nothing, so the reset
            ' reconnects with the credentials already stored on ChilkatFTP.
            initializerror = ChilkatFtp_Verbindung_Aufbauen(True, Nothing)
        End If

        If initializerror <> "" Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry("---Fehler beim Versuch die FTP Verbindung aufzubauen.")
            End If
            ChilkatFTP_Uploadfile = Chilkat_Upload_Result.error
            Exit Function
        End If

        ' Stored before the transfer starts, because OnBeginUploadFile reads it as the total when
        ' args.NumBytes is 0 and the checksize test reuses it.
        ChilKatFTP_Filesize = FileLen(Sourcefile)  '### <!!> für die Anzeige bei Chilkat. 
        Chilkatftp_AbortButtonPressed = False

        '############## Das Hächen durch ein / ersetzen (Ordner abtrennung) und Dateinamen extrahieren:
        Destinationfile = Replacestr(Destinationfile, "\", "/")

        ' Example: "archiv\kunde\bild.jpg" becomes "archiv/kunde/bild.jpg", which splits into
        ' "archiv", "kunde" and "bild.jpg". FTPFilename is "bild.jpg", and the last slot is
        ' blanked so the folder walk sees only folders. A leading "/" yields an empty first slot,
        ' which the walk skips. Split returns at least one element, so the Length guard holds
        ' whenever a string is given.
        Dim Destinationfolder() As String = Destinationfile.Split("/"c)
        If Destinationfolder.Length > 0 Then
            FTPFilename = Destinationfolder(Destinationfolder.Length - 1)
            Destinationfolder(Destinationfolder.Length - 1) = ""
        End If
        '##############################

        Dim WartezeitFürExecute As Integer = 0
        '###### Bis zu 5 Sekunden warten, wenn ChilkatFTP_Execute TRUE ist. Bei 10ms warten und max 500 Wiederholungen: 
        Do While ChilkatFTP_EXECUTE = True And WartezeitFürExecute < 500
            Threading.Thread.Sleep(10)
            WartezeitFürExecute += 1
        Loop
        '### Globale-Execute Variable setzen, sodass es zu keiner gegenseitigen Beinflussung kommen kann:
        ChilkatFTP_EXECUTE = True

        '######################## Den richtigen Ordner ermitteln und dort hinwechseln und wenn noch nicht vorhanden, anlegen:
        Remotedir = ChilkatFTP.GetCurrentRemoteDir

        ' GetDirectoryName returns a backslash path on Windows, hence the second conversion: for
        ' "archiv/kunde/bild.jpg" the current folder is compared with "archiv/kunde". When the two
        ' match, no folder walk happens and the upload goes into the current folder.
        If Remotedir <> Replace(Path.GetDirectoryName(Destinationfile), "\", "/") Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry("---Der aktuelle Ordner: " & Remotedir & " unterscheidet sich vom gewünschten Zielordner: " & Replace(Path.GetDirectoryName(Destinationfile), "\", "/") & " - es wird ins Hauptverzeichnis gewechselt.", 10)
            End If

            ' The walk starts from "/" and descends one segment at a time, so each ChangeRemoteDir
            ' is relative to the one before it.
            success = ChilkatFTP.ChangeRemoteDir("/")
            NeuerOrdnerAngelegt = False
            For i = 0 To Destinationfolder.Length - 1
                If Destinationfolder(i) <> "" Then
                    ' A failed change is read as "folder missing". With CreateDirs the folder is
                    ' created and then entered; otherwise the upload ends with error.
                    success = ChilkatFTP.ChangeRemoteDir(Destinationfolder(i))
                    If Not success Then
                        '### Existiert der Ordner noch nicht, dann muss er eingerichtet werden
                        '### Ordner anlegen
                        Meldung = "---Versuch in Ordner: " & Destinationfolder(i) & " zu wechseln hat nicht funktioniert."
                        Meldung = Meldung & vbNewLine & ChilkatFTP.LastErrorText
                        If Not IsNothing(Protokoll) Then
                            Protokoll.WriteEntry(Meldung, 10)
                        End If

                        If CreateDirs = True Then
                            success = ChilkatFTP.CreateRemoteDir(Destinationfolder(i))
                            If Not success Then
                                Meldung = "---Den Ordner: " & Destinationfolder(i) & " (vom Pfad: " & Destinationfile &
                                     ") gibt es nicht - er konnte aber nicht angelegt werden." & vbNewLine
                                Meldung = Meldung & ChilkatFTP.LastErrorText
                                If Not IsNothing(Protokoll) Then
                                    Protokoll.WriteErrorEntry(Meldung)
                                End If
                                ChilkatFTP_EXECUTE = False
                                ChilkatFTP_Uploadfile = Chilkat_Upload_Result.error
                                Exit Function
                            Else
                                Meldung = "---Der Ordner: " & Destinationfolder(i) & " (vom Pfad: " & Destinationfile & ") wurde angelegt."
                                If Not IsNothing(Protokoll) Then
                                    Protokoll.WriteEntry(Meldung, 10)
                                End If
                                ' Remembered so the size check below is skipped, since a folder
                                ' created just now cannot already hold the file.
                                NeuerOrdnerAngelegt = True
                                success = ChilkatFTP.ChangeRemoteDir(Destinationfolder(i))
                                If Not success Then
                                    Meldung = "---Den Ordner: " & Destinationfolder(i) & " (vom Pfad: " & Destinationfile & ") gab es nicht - er sollte angelegt werden, konnte aber nicht angelegt werden."
                                    Meldung = Meldung & ChilkatFTP.LastErrorText
                                    If Not IsNothing(Protokoll) Then
                                        Protokoll.WriteErrorEntry(Meldung)
                                    End If
                                    ChilkatFTP_EXECUTE = False
                                    ChilkatFTP_Uploadfile = Chilkat_Upload_Result.error
                                    Exit Function
                                Else

                                    Meldung = "---Nun konnte erfolgreich in den Ordner gewechselt werden."
                                    If Not IsNothing(Protokoll) Then
                                        Protokoll.WriteEntry(Meldung, 10)
                                    End If
                                End If
                            End If
                        Else
                            Meldung = "---Den Ordner: " & Destinationfolder(i) & " (vom Pfad: " & Destinationfile &
                                 ") gibt es nicht - er soll aber auch nicht angelegt werden." & vbNewLine
                            Meldung = Meldung & ChilkatFTP.LastErrorText
                            If Not IsNothing(Protokoll) Then
                                Protokoll.WriteErrorEntry(Meldung)
                            End If
                            ChilkatFTP_EXECUTE = False
                            ChilkatFTP_Uploadfile = Chilkat_Upload_Result.error
                            Exit Function
                        End If
                    Else
                        If Not IsNothing(Protokoll) Then
                            Protokoll.WriteEntry("---Versuch in Ordner: " & Destinationfolder(i) & " zu wechseln hat funktioniert.", 10)
                        End If

                    End If
                End If

            Next
        End If

        ' RestartNext False makes the next transfer start from byte 0 instead of resuming a
        ' partial file.
        ChilkatFTP.RestartNext = False
        If checksize = True And NeuerOrdnerAngelegt = False Then
            '### Nur nachsehen wenn kein neuer Ordner angelegt wurde.
            '### Prüfen, ob sich die Datei im FTP befindet und wenn ja, ob die gleiche Größe hat, dann abbrechen.
            Dim LokaleGroese As Long = ChilKatFTP_Filesize
            ' GetSizeByName64 reports a negative value when the file is absent, so only a real
            ' equal length matches. A local 2048 and a remote 2048 return existing; a remote -1
            ' goes on with the upload.
            Dim FTPGröße As Long = ChilkatFTP.GetSizeByName64(FTPFilename)
            If LokaleGroese = FTPGröße Then
                '# Datei noch mit der Gleichen Größe in den Directory.
                '# Es ist anzunehmen, dass die gleiche Datei wieder übertragen werden soll, daher Upload abbrechen
                Meldung = "---FTPUPload: Datei lokal und auf dem FTP  in gleicher Größe vorhanden: " & LokaleGroese.ToString
                If Not IsNothing(Protokoll) Then
                    Protokoll.WriteEntry(Meldung, 999)
                End If
                If Not IsNothing(Protokoll) Then
                    Protokoll.WriteEntry("---FTPUPload: (" & Sourcefile & ") -> (" & ChilkatFTP.GetCurrentRemoteDir & "/" & FTPFilename & ")", 10)
                End If
                ChilkatFTP_EXECUTE = False
                ChilkatFTP_Uploadfile = Chilkat_Upload_Result.existing
                Exit Function
            Else
                ' A differing positive remote size is only logged, and the upload then proceeds
                ' under the same name.
                If FTPGröße > 0 Then
                    Meldung = "---lokale Dateigröße: " & LokaleGroese.ToString & " <-> FTP Dateigröße:" & FTPGröße
                    If Not IsNothing(Protokoll) Then
                        Protokoll.WriteEntry(Meldung, 10)
                    End If
                End If
            End If
        End If


        '### Falls ein Bild im PNG, GIF, JPG Format hochgeladen wird, dann auch noch
        '### ChilkatFTP_FTPIMGStream zuweisen.
        If FTPStatusAnzeigen = True And (Sourcefile.ToLower.EndsWith(".jpg") Or
                                                 Sourcefile.ToLower.EndsWith(".png") Or
                                                 Sourcefile.ToLower.EndsWith(".gif")) Then
            ' The extension test is case-insensitive through ToLower, and a preview is prepared
            ' only when the progress window will be shown.
            Try
                Dim ChilkatFTP_FTPIMGStream_FileStream As System.IO.FileStream
                ChilkatFTP_FTPIMGStream_FileStream =
                IO.File.Open(Sourcefile, IO.FileMode.Open)
                ' Copying into a new Bitmap detaches the picture from the stream, which GDI+
                ' otherwise needs open for an Image loaded from a stream; only after that is the
                ' file stream closed. Any load error simply leaves no preview.
                ChilkatFTP_FTPIMGStream =
                      New System.Drawing.Bitmap(System.Drawing.Image.FromStream(ChilkatFTP_FTPIMGStream_FileStream))
                ChilkatFTP_FTPIMGStream_FileStream.Close()
            Catch exarg As Exception
                ChilkatFTP_FTPIMGStream = Nothing
            End Try
        End If

        '### Hochladen ...
        ChilkatFTP.RestartNext = False

        Try
            ' PutFile writes FTPFilename into the current remote folder reached above. The
            ' module's event handlers receive progress and abort callbacks while it runs; an
            ' exception is logged with both names.
            success = ChilkatFTP.PutFile(Sourcefile, FTPFilename)
        Catch ex As Exception
            Meldung = "Ein Fehler ist bei FTPPutfile aufgetreten: " & ex.Message & vbNewLine
            Meldung = Meldung & "Quelle: " & Sourcefile & vbNewLine
            Meldung = Meldung & "Ziel: " & FTPFilename
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry(Meldung)
            End If
        End Try

        ' Cleared after every attempt, so a later non-image upload does not show an old picture.
        ChilkatFTP_FTPIMGStream = Nothing

        If success <> True Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry(ChilkatFTP.LastErrorText)
            End If
            ChilkatFTP_EXECUTE = False
            ChilkatFTP_Uploadfile = Chilkat_Upload_Result.error
            Exit Function
        End If

        Meldung = "---Datei wurde hochgeladen von: " & Sourcefile & vbNewLine & "----- nach: " & ChilkatFTP.GetCurrentRemoteDir & " - " & FTPFilename
        If Not IsNothing(Protokoll) Then
            Protokoll.WriteEntry(Meldung, 10)
        End If
        ChilkatFTP_EXECUTE = False
        ChilkatFTP_Uploadfile = Chilkat_Upload_Result.success

    End Function

    ''' <summary>
    ''' Raised by the component at the HeartbeatMs interval (100 ms, set at unlock) during long
    ''' operations. An abort that is already requested gets logged. A pending button press becomes
    ''' args.Abort once and the flag is reset, so one click cancels one transfer. DoEvents pumps the
    ''' message loop so the window stays responsive and a click on the abort button can be processed
    ''' during the transfer.
    ''' </summary>
    Private Sub Chilkatftp_OnAbortCheck(ByVal sender As Object, ByVal args As Chilkat.AbortCheckEventArgs) Handles ChilkatFTP.OnAbortCheck
        If args.Abort = True Then
            Meldung = "---Die Kommunikation mit dem FTP Server wurde abgebrochen."
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry(Meldung)
            End If
        End If

        If Chilkatftp_AbortButtonPressed = True Then
            Chilkatftp_AbortButtonPressed = False
            args.Abort = True
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Logs the download, then either closes a visible progress window (status display off) or
    ''' prepares it. Preparing means setting the start time for estimates, showing the form topmost,
    ''' placing it at the saved or default position, resetting labels and height, setting the title
    ''' from the file extension and hiding the cancel button.
    ''' </summary>
    Private Sub Chilkatftp_OnBeginDownloadFile(ByVal sender As Object, ByVal args As Chilkat.FtpTreeEventArgs) Handles ChilkatFTP.OnBeginDownloadFile

        If Not IsNothing(Protokoll) Then
            Protokoll.WriteEntry("---Chilkat Download: " & args.Path, 10)
        End If

        If FTPStatusAnzeigen = False Then
            Try
                If FrmChilkat.Visible = True Then
                    FrmChilkat.Visible = False
                    FrmChilkat.Hide()
                    FrmChilkat.Close()
                End If
            Catch ex As Exception
            End Try
        Else
            ChilkatFTP_Startzeit = Now()
            Try
                FrmChilkat.Show()
            Catch ex As Exception
            End Try

            Try
                FrmChilkat.FrmChilkatSetTopMost()
            Catch ex As Exception
            End Try

            ' On first use a default position is computed: vertically centred minus 65 and flush
            ' with the right edge. With a 1920 × 1040 working area and a form 300 pixels wide, Top
            ' = 1040 / 2 − 65 = 455 and Left = 1920 − 300 = 1620. Both then stay in the module
            ' fields for later windows.
            If FrmChilkatLocationTop < 0 Or FrmChilkatLocationLeft < 0 Then
                Dim Bildschirmbreite As Integer = Screen.PrimaryScreen.WorkingArea.Width
                FrmChilkatLocationTop = (Screen.PrimaryScreen.WorkingArea.Height / 2) - 65
                FrmChilkatLocationLeft = Bildschirmbreite - FrmChilkat.Width
            End If

            Try
                If FrmChilkatLocationTop >= 0 Then
                    FrmChilkat.Top = FrmChilkatLocationTop
                End If
                If FrmChilkatLocationLeft >= 0 Then
                    FrmChilkat.Left = FrmChilkatLocationLeft
                End If
            Catch ex As Exception
            End Try

            Try
                ' args.NumBytes 0 means the component gave no size, so the value recorded by the
                ' upload path is used instead. The label keeps the form "0 / total" that the rate
                ' handlers parse.
                If args.NumBytes = 0 Then
                    FrmChilkat.lblDateiFortschritt.Text = "0 / " & ChilKatFTP_Filesize.ToString
                Else
                    FrmChilkat.lblDateiFortschritt.Text = "0 / " & args.NumBytes.ToString
                End If
                FrmChilkat.lblSpeed.Text = "0 KByte/s"
                FrmChilkat.lblTimeLeft.Text = ""
                FrmChilkat.Height = 130
            Catch ex As Exception
            End Try

            '### Die Endung der Datei extrahieren:
            Try
                ' GetExtension gives for example ".PDF" after ToUpper, and the dot is stripped for
                ' the title "(PDF) Download...". A name without an extension gives an empty string
                ' and "() Download...".
                Dim FileEndung As String = StringNOTDBNull(System.IO.Path.GetExtension(args.Path).ToUpper, "")
                If Left(FileEndung, 1) = "." Then
                    FileEndung = FileEndung.Substring(1)
                End If
                FrmChilkat.Text = "(" & FileEndung & ") Download..."
                FrmChilkat.cmdAbbruch.Visible = False
            Catch ex As Exception
            End Try


            Try
                FrmChilkat.PBFortschritt.Visible = True
                FrmChilkat.Visible = True
                FrmChilkat.BringToFront()
                FrmChilkat.Refresh()
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Same window setup as for downloads, plus a preview. Image uploads show
    ''' ChilkatFTP_FTPIMGStream at height 253, PDFs show the first ImageList image, and everything
    ''' else uses the compact height 130. The cancel button is not touched here, whereas the
    ''' download handler hides it.
    ''' </summary>
    Private Sub Chilkatftp_OnBeginUploadFile(ByVal sender As Object, ByVal args As Chilkat.FtpTreeEventArgs) Handles ChilkatFTP.OnBeginUploadFile
        Dim FileEndung As String = ""

        If Not IsNothing(Protokoll) Then
            Protokoll.WriteEntry("---Chilkat Upload: " & args.Path, 10)
        End If

        If FTPStatusAnzeigen = False Then
            Try
                If FrmChilkat.Visible = True Then
                    FrmChilkat.Visible = False
                    FrmChilkat.Hide()
                    FrmChilkat.Close()
                End If
            Catch ex As Exception
            End Try
        Else
            ChilkatFTP_Startzeit = Now()
            Try
                FrmChilkat.Show()
            Catch ex As Exception
            End Try

            Try
                FrmChilkat.FrmChilkatSetTopMost()
            Catch ex As Exception
            End Try

            If FrmChilkatLocationTop < 0 Or FrmChilkatLocationLeft < 0 Then
                Dim Bildschirmbreite As Integer = Screen.PrimaryScreen.WorkingArea.Width
                FrmChilkatLocationTop = (Screen.PrimaryScreen.WorkingArea.Height / 2) - 65
                FrmChilkatLocationLeft = Bildschirmbreite - FrmChilkat.Width
            End If

            Try
                If FrmChilkatLocationTop >= 0 Then
                    FrmChilkat.Top = FrmChilkatLocationTop
                End If
                If FrmChilkatLocationLeft >= 0 Then
                    FrmChilkat.Left = FrmChilkatLocationLeft
                End If
            Catch ex As Exception
            End Try

            Try
                If args.NumBytes = 0 Then
                    FrmChilkat.lblDateiFortschritt.Text = "0 / " & ChilKatFTP_Filesize.ToString
                Else
                    FrmChilkat.lblDateiFortschritt.Text = "0 / " & args.NumBytes.ToString
                End If
                FrmChilkat.lblSpeed.Text = "0 KByte/s"
                FrmChilkat.lblTimeLeft.Text = ""
            Catch ex As Exception
            End Try

            '### Die Endung der Datei extrahieren:
            Try
                FileEndung = StringNOTDBNull(System.IO.Path.GetExtension(args.Path).ToUpper, "")
                If Left(FileEndung, 1) = "." Then
                    FileEndung = FileEndung.Substring(1)
                End If
                FrmChilkat.Text = "(" & FileEndung & ") Upload..."
            Catch ex As Exception
            End Try

            ' Compares the upper-cased extension. When the upload path could not load the picture
            ' and left Nothing, the compact layout is used.
            If FileEndung = "JPG" Or FileEndung = "PNG" Or FileEndung = "GIF" Then
                Try
                    If Not IsNothing(ChilkatFTP_FTPIMGStream) Then
                        FrmChilkat.Height = 253
                        FrmChilkat.PicBoxUpload.Image = ChilkatFTP_FTPIMGStream
                        FrmChilkat.PicBoxUpload.Refresh()
                    Else
                        FrmChilkat.Height = 130
                    End If
                Catch ex As Exception
                    FrmChilkat.Height = 130
                End Try

            ElseIf FileEndung = "PDF" Then
                Try
                    FrmChilkat.Height = 253
                    FrmChilkat.PicBoxUpload.Image = FrmChilkat.ImageList.Images(0)
                    FrmChilkat.PicBoxUpload.Refresh()
                Catch ex As Exception
                    FrmChilkat.Height = 130
                End Try
            Else
                Try
                    FrmChilkat.Height = 130
                Catch ex As Exception
                End Try
            End If


            Try
                FrmChilkat.PBFortschritt.Visible = True
                FrmChilkat.Visible = True
                FrmChilkat.BringToFront()
                FrmChilkat.Refresh()
            Catch ex As Exception
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Logs the byte count and always closes the window, regardless of FTPStatusAnzeigen. Each step
    ''' has its own Try, so one failure does not skip the others.
    ''' </summary>
    Private Sub Chilkatftp_OnEndDownloadFile(ByVal sender As Object, ByVal args As Chilkat.FtpTreeEventArgs) Handles ChilkatFTP.OnEndDownloadFile

        Meldung = "---Chilkat: " & args.NumBytes.ToString & " Bytes heruntergeladen nach: " & args.Path
        If Not IsNothing(Protokoll) Then
            Protokoll.WriteEntry(Meldung, 999)
        End If

        Try
            FrmChilkat.Visible = False
        Catch ex As Exception
        End Try
        Try
            FrmChilkat.Hide()
        Catch ex As Exception
        End Try
        Try
            FrmChilkat.Close()
        Catch ex As Exception
        End Try

        Exit Sub

    End Sub

    ''' <summary>
    ''' Mirror of the download end handler for uploads; it closes the window even if it was never
    ''' shown.
    ''' </summary>
    Private Sub Chilkatftp_OnEndUploadFile(ByVal sender As Object, ByVal args As Chilkat.FtpTreeEventArgs) Handles ChilkatFTP.OnEndUploadFile

        Meldung = "---Chilkat: " & args.NumBytes.ToString & " Bytes hochgeladen."
        If Not IsNothing(Protokoll) Then
            Protokoll.WriteEntry(Meldung, 999)
        End If

        Try
            FrmChilkat.Visible = False
        Catch ex As Exception
        End Try
        Try
            FrmChilkat.Hide()
        Catch ex As Exception
        End Try
        Try
            FrmChilkat.Close()
        Catch ex As Exception
        End Try


        Exit Sub

    End Sub

    ''' <summary>
    ''' Recovers the total from the label text after "/": "0 / 5000" gives " 5000", which converts
    ''' to 5000, and the label becomes for example "1200 / 5000". If the label holds no "/", InStr
    ''' gives 0, Mid returns the whole text, the conversion fails and the Try skips the update.
    ''' </summary>
    Private Sub Chilkatftp_OnDownloadRate(ByVal sender As Object, ByVal args As Chilkat.DataRateEventArgs) Handles ChilkatFTP.OnDownloadRate

        If FTPStatusAnzeigen = False Then
            Exit Sub
        End If

        Try
            Dim Gesamtdateigroesse As Long = Mid(FrmChilkat.lblDateiFortschritt.Text, InStr(FrmChilkat.lblDateiFortschritt.Text, "/") + 1)
            FrmChilkat.lblDateiFortschritt.Text = args.ByteCount.ToString & " / " & Gesamtdateigroesse.ToString
            FrmChilkat.lblSpeed.Text = BytesToKilobytes(args.BytesPerSec).ToString & " KB/s"
            FrmChilkat.Refresh()
        Catch ex As Exception
        End Try

        Exit Sub

    End Sub

    ''' <summary>
    ''' Same parsing for uploads. It relies on the begin-upload handler having written "0 / total"
    ''' into the label.
    ''' </summary>
    Private Sub Chilkatftp_OnUploadRate(ByVal sender As Object, ByVal args As Chilkat.DataRateEventArgs) Handles ChilkatFTP.OnUploadRate

        If FTPStatusAnzeigen = False Then
            Exit Sub
        End If

        Try
            Dim Gesamtdateigroesse As Long = Mid(FrmChilkat.lblDateiFortschritt.Text, InStr(FrmChilkat.lblDateiFortschritt.Text, "/") + 1)
            FrmChilkat.lblDateiFortschritt.Text = args.ByteCount.ToString & " / " & Gesamtdateigroesse.ToString
            FrmChilkat.lblSpeed.Text = BytesToKilobytes(args.BytesPerSec).ToString & " KB/s"
            FrmChilkat.Refresh()
        Catch ex As Exception
        End Try

        Exit Sub

    End Sub

    ''' <summary>
    ''' Reads a detailed LIST of the folder URI through FtpWebRequest and parses Unix-style lines.
    ''' Entries starting with "d" and ending in "." are skipped, and lines starting with "-" are
    ''' files. For "-rw-r--r-- 1 user group 1234 ... 12:34 file.txt", the name starts four
    ''' characters after the last ":" and gives "file.txt". The size is the first number after the
    ''' column that follows the given user name, giving 1234. Errors show a message box, and the
    ''' function returns True in every case.
    ''' </summary>
    Function Net_FTPGetDirectoryList(ByVal ulp As Chilkat_FTPZugang_Struktur) As Boolean

        Dim ftpReader As StreamReader = Nothing
        Dim Zugangsdaten As New NetworkCredential(ulp.FTP_Benutzername, ulp.FTP_Kennwort)

        Try
            Dim ftpRequest As FtpWebRequest = WebRequest.Create(ulp.FTP_Ordneradresse)
            ftpRequest.Credentials = Zugangsdaten
            ftpRequest.Method = WebRequestMethods.Ftp.ListDirectoryDetails
            Dim ftpResponse As FtpWebResponse = ftpRequest.GetResponse()
            ftpReader = New StreamReader(ftpResponse.GetResponseStream())

            While ftpReader.Peek <> -1
                Dim Line As String = ftpReader.ReadLine()

                If Not (Line.ToLower.StartsWith("d", StringComparison.InvariantCulture) And Line.EndsWith(".", StringComparison.InvariantCulture)) Then
                    If Line.ToLower.StartsWith("-", StringComparison.InvariantCulture) Then
                        '## Da Windows offensichtlich die IP einträgt, Kundennamen rausholen (ist der Benutzername):
                        '## Vom benutzername bis bei jedem space ein erkennungsmerkmal für eine spalte ist.

                        Dim Dateiname As String = Line.Substring(InStrRev(Line, ":") + 3).TrimStart()
                        Dim NachBenutzername As String = Mid(Line, InStr(Line, ulp.FTP_Benutzername) + Len(ulp.FTP_Benutzername) + 1)
                        Dim AbDateigröße As String = Trim(Mid(NachBenutzername, InStr(NachBenutzername, " ")))
                        Dim Dateigröße As Long = CLng(Left(AbDateigröße, InStr(AbDateigröße, " ") - 1))

                    End If

                End If

            End While

        Catch ex As UriFormatException
            MsgBox(ex.Message)
        Catch ex As WebException
            MsgBox(ex.Message)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If Not ftpReader Is Nothing Then
                ftpReader.Close()
            End If
        End Try

        Net_FTPGetDirectoryList = True

    End Function

    ''' <summary>
    ''' Asks the server for the file's modification time through FtpWebRequest.GetDateTimestamp and
    ''' returns FtpWebResponse.LastModified. Any failure is logged at level 999 and returns the
    ''' fallback parsed in the first line, so callers compare against that value instead of catching
    ''' an exception.
    ''' </summary>
    Function NET_FTPGetTimeDate(ByVal Benutzername As String, ByVal Kennwort As String, ByVal FTPLink As String) As DateTime

        NET_FTPGetTimeDate = CDate("01.01.1900 00:00:00")

        Try
            Dim ftpRequest As FtpWebRequest
            ftpRequest = DirectCast(FtpWebRequest.Create(FTPLink), FtpWebRequest)
            ftpRequest.Credentials = New NetworkCredential(Benutzername, Kennwort)
            ftpRequest.Method = WebRequestMethods.Ftp.GetDateTimestamp
            Dim ftpDate As FtpWebResponse = ftpRequest.GetResponse()
            NET_FTPGetTimeDate = ftpDate.LastModified
            ftpDate.Close()

        Catch ex As Exception
            Meldung = "---Die Uhrzeit der FTP Datei: " & FTPLink & " konnte nicht erkannt werden. " & ex.Message
            Try
                If Not IsNothing(Protokoll) Then
                    Protokoll.WriteEntry(Meldung, 999)
                End If
            Catch ex2 As Exception
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Returns the size of a remote file, or -1 when the folder cannot be entered. Example:
    ''' "ordner\datei.txt" gives file "datei.txt" and folder "ordner"; if the session is elsewhere,
    ''' it goes to "/" and then into "ordner". GetSizeByName gives a negative value for a missing
    ''' file, and the result is a 32-bit Integer.
    ''' </summary>
    Function ChilkatFTP_GetFileSize(ByVal FTPDateiname_komplett As String) As Integer

        Dim Fehler As Boolean = False
        Dim FTPAktuellerOrdner As String = ChilkatFTP.GetCurrentRemoteDir()

        FTPDateiname_komplett = Replacestr(FTPDateiname_komplett, "\", "/")
        Dim FTPDateiname As String = System.IO.Path.GetFileName(FTPDateiname_komplett)
        Dim Pfadname As String = System.IO.Path.GetDirectoryName(FTPDateiname_komplett)
        Pfadname = Replacestr(Pfadname, "\", "/")
        Dim Dateigröße As Integer

        Dim WartezeitFürExecute As Integer = 0
        '###### Bis zu 5 Sekunden warten, wenn ChilkatFTP_Execute TRUE ist. Bei 10ms warten und max 500 Wiederholungen: 
        Do While ChilkatFTP_EXECUTE = True And WartezeitFürExecute < 500
            Threading.Thread.Sleep(10)
            WartezeitFürExecute += 1
        Loop
        '### Globale-Execute Variable setzen, sodass es zu keiner gegenseitigen Beinflussung kommen kann:
        ChilkatFTP_EXECUTE = True

        ' Compares against the converted folder name. When the two are equal, the file is looked
        ' up in the current folder without any directory change.
        If FTPAktuellerOrdner <> Pfadname Then
            '### Nur wechseln wenn wir tatsächlich nicht im passenden Ordner sind
            If Not ChilkatFTP.ChangeRemoteDir("/") Then
                Meldung = "---Ein Fehler ist aufgetreten bei GetFileSize und dem Versuch auf den Home-Ordner zu wechseln:" & ChilkatFTP.LastErrorText
                If Not IsNothing(Protokoll) Then
                    Protokoll.WriteErrorEntry(Meldung)
                End If
                Fehler = True
            Else
                If Not ChilkatFTP.ChangeRemoteDir(Pfadname) Then
                    Meldung = "---Ein Fehler ist aufgetreten bei GetFileSize und dem Versuch auf den " & Pfadname & " Ordner zu wechseln:" & ChilkatFTP.LastErrorText
                    Fehler = True
                End If
            End If
        End If

        If Fehler = False Then
            Dateigröße = ChilkatFTP.GetSizeByName(FTPDateiname)
        Else
            Dateigröße = -1
        End If

        '### Alles abgearbeitet, den Executestatus wieder auf FALSE:
        ChilkatFTP_EXECUTE = False

        Return Dateigröße

    End Function

    '############# Direktverzeichnis anzeigen
    Function ChilkatFTP_GetDirList(ByVal FTPPfadname As String) As List(Of Chilkat_FTPDatei_struktur)

        ' Lists one remote folder as Chilkat_FTPDatei_struktur values, and an empty or blank path
        ' means "/". The session goes to "/" and then into the folder only when the current folder
        ' differs; a failure there returns an empty list. Each entry records the folder,
        ' "folder/name", the name, the directory flag, permissions, modification time and 64-bit
        ' size.
        Dim ChilkatFTPDatei As Chilkat_FTPDatei_struktur
        Dim FTPListe As New List(Of Chilkat_FTPDatei_struktur)

        '### Die Liste sicherstellen, dass sie leer ist, sonst Netzwerktraffic unnötig:
        FTPListe.Clear()

        ' Nothing resets the structure to its default values. It is reused for every entry, but
        ' List.Add stores a copy of the value, so later iterations do not alter entries already
        ' added.
        ChilkatFTPDatei = Nothing

        Dim FTPAktuellerOrdner As String = ""

        If FTPPfadname.Trim = "" Then
            '## Wenn es ein leerer String ist, dann wechseln wir auf den root-ordner
            FTPPfadname = "/"
        End If

        Try
            ' An exception here leaves FTPAktuellerOrdner as "", which forces the change through
            ' "/".
            FTPAktuellerOrdner = ChilkatFTP.GetCurrentRemoteDir()
        Catch ex As Exception
        End Try

        If FTPAktuellerOrdner <> FTPPfadname Then
            '### Nur wechseln wenn wir tatsächlich nicht im passenden Ordner sind
            If Not ChilkatFTP.ChangeRemoteDir("/") Then
                Meldung = "---Ein Fehler ist aufgetreten bei ChilkatFTP_GetDirList und dem Versuch auf den Home-Ordner zu wechseln:" & ChilkatFTP.LastErrorText
                If Not IsNothing(Protokoll) Then
                    Protokoll.WriteErrorEntry(Meldung)
                End If
                Return FTPListe
            Else
                If Not ChilkatFTP.ChangeRemoteDir(FTPPfadname) Then
                    Meldung = "---Ein Fehler ist aufgetreten bei ChilkatFTP_GetDirList und dem Versuch auf den " & FTPPfadname & " Ordner zu wechseln:" & ChilkatFTP.LastErrorText
                    If Not IsNothing(Protokoll) Then
                        Protokoll.WriteErrorEntry(Meldung)
                    End If
                    Return FTPListe
                End If
            End If
        End If

        ' GetDirCount lists the current remote folder. A negative count is logged and yields an
        ' empty list, and a count of 0 also yields an empty list.
        Dim ChilkatFTP_AnzahlDateien As Integer = ChilkatFTP.GetDirCount()

        If IsNothing(ChilkatFTP_AnzahlDateien) Then
            Try
                If Not IsNothing(Protokoll) Then
                    Protokoll.WriteErrorEntry(ChilkatFTP.LastErrorText)
                End If
            Catch ex As Exception
            End Try
        ElseIf ChilkatFTP_AnzahlDateien < 0 Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry(ChilkatFTP.LastErrorText)
            End If
        Else
            FTPListe.Clear()

            If ChilkatFTP_AnzahlDateien > 0 Then
                For i = 0 To (ChilkatFTP_AnzahlDateien - 1)

                    ' With FTPPfadname "/daten" and entry "a.txt", FullFileName becomes
                    ' "/daten/a.txt".
                    ChilkatFTPDatei.Pathname = FTPPfadname
                    ChilkatFTPDatei.FullFileName = FTPPfadname & "/" & ChilkatFTP.GetFilename(i)
                    ChilkatFTPDatei.Filename = ChilkatFTP.GetFilename(i)

                    If ChilkatFTP.GetIsDirectory(i) = True Then
                        ChilkatFTPDatei.IsDirectory = True
                    Else
                        ChilkatFTPDatei.IsDirectory = False
                    End If

                    ChilkatFTPDatei.Permissions = ChilkatFTP.GetPermissions(i)
                    ChilkatFTPDatei.LastWriteTime = ChilkatFTP.GetLastModifiedTime(i)
                    ChilkatFTPDatei.FileLength = ChilkatFTP.GetSize64(i)

                    '### Dafür sorgen, dass nur eindeutige Ergebisse vorhanden sind:
                    If Not FTPListe.Contains(ChilkatFTPDatei) Then
                        ' Duplicates are suppressed on all fields, so two entries with the same
                        ' name but different data are both kept.
                        FTPListe.Add(ChilkatFTPDatei)
                    End If
                Next
            End If
        End If

        Return FTPListe

    End Function

    '############# Direktverzeichnis und Unterverzeichnis anzeigen
    Function ChilkatFTP_GetFileAndDirList(ByVal Pfadname As String, Optional ByVal Rekursiv As Boolean = False) As List(Of String)

        ' Returns "folder/name" strings for a remote folder and descends into subfolders when
        ' Rekursiv is True. It changes into Pfadname from the current folder without first going
        ' to "/", and does not use ChilkatFTP_EXECUTE. Example: Pfadname "/a" holding file "x" and
        ' folder "b" with file "y" gives "/a/x", "/a/b" and "/a/b/y", in listing order.
        Dim FTPListe As New List(Of String)

        '### Die Liste sicherstellen, dass sie leer ist, sonst Netzwerktraffic unnötig:
        FTPListe.Clear()

        If Pfadname.Trim = "" Then
            '## Wenn es ein leerer String ist, dann wechseln wir auf den root-ordner
            Pfadname = "/"
        End If

        If Not ChilkatFTP.ChangeRemoteDir(Pfadname) Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry("---ChilkatFTP_GetFileAndDirList:" & ChilkatFTP.LastErrorText)
            End If
            Return FTPListe
        End If

        Dim ChilkatFTP_AnzahlDateien As Integer = ChilkatFTP.GetDirCount()

        If IsNothing(ChilkatFTP_AnzahlDateien) Then
            Try
                If Not IsNothing(Protokoll) Then
                    Protokoll.WriteErrorEntry(ChilkatFTP.LastErrorText)
                End If
            Catch ex As Exception
            End Try
        ElseIf ChilkatFTP_AnzahlDateien < 0 Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry(ChilkatFTP.LastErrorText)
            End If
        Else

            If ChilkatFTP_AnzahlDateien > 0 Then

                For i = 0 To (ChilkatFTP_AnzahlDateien - 1)

                    ' Re-entering Pfadname on every pass restores the folder after a recursive
                    ' call has moved the session into a subfolder. If that fails, the loop stops
                    ' and returns what was collected so far.
                    If Not ChilkatFTP.ChangeRemoteDir(Pfadname) Then
                        If Not IsNothing(Protokoll) Then
                            Protokoll.WriteErrorEntry("---ChilkatFTP_GetFileAndDirList:" & ChilkatFTP.LastErrorText)
                        End If
                        Exit For
                    End If

                    If Not FTPListe.Contains(Pfadname & "/" & ChilkatFTP.GetFilename(i)) Then
                        FTPListe.Add(Pfadname & "/" & ChilkatFTP.GetFilename(i))
                    End If

                    If ChilkatFTP.GetIsDirectory(i) Then
                        If Rekursiv Then
                            ' The recursive call's list is appended with AddRange, which bypasses
                            ' the Contains check used at this level.
                            FTPListe.AddRange(ChilkatFTP_GetFileAndDirList(Pfadname & "/" & ChilkatFTP.GetFilename(i), True))
                        End If
                    End If
                Next
            End If
        End If

        ChilkatFTP_GetFileAndDirList = FTPListe

    End Function

    '############# Unterverzeichnisliste anzeigen
    Function ChilKatFTP_GetSubDirsList(ByVal Pfadname As String) As List(Of String)

        ' Returns the plain names, not paths, of the subfolders of Pfadname, excluding "..", each
        ' at most once. The folder is entered relative to the current one, with no "/" reset,
        ' while holding ChilkatFTP_EXECUTE. Failures are logged and give an empty list.
        Dim FTPListe As New List(Of String)

        '### Die Liste sicherstellen, dass sie leer ist, sonst Netzwerktraffic unnötig:
        FTPListe.Clear()

        If Pfadname.Trim = "" Then
            '## Wenn es ein leerer String ist, dann wechseln wir auf den root-ordner
            Pfadname = "/"
        End If

        Dim WartezeitFürExecute As Integer = 0
        '###### Bis zu 5 Sekunden warten, wenn ChilkatFTP_Execute TRUE ist. Bei 10ms warten und max 500 Wiederholungen: 
        Do While ChilkatFTP_EXECUTE = True And WartezeitFürExecute < 500
            Threading.Thread.Sleep(10)
            WartezeitFürExecute += 1
        Loop
        '### Globale-Execute Variable setzen, sodass es zu keiner gegenseitigen Beinflussung kommen kann:
        ChilkatFTP_EXECUTE = True


        If Not ChilkatFTP.ChangeRemoteDir(Pfadname) Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry("---Chilkat_GetDirList:" & ChilkatFTP.LastErrorText)
            End If
        Else

            Dim ChilkatFTP_AnzahlDateien As Integer = ChilkatFTP.GetDirCount()

            If IsNothing(ChilkatFTP_AnzahlDateien) Then
                Try
                    If Not IsNothing(Protokoll) Then
                        Protokoll.WriteErrorEntry(ChilkatFTP.LastErrorText)
                    End If
                Catch ex As Exception
                End Try
            ElseIf ChilkatFTP_AnzahlDateien < 0 Then
                If Not IsNothing(Protokoll) Then
                    Protokoll.WriteErrorEntry(ChilkatFTP.LastErrorText)
                End If
            Else

                If ChilkatFTP_AnzahlDateien > 0 Then

                    For i = 0 To (ChilkatFTP_AnzahlDateien - 1)

                        If ChilkatFTP.GetIsDirectory(i) = True AndAlso ChilkatFTP.GetFilename(i) <> ".." AndAlso FTPListe.Contains(ChilkatFTP.GetFilename(i)) = False Then
                            FTPListe.Add(ChilkatFTP.GetFilename(i))
                        End If

                    Next

                End If
            End If
        End If

        '### Alles abgearbeitet, den Executestatus wieder auf FALSE:
        ChilkatFTP_EXECUTE = False

        ChilKatFTP_GetSubDirsList = FTPListe

    End Function

    ''' <summary>
    ''' Returns True at once when already unlocked and the object exists. Otherwise it disconnects
    ''' and disposes the old object, creates a new Ftp2 (the WithEvents assignment moves all Handles
    ''' handlers to it) and unlocks it. EnableEvents with HeartbeatMs = 100 makes the component
    ''' raise OnAbortCheck about ten times a second. A failed unlock keeps the new object with the
    ''' flag False.
    ''' </summary>
    Function ChilkatFTP_Unlock_and_initialize() As Boolean

        If (ChilKatFTP_Unlocked = True) And (Not IsNothing(ChilkatFTP)) Then
            Return True
        End If

        '### Eventuell vorhanden ChilkatFTP Object auflösen fals nicht bereits geschehen:
        ChilKatFTP_Unlocked = False
        ' Disconnect and Dispose share one Try, so an exception in Disconnect skips Dispose and
        ' the old object is simply replaced.
        Try
            If Not IsNothing(ChilkatFTP) Then
                ChilkatFTP.Disconnect()
                ChilkatFTP.Dispose()
                ChilkatFTP = Nothing
            End If
        Catch ex As Exception
        End Try

        ChilkatFTP = New Chilkat.Ftp2()

        '   This background thread begins calling the OnUploadFile
        '   event and OnDownloadFile event as soon as the heartbeats begin
        '   arriving....
        Dim success As Boolean = ChilkatFTP.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
        If (success = False) Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry("---Fehler beim Initialisieren des Chilkat FTP Moduls: " & ChilkatFTP.LastErrorText)
            End If
            Return False
        End If

        ChilkatFTP.EnableEvents = True
        ChilkatFTP.HeartbeatMs = 100
        ChilKatFTP_Unlocked = True

        Return True

    End Function
    '# SFTP Initialisieren
    Function ChilkatSFTP_Unlock_and_initialize() As Boolean

        ' Same pattern for the SFTP object: reuse it when flagged, otherwise disconnect, dispose
        ' and recreate it, then switch on events with a 100 ms heartbeat. ChilkatSFTP_Unlocked is
        ' set only after the unlock call succeeds.
        If (ChilkatSFTP_Unlocked = True) And (Not IsNothing(ChilkatSFTP)) Then
            Return True
        End If

        '### Eventuell vorhanden ChilkatSFTP Object auflösen fals nicht bereits geschehen:
        ChilkatSFTP_Unlocked = False
        Try
            If Not IsNothing(ChilkatSFTP) Then
                ChilkatSFTP.Disconnect()
                ChilkatSFTP.Dispose()
                ChilkatSFTP = Nothing
            End If
        Catch ex As Exception
        End Try

        ChilkatSFTP = New Chilkat.SFtp()

        '   This background thread begins calling the OnUploadFile
        '   event and OnDownloadFile event as soon as the heartbeats begin
        '   arriving....
        Dim success As Boolean = ChilkatFTP.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
        If (success = False) Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry("---Fehler beim Initialisieren des Chilkat SFTP Moduls: " & ChilkatFTP.LastErrorText)
            End If
            Return False
        End If

        ChilkatSFTP.EnableEvents = True
        ChilkatSFTP.HeartbeatMs = 100
        ChilkatSFTP_Unlocked = True

        Return True

    End Function

    '# HTTP initialisieren
    Function ChilkatHTTP_Unlock_and_initialize() As Boolean

        ' Same pattern for HTTP, without a disconnect step. The new object gets events and a 100
        ' ms heartbeat so that the percent and receive handlers fire.
        If (ChilKatHTTP_Unlocked = True) And (Not IsNothing(ChilKatHTTP)) Then
            Return True
        End If
        '### Eventuell das vorhandene HTTP Objekt auflösen:
        ChilKatHTTP_Unlocked = False
        Try
            If Not IsNothing(ChilKatHTTP) Then
                ChilKatHTTP.Dispose()
                ChilKatHTTP = Nothing
            End If
        Catch ex As Exception
        End Try

        ChilKatHTTP = New Chilkat.Http()

        '   This background thread begins calling the OnUploadFile
        '   event and OnDownloadFile event as soon as the heartbeats begin
        '   arriving....
        Dim success As Boolean = ChilKatHTTP.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
        If (success = False) Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry("---Fehler beim Initialisieren des Chilkat HTTP Moduls: " & ChilKatHTTP.LastErrorText)
            End If
            Return False
        End If

        ChilKatHTTP.EnableEvents = True
        ChilKatHTTP.HeartbeatMs = 100
        ChilKatHTTP_Unlocked = True

        Return True

    End Function

    '# ZIP Initialisieren und visen
    '# Die folgenden Funktionen sind Blockierend! 
    Function ChilkatZIP_ZipFile(ByVal Sourcefile As String, ByVal DestinationZipfile As String, Optional ByVal pass As String = "") As Boolean

        ' Creates DestinationZipfile holding one file or folder, added with Recurse False; a
        ' non-empty pass turns on password protection. NewZip only prepares the archive, and it is
        ' written to disk by WriteZipAndClose. Each failure is logged with LastErrorText and
        ' returns False, and the call blocks until writing is done.
        ChilkatZIP_Unlock_and_initialize()
        '## Öffnen einer Zip Datei:
        Dim success As Boolean = ChilkatZIP.NewZip(DestinationZipfile)

        If success <> True Then
            Meldung = "Fehler beim Versuch die Zip Datei: " & DestinationZipfile & " zu erstellen:" & vbNewLine
            Meldung = Meldung & ChilkatZIP.LastErrorText
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry(Meldung, 999)
            End If
            Return False
        End If

        '## Password setzen, wenn ein Password für die Zip Datei angegeben wurde:
        If pass <> "" Then
            ChilkatZIP.SetPassword(pass)
            ChilkatZIP.PasswordProtect = True
        End If


        Dim Recurse As Boolean = False
        success = ChilkatZIP.AppendOneFileOrDir(Sourcefile, Recurse)

        If success <> True Then
            Meldung = "Fehler beim Versuch die Zip Datei: " & DestinationZipfile & " zu erstellen:" & vbNewLine
            Meldung = Meldung & ChilkatZIP.LastErrorText
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry(Meldung, 999)
            End If
            Return False
        End If

        success = ChilkatZIP.WriteZipAndClose()
        If success <> True Then
            Meldung = "Fehler beim Versuch die Zip Datei: " & DestinationZipfile & " zu erstellen:" & vbNewLine
            Meldung = Meldung & ChilkatZIP.LastErrorText
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry(Meldung, 999)
            End If
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Opens SourceZipFile, sets DecryptPassword when pass is non-empty, and extracts into
    ''' DestinationDirectory. Unzip returns the number of extracted files or a negative value on
    ''' error. So 3 gives True, 0 (an archive with no files) also gives True, and -1 is logged and
    ''' gives False. On success Meldung is set but not logged.
    ''' </summary>
    Function ChilkatZIP_UnzipFile(ByVal SourceZipFile As String, ByVal DestinationDirectory As String, Optional ByVal pass As String = "") As Boolean

        ChilkatZIP_Unlock_and_initialize()

        '## Öffnen einer Zip Datei:
        Dim success As Boolean = ChilkatZIP.OpenZip(SourceZipFile)

        If success <> True Then
            Meldung = "Fehler beim Versuch die Zip Datei: " & SourceZipFile & " zu öffnen:" & vbNewLine
            Meldung = Meldung & ChilkatZIP.LastErrorText
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry(Meldung, 999)
            End If
            Return False
        End If
        '## Passwort Einstellung, wenn das Verzeichnis passwortgeschützt ist.
        If pass <> "" Then
            ChilkatZIP.DecryptPassword = pass
        End If

        '### Unzip:
        Dim unzipCount As Integer
        unzipCount = ChilkatZIP.Unzip(DestinationDirectory)
        If unzipCount < 0 Then
            Meldung = "Es hab ein Fehler beim Versuch die Datei: " & SourceZipFile & " in den Ordner: " & DestinationDirectory & " zu entpacken:" & vbNewLine
            Meldung = Meldung & ChilkatZIP.LastErrorText
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry(Meldung, 999)
            End If
        Else
            Meldung = "Daten erfolgreich entpackt"
            Return True
        End If
        Return False

    End Function

    '# Diverse Helfer
    Function ChilkatZIP_Unlock_and_initialize() As Boolean

        ' ZIP variant of the unlock pattern: no disconnect step, events switched on without a
        ' heartbeat, and the flag set only after a successful unlock.
        If (ChilkatZIP_Unlocked = True) And (Not IsNothing(ChilkatZIP)) Then
            Return True
        End If

        '### Eventuell vorhanden ChilkatZIP Object auflösen fals nicht bereits geschehen:
        ChilkatZIP_Unlocked = False
        Try
            If Not IsNothing(ChilkatZIP) Then
                ChilkatZIP.Dispose()
                ChilkatZIP = Nothing
            End If
        Catch ex As Exception
        End Try

        ChilkatZIP = New Chilkat.Zip()

        Dim success As Boolean = ChilkatZIP.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
        If (success = False) Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry("---Fehler beim Initialisieren des Chilkat Zip Moduls: " & ChilkatZIP.LastErrorText)
            End If
            Return False
        End If

        ChilkatZIP.EnableEvents = True
        ChilkatZIP_Unlocked = True

        Return True

    End Function

    '# REST Initialisieren und visen
    Public ChilkatRest_Unlocked As Boolean = False
    ''' <summary>
    ''' Declared WithEvents for Chilkatrest_OnPercentDone. ChilkatREST_Unlock_and_initialize below
    ''' does not unlock it.
    ''' </summary>
    Public WithEvents ChilkatRest As New Chilkat.Rest

    ''' <summary>
    ''' Never unlocks anything: it shows a message box naming ChilkatGLOB_Unlock_and_initialize,
    ''' whose UnlockBundle call unlocks the bundle classes, and returns False.
    ''' </summary>
    Function ChilkatREST_Unlock_and_initialize() As Boolean

        MessageBox.Show("ChilkatRest kann nicht unlocked werden - ChilkatGlob_Unlock_and_initialize verwenden!")
        Return False

    End Function

    ''' <summary>
    ''' Image passed to MediaQueueFormularupdate together with the REST progress percentage.
    ''' </summary>
    Public ChilkatRest_IMGStream As Image
    Public WithEvents ChilkatJSON As New Chilkat.JsonObject
    Public WithEvents ChilkatIMAP As New Chilkat.Imap
    ''' <summary>
    ''' -1 marks "not yet placed". The first begin-transfer handler computes a default and stores it
    ''' here, and later windows reuse it.
    ''' </summary>
    Public FrmChilkatLocationTop As Integer = -1
    Public FrmChilkatLocationLeft As Integer = -1


    ''' <summary>
    ''' Forwards REST progress only while MediaQueueFormular exists.
    ''' </summary>
    Private Sub Chilkatrest_OnPercentDone(sender As Object, args As Chilkat.PercentDoneEventArgs) Handles ChilkatRest.OnPercentDone

        If Not IsNothing(MediaQueueFormular) Then
            MediaQueueFormularupdate(ChilkatRest_IMGStream, args.PercentDone)
        End If

    End Sub

    ''' <summary>
    ''' Classifies a Chilkat error text. It returns True for a known connection abort or an HTTP
    ''' 403, each logged with the attempt number, and False for anything else. The first test
    ''' upper-cases the text and the others lower-case it, so "ResponseStatusCode: 403" matches
    ''' "responsestatuscode: 403". Tests run in order, and only the first match is logged.
    ''' </summary>
    Function ChilkatRest_CheckLastErrors(ByVal LastErrorText As String, ByVal Versuchszähler As Integer) As Boolean

        If LastErrorText.ToUpper.Contains("WSAECONNABORTED") Then
            '#### Falls der Verbindungsvorgang beim Lesen abgebrochen wird.
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry("Fehler WSAEConnaborted wurde zum " & Versuchszähler.ToString & ". Mal erkannt...", 10)
            End If

        ElseIf LastErrorText.ToLower.Contains("0x2745") Then
            '#### Eine bestehende Verbindung wurde softwaregesteuert durch den Hostcomputer abgebrochen.
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry("Fehler 0x2745 (Eine bestehende Verbindung wurde softwaregesteuert durch den Hostcomputer abgebrochen.) wurde zum " & Versuchszähler.ToString & ". Mal erkannt...", 10)
            End If

        ElseIf LastErrorText.ToLower.Contains("0x2746") Then
            '#### Eine vorhandene Verbindung wurde vom Remotehost geschlossen.
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry("Fehler 0x2746 (Eine vorhandene Verbindung wurde vom Remotehost geschlossen.) wurde zum " & Versuchszähler.ToString & ". Mal erkannt...", 10)
            End If

        ElseIf LastErrorText.ToLower.Contains("responsestatuscode: 403") Then
            '#### Zugriff verboten	403	.
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry("Fehler 403 - Zugriff verboten wurde zum " & Versuchszähler.ToString & ". Mal erkannt...", 10)
            End If

        Else
            Return False
        End If

        Return True

    End Function


    '# Chilkat Global
    Function ChilkatGLOB_Unlock_and_initialize() As Boolean

        ' Global unlock using the same reuse-or-recreate pattern. UnlockBundle on Chilkat.Global
        ' unlocks the bundle, and the flag is set only on success.
        If (ChilKatGlob_Unlocked = True) And (Not IsNothing(ChilkatGlob)) Then
            Return True
        End If

        '### Eventuell vorhanden ChilkatGlob Object auflösen fals nicht bereits geschehen:
        ChilKatGlob_Unlocked = False
        Try
            If Not IsNothing(ChilkatGlob) Then
                ChilkatGlob.Dispose()
                ChilkatGlob = Nothing
            End If
        Catch ex As Exception
        End Try

        ChilkatGlob = New Chilkat.Global()

        Dim success As Boolean = ChilkatGlob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
        If (success = False) Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry("---Fehler beim Initialisieren des Chilkat Global Moduls: " & ChilkatGlob.LastErrorText)
            End If
            Return False
        End If

        ChilKatGlob_Unlocked = True

        Return True

    End Function
    ''' <summary>
    ''' Tears down the tunnel in a fixed order: StopAccepting, DisconnectAllClients, CloseTunnel,
    ''' then Dispose and set the field to Nothing. A failed step returns LastErrorText and leaves
    ''' the object alive for a later retry. On success it returns "", and the next
    ''' ChilkatSSHTunnel_Verbindung_Aufbauen creates a new object.
    ''' </summary>
    Function ChilkatSSHTunnel_Verbindung_Trennen() As String

        Dim FunktionRückgabe As String = ""

        If IsNothing(ChilKatSSHTunnel) Then
            FunktionRückgabe = ""
            Return FunktionRückgabe
        End If


        Dim kill As Boolean = True
        Dim success As Boolean

        Try
            success = ChilKatSSHTunnel.StopAccepting(kill)
        Catch ex As Exception
            success = False
        End Try

        If Not success Then
            Try
                FunktionRückgabe = ChilKatSSHTunnel.LastErrorText()
            Catch ex As Exception
                FunktionRückgabe = ""
            End Try
            Return FunktionRückgabe
        End If

        '########### Alle Clients Trennen:
        success = ChilKatSSHTunnel.DisconnectAllClients(False)

        If Not success Then
            Try
                FunktionRückgabe = ChilKatSSHTunnel.LastErrorText()
            Catch ex As Exception
                FunktionRückgabe = ""
            End Try
            Return FunktionRückgabe
        End If
        '### Alle Clients wurden getrennt.
        '### Nun noch den Tunnel Trennen und dispose.....

        Try
            success = ChilKatSSHTunnel.CloseTunnel(kill)
        Catch ex As Exception
            success = False
        End Try

        If Not success Then
            Try
                FunktionRückgabe = ChilKatSSHTunnel.LastErrorText()
            Catch ex As Exception
                FunktionRückgabe = ""
            End Try
            Return FunktionRückgabe
        End If

        '### Nun auch noch das Objekt Auflösen:
        '#### Da alles getrennt wurde, muss eine neue Verbindung hergestellt werden!
        ChilKatSSHTunnel.Dispose()
        ChilKatSSHTunnel = Nothing

        ChilkatSSHTunnel_Verbindung_Trennen = FunktionRückgabe

    End Function

    ''' <summary>
    ''' Builds or reuses an SSH port-forwarding tunnel and returns "" on success or a readable error
    ''' text. Order: optional teardown; create and unlock when the field is Nothing; then, only when
    ''' not yet connected, connect with a 5 s timeout, authenticate by password, set DestPort and
    ''' DestHostname, and BeginAccepting on the local port. An already connected tunnel returns ""
    ''' at once, so changed SSHTunneldaten take effect only with ResetVerbindung True.
    ''' </summary>
    Function ChilkatSSHTunnel_Verbindung_Aufbauen(ByVal ResetVerbindung As Boolean, ByVal SSHTunneldaten As Chilkat_SSHTunnel_Struktur) As String

        Dim FunktionRückgabe As String = ""

        If ResetVerbindung = True Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry("SSH Verbindung wird zunächst getrennt.", 10)
            End If
            '### Wenn Sie eine neue Verbindung herstellen wollen, dann bestehende abbauen:
            ChilkatSSHTunnel_Verbindung_Trennen()
        End If

        If IsNothing(ChilKatSSHTunnel) Then
            ' #########################################
            ' Fügen Sie hier Ihren Chilkat-Freischaltschlüssel ein
            ChilKatSSHTunnel = New Chilkat.SshTunnel()
            ' A failed unlock returns the error but keeps the new object, so the next call skips
            ' creation and goes straight to IsSshConnected.
            Dim success As Boolean = ChilKatSSHTunnel.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
            If (success <> True) Then
                FunktionRückgabe = "Fehler beim Entsperren des Chilkat-Moduls: " & vbNewLine & ChilKatSSHTunnel.LastErrorText
                Return FunktionRückgabe
            Else
                If Not IsNothing(Protokoll) Then
                    Protokoll.WriteEntryProcedure("ChilkatSSH wurde erfolgreich entsperrt.", 10)
                End If
            End If
        End If

        If Not ChilKatSSHTunnel.IsSshConnected() Then
            Dim success As Boolean

            Try
                ' ConnectTimeoutMs = 5000 bounds how long Connect waits for the SSH server.
                ChilKatSSHTunnel.ConnectTimeoutMs = 5000 ' 5 seconds.
            Catch ex As Exception
            End Try

            If Not IsNothing(Protokoll) Then
                ' Verbose logging is switched on only at log level 10, which makes LastErrorText
                ' more detailed for the messages built below.
                If Protokoll_Protokollierstufe = 10 Then
                    ChilKatSSHTunnel.VerboseLogging = True
                    Protokoll.WriteEntryProcedure("Verbose Modus beim SSH Zugriff eingeschaltet", 999)
                End If
            End If

            '  Connect to the SSH server.
            success = ChilKatSSHTunnel.Connect(SSHTunneldaten.SSHTunnelHost, SSHTunneldaten.SSHTunnelPort)
            If success <> True Then
                FunktionRückgabe = ChilKatSSHTunnel.LastErrorText
                ' Known error substrings are wrapped with a timestamp, the host and port or a
                ' hint, and unknown texts are returned unchanged. Both checks run, so a text
                ' matching both is wrapped twice.
                If FunktionRückgabe.Contains("Connection attempt failed") Then
                    Meldung = Now.ToString & vbNewLine
                    Meldung += "Falsche SSH Tunnel-IP Adresse / falscher Host / falsche SSH Port-Nummer ??" & vbNewLine
                    Meldung = Meldung & "SSH Hostadresse: " & SSHTunneldaten.SSHTunnelHost & vbNewLine
                    Meldung = Meldung & "SSH Tunnelport: " & SSHTunneldaten.SSHTunnelPort & vbNewLine
                    Meldung = Meldung & FunktionRückgabe
                    FunktionRückgabe = Meldung
                End If
                If FunktionRückgabe.Contains("timeout waiting for connect") Then
                    Meldung = Now.ToString & vbNewLine
                    Meldung += "SSH Tunnel Fehler !" & vbNewLine
                    Meldung += "Der Zielserver kann offensichtlich gar nicht erreicht werden." & vbNewLine
                    Meldung = Meldung & "Host: " & SSHTunneldaten.SSHTunnelHost & vbNewLine & vbNewLine
                    Meldung = Meldung & FunktionRückgabe
                    FunktionRückgabe = Meldung
                End If
                Return FunktionRückgabe
            End If
        Else
            FunktionRückgabe = ""
            Return FunktionRückgabe
        End If

        '  Authenticate with the SSH server.  Chilkat SSH also supports
        '  public-key authentication (use AuthenticatePk instead of AuthenticatePw).
        Dim success2 As Boolean = ChilKatSSHTunnel.AuthenticatePw(SSHTunneldaten.SSHTunnelUsername, SSHTunneldaten.SSHTunnelPassword)
        If success2 <> True Then
            FunktionRückgabe = ChilKatSSHTunnel.LastErrorText
            ' The message names the user but never includes the password.
            If FunktionRückgabe.Contains("password error") Then
                Meldung = Now.ToString & vbNewLine
                Meldung += "SSH Tunnel Fehler !" & vbNewLine
                Meldung += "Benutzername oder Kennwort falsch!" & vbNewLine
                Meldung = Meldung & "Benutzername: " & SSHTunneldaten.SSHTunnelUsername & vbNewLine
                Meldung += "Kennwort: <wird hier nicht angezeigt!>" & vbNewLine
                Meldung = Meldung & FunktionRückgabe
                FunktionRückgabe = Meldung
            End If
            Return FunktionRückgabe
        End If
        '###### Port weiterleiten
        ChilKatSSHTunnel.DestPort = SSHTunneldaten.SSHTunnelRemotePort
        Try
            ChilKatSSHTunnel.DestHostname = SSHTunneldaten.SSHTunnelListenIP
        Catch ex As Exception
        End Try

        '  Verbindungen auf dem lokalen Port annehmen und durch den
        '  SSH Tunnel weiterleiten.
        success2 = ChilKatSSHTunnel.BeginAccepting(SSHTunneldaten.SSHTunnelLocalPort)
        ' BeginAccepting starts a background listener on the local port. An error containing
        ' "failed to start the background" is reported as the port already being in use.
        If success2 <> True Then
            FunktionRückgabe = Now.ToString & vbNewLine
            FunktionRückgabe = FunktionRückgabe & "Fehler beim Herstellen der SSH Tunnelverbindung." & vbNewLine
            FunktionRückgabe = FunktionRückgabe & "SSH Benutzername und SSH Kennwort - sollten passen - die Authentifizierung hat geklappt. Es scheitert an der ListenIP oder dem RemotePort." & vbNewLine
            FunktionRückgabe = FunktionRückgabe & "SSH Tunnel RemotePort: " & SSHTunneldaten.SSHTunnelRemotePort.ToString & vbNewLine
            FunktionRückgabe = FunktionRückgabe & "SSH Tunnel Listen IP:" & SSHTunneldaten.SSHTunnelListenIP & vbNewLine
            FunktionRückgabe = FunktionRückgabe & "SSH Benutzername: " & SSHTunneldaten.SSHTunnelUsername & vbNewLine
            FunktionRückgabe = FunktionRückgabe & "SSHKennwort: <wird hier nicht angezeigt!>" & vbNewLine

            If ChilKatSSHTunnel.LastErrorText().ToLower.Contains("failed to start the background") Then
                FunktionRückgabe = FunktionRückgabe & "Es scheint so, dass der lokal zu verwendene Port bereits in Verwendung ist!" & vbNewLine
            End If

            Try
                FunktionRückgabe = FunktionRückgabe & ChilKatSSHTunnel.LastErrorText()
            Catch ex As Exception
            End Try
            Return FunktionRückgabe
        End If

        ChilkatSSHTunnel_Verbindung_Aufbauen = FunktionRückgabe

    End Function

    '# HTTP Handler:
    '### Umkopiert von ZOHO
    Private Sub ChilKatHTTP_OnPercentDone(sender As Object, args As Chilkat.PercentDoneEventArgs) Handles ChilKatHTTP.OnPercentDone

        ' HTTP copy of Chilkatftp_OnPercentDone with the same estimate formula. It times from
        ' ChilkatFTP_Startzeit as set by ChilKatHTTP_OnHttpBeginReceive.
        If FTPStatusAnzeigen = False Then
            Exit Sub
        End If

        Dim Zeit As Long = 0

        If args.PercentDone > 0 And args.PercentDone < 100 Then
            Try
                FrmChilkat.PBFortschritt.Value = args.PercentDone
            Catch ex As Exception
            End Try
            Try
                Zeit = ZeitdifferenzZweiUhrzeiten(Now, ChilkatFTP_Startzeit)
            Catch ex As Exception
            End Try

            Try
                Dim Wartezeit As Long = CLng((100 * Zeit) / args.PercentDone) - Zeit
                If Wartezeit = 0 Then
                    FrmChilkat.lblTimeLeft.Text = ""
                Else
                    FrmChilkat.lblTimeLeft.Text = "verbleibende Zeit: " & Wartezeit.ToString & " s"
                End If
            Catch ex As Exception
            End Try

        Else
            If args.PercentDone = 100 Then
                Try
                    FrmChilkat.PBFortschritt.Value = 100
                    FrmChilkat.lblTimeLeft.Text = "letzter Block wird übertragen..."
                Catch ex As Exception
                End Try
            Else
                Try
                    FrmChilkat.PBFortschritt.Value = 0
                    FrmChilkat.lblTimeLeft.Text = "Dauer wird berechnet..."
                Catch ex As Exception
                End Try
            End If

        End If


        Try
            '### Formular ganz nach vorne....
            FrmChilkat.Refresh()
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Opens the progress window for HTTP receives, but returns early when the sender's
    ''' LastErrorText mentions QuickGetStr or QuickDeleteStr, or its RedirectVerb is "GET", so those
    ''' requests run without a window. Otherwise the setup matches the FTP download handler, with
    ''' height 160, an empty byte label and the title "Download...".
    ''' </summary>
    Private Sub ChilKatHTTP_OnHttpBeginReceive(sender As Object, args As EventArgs) Handles ChilKatHTTP.OnHttpBeginReceive

        '### Bei allen Outputwerten, welche über das FTP Objekt zB die Anzahl der transferierten MB ausgeben sollen legen wir jetzt die generische Anzeige
        '### Mit festem Fenster an.
        '###################################################################################
        '### Beim "Query" werden vordefinierte Strings als Download angesehen - die Testcases für POST sind ident mit GET.
        '### Soll "POST" (also ein Upload gemacht werden), dann darf es gar nicht angezeigt werden - wird händisch im Aufrufenden Modul angezeigt.
        If DirectCast(sender, Chilkat.Http).LastErrorText.Contains("QuickGetStr") Then
            Exit Sub
        End If
        If DirectCast(sender, Chilkat.Http).LastErrorText.Contains("QuickDeleteStr") Then
            Exit Sub
        End If
        If DirectCast(sender, Chilkat.Http).RedirectVerb = "GET" Then
            Exit Sub
        End If
        '###################################################################################
        '### Der Download begint, Formular aufmachen.

        If Not IsNothing(Protokoll) Then
            Protokoll.WriteEntry("---Chilkat HTTP Receive: " & args.ToString, 10)
        End If

        If FTPStatusAnzeigen = False Then
            Try
                If FrmChilkat.Visible = True Then
                    FrmChilkat.Visible = False
                    FrmChilkat.Hide()
                    FrmChilkat.Close()
                End If
            Catch ex As Exception
            End Try
        Else
            ChilkatFTP_Startzeit = Now()
            Try
                FrmChilkat.Show()
            Catch ex As Exception
            End Try

            Try
                FrmChilkat.FrmChilkatSetTopMost()
            Catch ex As Exception
            End Try

            If FrmChilkatLocationTop < 0 Or FrmChilkatLocationLeft < 0 Then
                Dim Bildschirmbreite As Integer = Screen.PrimaryScreen.WorkingArea.Width
                FrmChilkatLocationTop = (Screen.PrimaryScreen.WorkingArea.Height / 2) - 65
                FrmChilkatLocationLeft = Bildschirmbreite - FrmChilkat.Width
            End If

            Try
                If FrmChilkatLocationTop >= 0 Then
                    FrmChilkat.Top = FrmChilkatLocationTop
                End If
                If FrmChilkatLocationLeft >= 0 Then
                    FrmChilkat.Left = FrmChilkatLocationLeft
                End If
            Catch ex As Exception
            End Try

            Try
                FrmChilkat.lblDateiFortschritt.Text = ""
                FrmChilkat.Height = 160
            Catch ex As Exception
            End Try

            Try
                FrmChilkat.Text = "Download..."
                FrmChilkat.cmdAbbruch.Visible = False
            Catch ex As Exception
            End Try

            Try
                FrmChilkat.PBFortschritt.Visible = True
                FrmChilkat.Visible = True
                FrmChilkat.BringToFront()
                FrmChilkat.Refresh()
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Unlike the FTP end handlers, this does nothing when FTPStatusAnzeigen is False, so a window
    ''' left open from before stays open in that case.
    ''' </summary>
    Private Sub ChilKatHTTP_OnHttpEndReceive(sender As Object, args As Chilkat.StatusEventArgs) Handles ChilKatHTTP.OnHttpEndReceive

        '### Formular vom FTP Download verwenden...
        '### Der Download ist beendet, Formular zumachen.
        If FTPStatusAnzeigen = False Then
            Exit Sub
        End If

        Meldung = "---Chilkat: HTTP Download beendet"

        If Not IsNothing(Protokoll) Then
            Protokoll.WriteEntry(Meldung, 10)
        End If

        Try
            FrmChilkat.Visible = False
        Catch ex As Exception
        End Try
        Try
            FrmChilkat.Hide()
        Catch ex As Exception
        End Try
        Try
            FrmChilkat.Close()
        Catch ex As Exception
        End Try

        Exit Sub

    End Sub

    ''' <summary>
    ''' Only the speed label is updated here; the HTTP path leaves the byte label empty, so there is
    ''' no total to parse.
    ''' </summary>
    Private Sub ChilKatHTTP_OnReceiveRate(sender As Object, args As Chilkat.DataRateEventArgs) Handles ChilKatHTTP.OnReceiveRate

        If FTPStatusAnzeigen = False Then
            Exit Sub
        End If

        Try
            FrmChilkat.lblSpeed.Text = BytesToKilobytes(args.BytesPerSec).ToString & " KB/s"
            FrmChilkat.Refresh()
        Catch ex As Exception
        End Try

        Exit Sub

    End Sub

    ''' <summary>
    ''' Both paths exit without any action, so the handler has no effect.
    ''' </summary>
    Private Sub ChilKatHTTP_OnProgressInfo(sender As Object, args As Chilkat.ProgressInfoEventArgs) Handles ChilKatHTTP.OnProgressInfo

        '### Dieser Aufruf erfolgt kurz nach dem Download, aber gehört zum Download:
        If FTPStatusAnzeigen = False Then
            Exit Sub
        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' Returns the file as Base64 text, or the literal "FEHLER" when it cannot be read, so callers
    ''' test for that string rather than for an empty result. A 3-byte file gives 4 Base64
    ''' characters.
    ''' </summary>
    Function Chilkat_FileToBase64(ByVal Dateiname As String) As String

        Dim ChilkatFile As New Chilkat.BinData
        Chilkat_FileToBase64 = "FEHLER"
        Dim success As Boolean = ChilkatFile.LoadFile(Dateiname)
        If success <> True Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry("Chilkat_FileToBase64: Fehler beim Laden der Datei: " & Dateiname)
            End If
            Exit Function
        End If

        '### Laden der Datei ins CHILKAT DATEN FELD erfolgreich. Nun die Datei Base64 Encoden:
        Chilkat_FileToBase64 = ChilkatFile.GetEncoded("base64")
        Return Chilkat_FileToBase64

    End Function

    '### aus chilkat BinData.WriteFile gibt es die Methode ja nur rückwärst um eine datei zu machen isses EncodeFile
    Function Chilkat_Base64ToFile(ByVal Base64String As String, ByVal Zieldateiname As String) As Boolean

        ' The result is True only when the Base64 text was decoded and written. Invalid input
        ' writes no file and is logged like a write failure.
        Dim ChilkatFile As New Chilkat.BinData

        '   Den Base64-String als Binärdaten an das BinData-Objekt anhängen.
        Dim Angehängt As Boolean = ChilkatFile.AppendEncoded(Base64String, "base64")

        '   Ungültige Base64-Daten: keine Datei schreiben.
        Dim success As Boolean = Angehängt AndAlso ChilkatFile.WriteFile(Zieldateiname)
        If success <> True Then
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteErrorEntry("Chilkat_Base64ToFile: Fehler beim Erstellen der Datei: " & Zieldateiname)
            End If
            Chilkat_Base64ToFile = False
            Exit Function
        End If

        '### Sobald eine Datei erzeugt worden ist - auf true gehen.
        Chilkat_Base64ToFile = True

    End Function

    ''' <summary>
    ''' Returns the MD5 digest of the string in hex, so 16 bytes become 32 hexadecimal characters.
    ''' Converting the string to bytes uses the Crypt2 object's Charset, which is left at its
    ''' default here.
    ''' </summary>
    Function ChilkatCrypt_GetMD5(ByVal Passwordstring As String) As String

        Dim crypt As New Chilkat.Crypt2

        crypt.HashAlgorithm = "md5"
        crypt.EncodingMode = "hex"

        Dim hashStr As String = crypt.HashStringENC(Passwordstring)
        Return hashStr

    End Function

End Module
