' Stand-in for the Chilkat component library (Chilkat.SshTunnel): port forwarding through SSH.NET.
' Only the members that RalreVan calls; see README.md.
Imports Renci.SshNet

Public Class SshTunnel
    Inherits Komponente

    Public Property ConnectTimeoutMs As Integer = 30000
    ''' <summary>
    ''' This stub only stores the flag. In Chilkat, True puts more detail into LastErrorText.
    ''' </summary>
    Public Property VerboseLogging As Boolean
    Public Property DestHostname As String = ""
    Public Property DestPort As Integer
    Private Host As String = ""
    Private Port As Integer
    Private Client As SshClient
    Private Weiterleitung As ForwardedPortLocal

    ' Checks that the SSH server answers; AuthenticatePw then opens the SSH connection itself.
    Public Function Connect(Hostname As String, SshPort As Integer) As Boolean
        Host = Hostname
        Port = SshPort
        Try
            Using Probe As New Net.Sockets.TcpClient()
                If Not Probe.ConnectAsync(Hostname, SshPort).Wait(ConnectTimeoutMs) Then
                    LastErrorText = "Connect: timeout waiting for connect to " & Hostname & ":" & SshPort
                    Return False
                End If
            End Using
            Return True
        Catch ex As Exception
            LastErrorText = "Connect: Connection attempt failed (" & Hostname & ":" & SshPort & "): " & ex.GetBaseException().Message
            Return False
        End Try
    End Function

    Public Function AuthenticatePw(Benutzer As String, Kennwort As String) As Boolean
        Try
            Client = New SshClient(New ConnectionInfo(Host, Port, Benutzer, New PasswordAuthenticationMethod(Benutzer, Kennwort)) With {.Timeout = TimeSpan.FromMilliseconds(ConnectTimeoutMs)})
            Client.Connect()
            Return True
        Catch ex As Common.SshAuthenticationException
            LastErrorText = "AuthenticatePw: password error: " & ex.Message
        Catch ex As Exception
            LastErrorText = "AuthenticatePw: " & ex.Message
        End Try
        CloseTunnel(True)
        Return False
    End Function

    Public Function IsSshConnected() As Boolean
        Return Client IsNot Nothing AndAlso Client.IsConnected
    End Function

    ' Listens on the local port and carries each client through SSH to DestHostname:DestPort.
    Public Function BeginAccepting(LokalerPort As Integer) As Boolean
        Try
            Weiterleitung = New ForwardedPortLocal("127.0.0.1", CUInt(LokalerPort), DestHostname, CUInt(DestPort))
            Client.AddForwardedPort(Weiterleitung)
            Weiterleitung.Start()
            Return True
        Catch ex As Exception
            LastErrorText = "BeginAccepting: failed to start the background listener on port " & LokalerPort & ": " & ex.Message
            StopAccepting(True)
            Return False
        End Try
    End Function

    Public Function StopAccepting(kill As Boolean) As Boolean
        If Weiterleitung IsNot Nothing Then
            If Weiterleitung.IsStarted Then Weiterleitung.Stop()
            Client.RemoveForwardedPort(Weiterleitung)
            Weiterleitung.Dispose()
            Weiterleitung = Nothing
        End If
        Return True
    End Function

    ' Stopping the forwarding has closed its channels already.
    Public Function DisconnectAllClients(kill As Boolean) As Boolean
        ' Here nothing is closed, and the call gives False while a forwarding runs. Chilkat's
        ' DisconnectAllClients disconnects the tunnel's clients.
        Return Weiterleitung Is Nothing
    End Function

    Public Function CloseTunnel(kill As Boolean) As Boolean
        StopAccepting(kill)
        If Client IsNot Nothing Then
            Client.Dispose()
            Client = Nothing
        End If
        Return True
    End Function

    Public Overrides Sub Dispose()
        CloseTunnel(True)
    End Sub
End Class
