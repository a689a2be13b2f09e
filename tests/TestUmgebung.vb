' Shared settings of the tests: the local FTP server of tests/ftpserver.py, and helpers that drive a form.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestUmgebung
    Public Const Host As String = "127.0.0.1"
    Public Const Benutzer As String = "tester"
    Public Const Kennwort As String = "geheim"
    Public Const PortOhne As Integer = 2121
    Public Const PortAuthTls As Integer = 2122
    Public Const PortImplizit As Integer = 2990
    ' The folder that tests/ftpserver.py serves.
    Public ReadOnly Serverordner As String = Path.Combine(Path.GetTempPath(), "ralrevan-ftp")

    ' Raises a control's event as a user's action would, through its protected On... method.
    Sub Ereignis(Steuerelement As Object, Methode As String, Argumente As EventArgs)
        Steuerelement.GetType().GetMethod(Methode, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance,
                                          Nothing, {Argumente.GetType()}, Nothing).Invoke(Steuerelement, {Argumente})
    End Sub

    Function NeuerOrdner() As String
        Dim Ordner As String = Path.Combine(Path.GetTempPath(), "ralrevan-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Ordner)
        Return Ordner
    End Function

    ' Connects the module's ChilkatFTP to the plain FTP server, as the window does.
    Sub ModulVerbinden()
        ChilkatFTP_Unlock_and_initialize()
        ChilkatFTP.Hostname = Host
        ChilkatFTP.Port = PortOhne
        ChilkatFTP.Passive = True
        ChilkatFTP.Ssl = False
        ChilkatFTP.AuthTls = False
        Dim Zugang As New Chilkat_FTPZugang_Struktur
        Zugang.FTP_Benutzername = Benutzer
        Zugang.FTP_Kennwort = Kennwort
        Assert.Equal("", ChilkatFtp_Verbindung_Aufbauen(True, Zugang))
    End Sub
End Module
