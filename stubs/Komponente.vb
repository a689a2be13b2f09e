' Stand-in for the Chilkat component library: what its classes share, the licence check among it.
' Only the members that RalreVan calls; see README.md.
Public MustInherit Class Komponente
    Implements IDisposable

    Public Property LastErrorText As String = ""
    Public Property EnableEvents As Boolean = True

    ' The licence check: no code unlocks this stand-in.
    Public Function UnlockComponent(Freischaltcode As String) As Boolean
        LastErrorText = "UnlockComponent: this is a stand-in for the Chilkat library; it unlocks for no code."
        ' In this stub every code gives False. In Chilkat any string starts a 30-day trial and
        ' gives True.
        Return False
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class FtpTreeEventArgs
    Inherits EventArgs
    Public ReadOnly Property Path As String
    Public ReadOnly Property NumBytes As Long
    Public Sub New(Pfad As String, Bytes As Long)
        Path = Pfad
        NumBytes = Bytes
    End Sub
End Class

Public Class PercentDoneEventArgs
    Inherits EventArgs
    Public ReadOnly Property PercentDone As Integer
    Public Sub New(Prozent As Integer)
        PercentDone = Prozent
    End Sub
End Class

Public Class DataRateEventArgs
    Inherits EventArgs
    Public ReadOnly Property ByteCount As Long
    Public ReadOnly Property BytesPerSec As Long
    Public Sub New(Bytes As Long, ProSekunde As Long)
        ByteCount = Bytes
        BytesPerSec = ProSekunde
    End Sub
End Class

Public Class AbortCheckEventArgs
    Inherits EventArgs
    Public Property Abort As Boolean
End Class

Public Class TaskCompletedEventArgs
    Inherits EventArgs
End Class

Public Class StatusEventArgs
    Inherits EventArgs
End Class

Public Class ProgressInfoEventArgs
    Inherits EventArgs
End Class
