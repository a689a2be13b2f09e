Module mdlAllgemein

    Public Meldung As String = ""
    '### Protokoll darf Nothing sein, dann wird nichts protokolliert.
    Public Protokoll As Protokollierung
    '### 10 = alles (ausführlich), 999 = nur Wichtiges. Fehler werden immer geschrieben.
    Public Protokoll_Protokollierstufe As Integer = 999
    Public TreeView_keys As New List(Of String)
    '### Das Formular, das Bild und Fortschritt einer Übertragung zeigt (siehe Chilkatrest_OnPercentDone).
    Public MediaQueueFormular As FrmChilkat

    Function IsIde() As Boolean
        Return Debugger.IsAttached
    End Function

    Function IntegerNotDBNull(ByVal Wert As Object, ByVal Standardwert As Integer) As Integer
        If IsNothing(Wert) OrElse IsDBNull(Wert) OrElse Not IsNumeric(Wert) Then
            Return Standardwert
        End If
        Return CInt(Wert)
    End Function

    Function StringNOTDBNull(ByVal Wert As Object, ByVal Standardwert As String) As String
        If IsNothing(Wert) OrElse IsDBNull(Wert) Then
            Return Standardwert
        End If
        Return Wert.ToString
    End Function

    Function Replacestr(ByVal Text As String, ByVal Alt As String, ByVal Neu As String) As String
        Return Replace(Text, Alt, Neu)
    End Function

    '### Sekunden von Uhrzeit2 bis Uhrzeit1.
    Function ZeitdifferenzZweiUhrzeiten(ByVal Uhrzeit1 As DateTime, ByVal Uhrzeit2 As DateTime) As Long
        Return DateDiff(DateInterval.Second, Uhrzeit2, Uhrzeit1)
    End Function

    Function BytesToKilobytes(ByVal Bytes As Long) As Double
        Return Math.Round(Bytes / 1024, 2)
    End Function

    Sub MediaQueueFormularupdate(ByVal Bild As Image, ByVal Prozent As Integer)
        MediaQueueFormular.PicBoxUpload.Image = Bild
        MediaQueueFormular.PBFortschritt.Value = Math.Max(0, Math.Min(100, Prozent))
        MediaQueueFormular.Refresh()
    End Sub

End Module

'### Schreibt die Einträge mit Uhrzeit in die Protokolldatei, für die es angelegt wurde.
Public Class Protokollierung

    Public ReadOnly Protokolldatei As String

    Public Sub New(ByVal Dateiname As String)
        Protokolldatei = Dateiname
    End Sub

    Private Sub Schreiben(ByVal Text As String)
        IO.File.AppendAllText(Protokolldatei, Now.ToString("dd.MM.yyyy HH:mm:ss") & " " & Text & vbNewLine)
    End Sub

    Public Sub WriteEntry(ByVal Text As String, ByVal Stufe As Integer)
        If Stufe >= Protokoll_Protokollierstufe Then
            Schreiben(Text)
        End If
    End Sub

    '### Wie WriteEntry, mit dem Namen der aufrufenden Prozedur.
    Public Sub WriteEntryProcedure(ByVal Text As String, ByVal Stufe As Integer)
        WriteEntry(New StackFrame(1).GetMethod().Name & ": " & Text, Stufe)
    End Sub

    Public Sub WriteErrorEntry(ByVal Text As String)
        Schreiben("FEHLER: " & Text)
    End Sub

End Class
