' Stand-in for the Chilkat component library (Chilkat.Zip): ZIP files through SharpZipLib.
' Only the members that RalreVan calls; see README.md.
Imports ICSharpCode.SharpZipLib.Zip

Public Class Zip
    Inherits Komponente

    Public Property PasswordProtect As Boolean
    Public Property DecryptPassword As String = ""
    Private Zipdatei As String = ""
    Private Kennwort As String = ""
    Private Eintraege As New Dictionary(Of String, String)

    Public Function NewZip(Pfad As String) As Boolean
        Zipdatei = Pfad
        Eintraege.Clear()
        Kennwort = ""
        PasswordProtect = False
        Return True
    End Function

    Public Sub SetPassword(Passwort As String)
        Kennwort = Passwort
    End Sub

    ' A folder adds its files under its own name, those of its subfolders too when Rekursiv is set.
    Public Function AppendOneFileOrDir(Pfad As String, Rekursiv As Boolean) As Boolean
        If File.Exists(Pfad) Then
            Eintraege(Path.GetFileName(Pfad)) = Pfad
        ElseIf Directory.Exists(Pfad) Then
            Dim Basis As String = Path.GetDirectoryName(Path.GetFullPath(Pfad).TrimEnd(Path.DirectorySeparatorChar))
            For Each Datei In Directory.GetFiles(Pfad, "*", If(Rekursiv, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
                Eintraege(Path.GetFullPath(Datei).Substring(Basis.Length + 1).Replace("\", "/")) = Datei
            Next
        Else
            ' LastErrorText is set only when a call fails and is not cleared when one succeeds, so
            ' an earlier message can remain; the Chilkat class fills it after every method call,
            ' including successful ones.
            LastErrorText = "AppendOneFileOrDir: not found: " & Pfad
            Return False
        End If
        Return True
    End Function

    Public Function WriteZipAndClose() As Boolean
        Try
            Using Ausgabe As New ZipOutputStream(File.Create(Zipdatei))
                If PasswordProtect Then Ausgabe.Password = Kennwort
                For Each Eintrag In Eintraege
                    Ausgabe.PutNextEntry(New ZipEntry(Eintrag.Key) With {.DateTime = File.GetLastWriteTime(Eintrag.Value)})
                    Using Quelle = File.OpenRead(Eintrag.Value)
                        Quelle.CopyTo(Ausgabe)
                    End Using
                Next
            End Using
            Eintraege.Clear()
            Return True
        Catch ex As Exception
            LastErrorText = "WriteZipAndClose: " & ex.Message
            Return False
        End Try
    End Function

    Public Function OpenZip(Pfad As String) As Boolean
        Try
            ' This only checks that the archive can be read and keeps just its path, whereas
            ' Chilkat's OpenZip loads the archive's entries into the object.
            Using Test As New ZipFile(Pfad)
            End Using
            Zipdatei = Pfad
            Return True
        Catch ex As Exception
            LastErrorText = "OpenZip: " & ex.Message
            Return False
        End Try
    End Function

    ' Returns the count of unzipped files, or -1 when it fails (a wrong password among others).
    Public Function Unzip(Zielordner As String) As Integer
        Dim Anzahl As Integer = 0
        Try
            Using Archiv As New ZipFile(Zipdatei)
                If DecryptPassword <> "" Then Archiv.Password = DecryptPassword
                For Each Eintrag As ZipEntry In Archiv
                    Dim Ziel As String = Path.Combine(Zielordner, Eintrag.Name)
                    If Eintrag.IsDirectory Then
                        Directory.CreateDirectory(Ziel)
                        Continue For
                    End If
                    Directory.CreateDirectory(Path.GetDirectoryName(Ziel))
                    Using Quelle = Archiv.GetInputStream(Eintrag), Ausgabe = File.Create(Ziel)
                        Quelle.CopyTo(Ausgabe)
                    End Using
                    Anzahl += 1
                Next
            End Using
            Return Anzahl
        Catch ex As Exception
            LastErrorText = "Unzip: " & ex.Message
            Return -1
        End Try
    End Function
End Class
