Imports ZendaTro.Welvovo.Core
Imports ZendaTro

''' <summary>
''' Offers two links to play the video at _urlVideo in high or low quality, plus a close picture.
''' When the configuration asks for local videos, both links take the part of the URL after "video"
''' and launch a matching executable from the local fscommand folder. Otherwise they open
''' frmAffichageVOD modally with the quality appended to the URL. After any choice, or a click on
''' the close picture, the control disposes of itself, which also removes it from its parent.
''' </summary>
Public Class ucChoixDebitVOD

#Region " Constantes "

    Private _urlVideo As String

#End Region

    Public Sub New(monURL As String)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        _urlVideo = monURL

    End Sub

    Private Sub lnkHautDebit_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkHautDebit.LinkClicked
        Try
            If (DorvoTor.ObjFichierConfig.VODlocale) Then
                Dim laVideoSeule As String = String.Empty
                Try
                    ' Skips "video" and the one character after it, keeping the rest. For
                    ' "x?video=clip1", "video" starts at 2, so the name starts at 8 and runs 5
                    ' characters, giving "clip1".
                    laVideoSeule = _urlVideo.Substring(Me._urlVideo.LastIndexOf("video") + 6, _urlVideo.Length - (_urlVideo.LastIndexOf("video") + 6))
                    If (System.IO.File.Exists(DorvoTor.pathVODLocale + "fscommand\" + laVideoSeule + ".exe")) Then
                        Process.Start(DorvoTor.pathVODLocale + "fscommand\" + laVideoSeule + ".exe")
                    Else
                        ZendaTro.Communs.MessageBoxONYX("Cette vidéo n'est pas disponible pour les démonstrations commerciales.", "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                Catch ex As Exception
                    ' Any failure while extracting the name or starting the executable ends here,
                    ' with laVideoSeule still empty if extraction failed.
                    ZendaTro.Communs.MessageBoxONYX("la vidéo " + laVideoSeule + " est introuvale en local dans le répertoire " + DorvoTor.pathVODLocale + "fscommand\ !", "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)

                End Try
            Else
                ' Only the debit parameter differs between the two links: haut here, bas in the
                ' low quality handler.
                Dim r As New frmAffichageVOD(_urlVideo + "&debit=haut")
                r.ShowDialog()
                r.Dispose()
            End If
            ' Runs after the modal window closes, or right after launching the local executable,
            ' so the choice panel does not stay open after a choice.
            Me.Dispose()

        Catch ex As Exception
            LoggingManager.LogException(ex, "UcVod.UcVOD_MouseClick", LoggingManager.eTypeLogApplication.MODULE)
        End Try
    End Sub


    Private Sub lnkBasDebit_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkBasDebit.LinkClicked
        Try
            If (DorvoTor.ObjFichierConfig.VODlocale) Then
                Dim laVideoSeule As String = String.Empty
                Try
                    laVideoSeule = _urlVideo.Substring(Me._urlVideo.LastIndexOf("video") + 6, _urlVideo.Length - (_urlVideo.LastIndexOf("video") + 6))
                    If (System.IO.File.Exists(DorvoTor.pathVODLocale + "fscommand\" + laVideoSeule + ".exe")) Then
                        Process.Start(DorvoTor.pathVODLocale + "fscommand\" + laVideoSeule + ".exe")
                    Else
                        ZendaTro.Communs.MessageBoxONYX("Cette vidéo n'est pas disponible pour les démonstrations commerciales.", "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                Catch ex As Exception
                    ZendaTro.Communs.MessageBoxONYX("la vidéo " + laVideoSeule + " est introuvale en local dans le répertoire " + DorvoTor.pathVODLocale + "fscommand\ !", "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)

                End Try
            Else

                Dim r As New frmAffichageVOD(_urlVideo + "&debit=bas")
                r.ShowDialog()

                r.Focus()
                r.Dispose()
            End If
            Me.Dispose()

        Catch ex As Exception
            LoggingManager.LogException(ex, "UcVod.UcVOD_MouseClick", LoggingManager.eTypeLogApplication.MODULE)
        End Try

    End Sub

    Private Sub imgfermer_Click(sender As Object, e As EventArgs) Handles imgfermer.Click
        Me.Dispose()
    End Sub
End Class
