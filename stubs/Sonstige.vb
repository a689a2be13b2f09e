' Stand-in for the Chilkat component library: Global, Http, SFtp, Rest, BinData, Crypt2 and the classes
' that RalreVan only declares. Only the members that RalreVan calls; see README.md.
Public Class [Global]
    Inherits Komponente

    ' The licence check: no code unlocks this stand-in.
    Public Function UnlockBundle(Freischaltcode As String) As Boolean
        Return UnlockComponent(Freischaltcode)
    End Function
End Class

' The program sends no HTTP request: the events are declared for its handlers.
Public Class Http
    Inherits Komponente
    Public Event OnPercentDone(sender As Object, args As PercentDoneEventArgs)
    Public Event OnHttpBeginReceive(sender As Object, args As StatusEventArgs)
    Public Event OnHttpEndReceive(sender As Object, args As StatusEventArgs)
    Public Event OnReceiveRate(sender As Object, args As DataRateEventArgs)
    Public Event OnProgressInfo(sender As Object, args As ProgressInfoEventArgs)
    Public Property HeartbeatMs As Integer
    Public Property RedirectVerb As String = "GET"
End Class

' The program never connects it.
Public Class SFtp
    Inherits Komponente
    Public Property HeartbeatMs As Integer
    Public Function Disconnect() As Boolean
        Return True
    End Function
End Class

Public Class Rest
    Public Event OnPercentDone(sender As Object, args As PercentDoneEventArgs)
End Class

Public Class HttpResponse
End Class

Public Class JsonObject
End Class

Public Class Imap
End Class

Public Class BinData
    Private Daten As New List(Of Byte)

    Public Function LoadFile(Pfad As String) As Boolean
        Try
            Daten = New List(Of Byte)(File.ReadAllBytes(Pfad))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetEncoded(Kodierung As String) As String
        Return Convert.ToBase64String(Daten.ToArray())
    End Function

    Public Function AppendEncoded(Text As String, Kodierung As String) As Boolean
        Try
            Daten.AddRange(Convert.FromBase64String(Text))
            Return True
        Catch ex As FormatException
            Return False
        End Try
    End Function

    Public Function WriteFile(Pfad As String) As Boolean
        Try
            File.WriteAllBytes(Pfad, Daten.ToArray())
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

Public Class Crypt2
    Public Property HashAlgorithm As String = "md5"
    Public Property EncodingMode As String = "hex"

    Public Function HashStringENC(Eingabe As String) As String
        Using Hash = Security.Cryptography.HashAlgorithm.Create(HashAlgorithm.ToUpper)
            Return BitConverter.ToString(Hash.ComputeHash(System.Text.Encoding.UTF8.GetBytes(Eingabe))).Replace("-", "")
        End Using
    End Function
End Class
