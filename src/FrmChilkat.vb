'### Fortschrittsanzeige einer Chilkat Übertragung. Die Ereignisse in mdlChilkat füllen sie.
Public Class FrmChilkat
    Private Sub CmdAbbruch_Click(sender As Object, e As EventArgs) Handles cmdAbbruch.Click
        '### Chilkatftp_OnAbortCheck bricht die Übertragung ab.
        Chilkatftp_AbortButtonPressed = True
    End Sub

    Sub FrmChilkatSetTopMost()
        Me.TopMost = True
    End Sub
End Class
