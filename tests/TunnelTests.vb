' The SSH tunnel through the local SSH server (port 2222, set up by .ci/run) to the local FTP server.
Public Class TunnelTests
    Private Shared Function Daten(SSHPort As Integer, SSHKennwort As String) As Chilkat_SSHTunnel_Struktur
        Dim Tunnel As Chilkat_SSHTunnel_Struktur
        Tunnel.SSHTunnelHost = Host
        Tunnel.SSHTunnelPort = SSHPort
        Tunnel.SSHTunnelUsername = "tunneltest"
        Tunnel.SSHTunnelPassword = SSHKennwort
        Tunnel.SSHTunnelListenIP = Host
        Tunnel.SSHTunnelRemotePort = PortOhne
        Tunnel.SSHTunnelLocalPort = 2221
        Return Tunnel
    End Function

    ' One test, because the module's tunnel object is used up by the first Trennen: a new one meets the licence check.
    <Fact>
    Sub Tunnel_aufbauen_nutzen_und_trennen()
        Assert.Contains("Benutzername oder Kennwort falsch!", ChilkatSSHTunnel_Verbindung_Aufbauen(False, Daten(2222, "falsch")))
        Assert.Contains("Falsche SSH Tunnel-IP Adresse", ChilkatSSHTunnel_Verbindung_Aufbauen(False, Daten(2999, "tunnelpass")))

        Assert.Equal("", ChilkatSSHTunnel_Verbindung_Aufbauen(False, Daten(2222, "tunnelpass")))
        Using Client As New Net.Sockets.TcpClient(Host, 2221), Leser As New StreamReader(Client.GetStream())
            Assert.StartsWith("220", Leser.ReadLine())
        End Using
        Assert.Equal("", ChilkatSSHTunnel_Verbindung_Trennen())
        Assert.Throws(Of Net.Sockets.SocketException)(Sub() Call (New Net.Sockets.TcpClient).Connect(Host, 2221))

        Assert.StartsWith("Fehler beim Entsperren des Chilkat-Moduls", ChilkatSSHTunnel_Verbindung_Aufbauen(False, Daten(2222, "tunnelpass")))
    End Sub
End Class
