' Stand-in for the Chilkat component library (Chilkat.Ftp2): FTP and FTPS through FluentFTP.
' Only the members that RalreVan calls; see README.md.
Imports FluentFTP
Imports FluentFTP.Exceptions
Imports System.Net.Sockets
Imports System.Security.Authentication

Public Class Ftp2
    Inherits Komponente

    Public Event OnBeginDownloadFile(sender As Object, args As FtpTreeEventArgs)
    Public Event OnEndDownloadFile(sender As Object, args As FtpTreeEventArgs)
    Public Event OnBeginUploadFile(sender As Object, args As FtpTreeEventArgs)
    Public Event OnEndUploadFile(sender As Object, args As FtpTreeEventArgs)
    Public Event OnPercentDone(sender As Object, args As PercentDoneEventArgs)
    Public Event OnDownloadRate(sender As Object, args As DataRateEventArgs)
    Public Event OnUploadRate(sender As Object, args As DataRateEventArgs)
    Public Event OnAbortCheck(sender As Object, args As AbortCheckEventArgs)
    Public Event OnVerifyDeleteDir(sender As Object, args As FtpTreeEventArgs)
    Public Event OnVerifyDeleteFile(sender As Object, args As FtpTreeEventArgs)
    Public Event OnVerifyDownloadDir(sender As Object, args As FtpTreeEventArgs)
    Public Event OnVerifyUploadDir(sender As Object, args As FtpTreeEventArgs)
    Public Event OnTaskCompleted(sender As Object, args As TaskCompletedEventArgs)

    Public Property Hostname As String = ""
    Public Property Username As String = ""
    Public Property Password As String = ""
    Public Property Port As Integer = 21
    Public Property ConnectTimeout As Integer
    Public Property IdleTimeoutMs As Integer
    Public Property Passive As Boolean = True
    Public Property Ssl As Boolean
    Public Property AuthTls As Boolean
    Public Property RestartNext As Boolean
    Public Property HeartbeatMs As Integer
    Public Property ConnectFailReason As Integer

    Private Client As FtpClient
    Private Liste As FtpListItem() = {}
    Private ListenOrdner As String

    Private Shared Function Millisekunden(Wert As Integer) As Integer
        Return If(Wert > 0, Wert, 30000)
    End Function

    Public Function Connect() As Boolean
        Disconnect()
        ConnectFailReason = 0
        LastErrorText = ""
        If Hostname.Trim = "" Then
            ConnectFailReason = 1
            LastErrorText = "Connect: no hostname"
            Return False
        End If
        Client = New FtpClient(Hostname, If(Username = "", "anonymous", Username), Password, Port)
        With Client.Config
            .ConnectTimeout = Millisekunden(ConnectTimeout * 1000)
            .ReadTimeout = Millisekunden(IdleTimeoutMs)
            .DataConnectionConnectTimeout = .ReadTimeout
            .DataConnectionReadTimeout = .ReadTimeout
            .DataConnectionType = If(Passive, FtpDataConnectionType.PASV, FtpDataConnectionType.PORT)
            .EncryptionMode = If(Ssl, FtpEncryptionMode.Implicit, If(AuthTls, FtpEncryptionMode.Explicit, FtpEncryptionMode.None))
            .ValidateAnyCertificate = True
            .SanitizeTraversal = False
        End With
        Dim Uhr As Stopwatch = Stopwatch.StartNew()
        Try
            Client.Connect()
            Return True
        Catch ex As Exception
            ConnectFailReason = Fehlercode(ex)
            ' FluentFTP reports a refused connection as a time-out too: it came before the time was up.
            If ConnectFailReason = 6 AndAlso Uhr.ElapsedMilliseconds < Client.Config.ConnectTimeout Then ConnectFailReason = 7
            LastErrorText = If(ConnectFailReason = 301, "Login: ", "Connect: ") & Fehlertext(ex)
            Client.Dispose()
            Client = Nothing
            Return False
        End Try
    End Function

    Private Shared Function Fehlercode(ex As Exception) As Integer
        Do While ex IsNot Nothing
            If TypeOf ex Is FtpAuthenticationException Then Return 301
            If TypeOf ex Is AuthenticationException OrElse TypeOf ex Is IOException Then Return 103
            If TypeOf ex Is TimeoutException Then Return 6
            If TypeOf ex Is SocketException Then
                Select Case DirectCast(ex, SocketException).SocketErrorCode
                    Case SocketError.HostNotFound, SocketError.NoData, SocketError.TryAgain
                        Return 2
                    Case SocketError.TimedOut
                        Return 6
                    Case Else
                        Return 7
                End Select
            End If
            ex = ex.InnerException
        Loop
        Return 5
    End Function

    Private Shared Function Fehlertext(ex As Exception) As String
        Dim Text As String = ""
        Do While ex IsNot Nothing
            Text &= ex.Message & vbNewLine
            ex = ex.InnerException
        Loop
        Return Text
    End Function

    ' Runs one call on the open connection: False, with the reason in LastErrorText, when it fails.
    Private Function Ausfuehren(Name As String, Aufruf As Action) As Boolean
        LastErrorText = ""
        If Not IsConnected Then
            LastErrorText = Name & ": not connected"
            Return False
        End If
        Try
            Aufruf()
            Return True
        Catch ex As Exception
            LastErrorText = Name & ": " & Fehlertext(ex)
            Return False
        End Try
    End Function

    Public ReadOnly Property IsConnected As Boolean
        Get
            Return Client IsNot Nothing AndAlso Client.IsConnected
        End Get
    End Property

    Public Function Disconnect() As Boolean
        If Client IsNot Nothing Then
            Try
                Client.Disconnect()
            Catch ex As Exception
            End Try
            Client.Dispose()
            Client = Nothing
        End If
        Return True
    End Function

    Public Overrides Sub Dispose()
        Disconnect()
    End Sub

    Public Function GetCurrentRemoteDir() As String
        Dim Ordner As String = ""
        Ausfuehren("GetCurrentRemoteDir", Sub() Ordner = Client.GetWorkingDirectory())
        Return Ordner
    End Function

    Public Function ChangeRemoteDir(Ordner As String) As Boolean
        ' The listing belongs to the current folder: after a change it is listed again when first read.
        Return Ausfuehren("ChangeRemoteDir", Sub()
                                                 Client.SetWorkingDirectory(Ordner)
                                                 If Client.GetWorkingDirectory() <> ListenOrdner Then Liste = Nothing
                                             End Sub)
    End Function

    Public Function CreateRemoteDir(Ordner As String) As Boolean
        Return Ausfuehren("CreateRemoteDir", Sub() Client.CreateDirectory(Ordner))
    End Function

    Public Function DeleteRemoteFile(Datei As String) As Boolean
        Return Ausfuehren("DeleteRemoteFile", Sub() Client.DeleteFile(Datei))
    End Function

    Public Function RenameRemoteFile(AlterName As String, NeuerName As String) As Boolean
        Return Ausfuehren("RenameRemoteFile", Sub() Client.Rename(AlterName, NeuerName))
    End Function

    Public Function GetSizeByName64(Datei As String) As Long
        Dim Groesse As Long = -1
        Ausfuehren("GetSizeByName", Sub() Groesse = Client.GetFileSize(Datei, -1))
        Return Groesse
    End Function

    Public Function GetSizeByName(Datei As String) As Integer
        Return CInt(Math.Min(GetSizeByName64(Datei), Integer.MaxValue))
    End Function

    ' Lists the current remote folder; the Get... members below read that listing.
    Public Function GetDirCount() As Integer
        Liste = {}
        If Not Ausfuehren("GetDirCount", Sub()
                                             ListenOrdner = Client.GetWorkingDirectory()
                                             Liste = Client.GetListing()
                                         End Sub) Then Return -1
        Return Liste.Length
    End Function

    Private Function Eintrag(i As Integer) As FtpListItem
        If Liste Is Nothing Then GetDirCount()
        Return Liste(i)
    End Function

    Public Function GetFilename(i As Integer) As String
        Return Eintrag(i).Name
    End Function

    Public Function GetIsDirectory(i As Integer) As Boolean
        Return Eintrag(i).Type = FtpObjectType.Directory
    End Function

    Public Function GetPermissions(i As Integer) As String
        Return Eintrag(i).RawPermissions
    End Function

    Public Function GetLastModifiedTime(i As Integer) As DateTime
        Return Eintrag(i).Modified
    End Function

    Public Function GetSize64(i As Integer) As Long
        Return Eintrag(i).Size
    End Function

    ' RestartNext is only ever set to False by the program: each transfer starts at the first byte.
    Public Function GetFile(RemoteDatei As String, LokaleDatei As String) As Boolean
        Return Ausfuehren("GetFile", Sub()
                                         Using Quelle As Stream = Client.OpenRead(RemoteDatei, FtpDataType.Binary, 0, True),
                                               Ziel As New FileStream(LokaleDatei, FileMode.Create)
                                             Uebertragen(Quelle, Ziel, Quelle.Length, LokaleDatei, False)
                                         End Using
                                         Abschlussantwort()
                                     End Sub)
    End Function

    Public Function PutFile(LokaleDatei As String, RemoteDatei As String) As Boolean
        Return Ausfuehren("PutFile", Sub()
                                         Using Quelle As New FileStream(LokaleDatei, FileMode.Open, FileAccess.Read),
                                               Ziel As Stream = Client.OpenWrite(RemoteDatei, FtpDataType.Binary)
                                             Uebertragen(Quelle, Ziel, Quelle.Length, RemoteDatei, True)
                                         End Using
                                         Abschlussantwort()
                                     End Sub)
    End Function

    ' The server's reply after the data connection of a transfer is closed.
    Private Sub Abschlussantwort()
        Dim Antwort As FtpReply = Client.GetReply()
        If Not Antwort.Success Then Throw New IOException(Antwort.Code & " " & Antwort.Message)
    End Sub

    ' Copies a transfer in blocks and raises the progress events; an abort ends it with an exception.
    Private Sub Uebertragen(Quelle As Stream, Ziel As Stream, Gesamt As Long, Pfad As String, Upload As Boolean)
        Dim Puffer(65535) As Byte
        Dim Anzahl As Integer
        Dim Bytes As Long = 0
        Dim Prozent As Integer = -1
        Dim Uhr As Stopwatch = Stopwatch.StartNew()
        If EnableEvents Then
            If Upload Then RaiseEvent OnBeginUploadFile(Me, New FtpTreeEventArgs(Pfad, Gesamt)) Else RaiseEvent OnBeginDownloadFile(Me, New FtpTreeEventArgs(Pfad, Gesamt))
        End If
        Do
            ' Here the abort check runs once before each 64 KB block, whatever HeartbeatMs holds.
            ' Chilkat raises OnAbortCheck every HeartbeatMs milliseconds instead, and not at all
            ' while HeartbeatMs is 0.
            If EnableEvents Then
                Dim Abbruch As New AbortCheckEventArgs
                RaiseEvent OnAbortCheck(Me, Abbruch)
                If Abbruch.Abort Then Throw New OperationCanceledException("aborted by application")
            End If
            Anzahl = Quelle.Read(Puffer, 0, Puffer.Length)
            If Anzahl <= 0 Then Exit Do
            Ziel.Write(Puffer, 0, Anzahl)
            Bytes += Anzahl
            If EnableEvents Then
                Dim Rate As New DataRateEventArgs(Bytes, CLng(Bytes / Math.Max(Uhr.Elapsed.TotalSeconds, 0.001)))
                If Upload Then RaiseEvent OnUploadRate(Me, Rate) Else RaiseEvent OnDownloadRate(Me, Rate)
                If Gesamt > 0 AndAlso CInt(100 * Bytes \ Gesamt) <> Prozent Then
                    Prozent = CInt(100 * Bytes \ Gesamt)
                    RaiseEvent OnPercentDone(Me, New PercentDoneEventArgs(Prozent))
                End If
            End If
        Loop
        Ziel.Close()
        If EnableEvents Then
            If Upload Then RaiseEvent OnEndUploadFile(Me, New FtpTreeEventArgs(Pfad, Bytes)) Else RaiseEvent OnEndDownloadFile(Me, New FtpTreeEventArgs(Pfad, Bytes))
        End If
    End Sub
End Class
