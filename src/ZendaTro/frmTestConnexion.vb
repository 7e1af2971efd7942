Option Compare Text
Imports System.IO

''' <summary>
''' Loads the current proxy settings from ObjFichierConfig into the text boxes, lets the user run a
''' test, then saves and closes. The test button copies the entered values into ObjFichierConfig,
''' checks internet access, then tries a trial download into a Temp folder under
''' PathApplicationData. The test records its outcome in _resultat. The save button always stores
''' the values, but closes with OK only if a test set _resultat to "OK", so saving without testing
''' returns Cancel.
''' </summary>
Public Class frmTestConnexion
    ''' <summary>
    ''' Empty after Load and "OK" after a passing test. Any other value is a failure message, and a
    ''' failed download gives one starting with "Echec".
    ''' </summary>
    Private _resultat As String

    Private Function VerifZones() As Boolean
        Try
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Exception dans VerifZones", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Try
            lblInfo.Text = String.Empty
            ' A False result skips the network checks and leaves "verifzones faux", which makes a
            ' later save close with Cancel.
            If VerifZones() Then
                ObjFichierConfig.AdresseProxy = Me.txtProxy.Text.Trim()
                ' A blank port becomes 0 and "8080" becomes 8080. Non-numeric text makes CType
                ' throw into the outer Catch, giving "Erreur lors du test".
                If String.IsNullOrEmpty(txtPort.Text.Trim()) Then
                    ObjFichierConfig.PortProxy = 0
                Else
                    ObjFichierConfig.PortProxy = CType(txtPort.Text.Trim(), Integer)
                End If
                ObjFichierConfig.LoginProxy = Me.txtLoginProxy.Text.Trim()
                ObjFichierConfig.MdpProxy = Me.txtMdpProxy.Text.Trim()
                ObjFichierConfig.DomaineProxy = Me.txtDomaine.Text.Trim()
                ' Set before the network checks, so it stays "OK" only if neither the internet
                ' check nor the download overwrites it.
                Me._resultat = "OK"

                ' TEST de connexion
                lblInfo.Text = "Vérification en cours..."
                Cursor.Current = Cursors.WaitCursor
                btnTest.Enabled = False
                ' Repaints the label and cursor before the blocking network calls.
                Application.DoEvents()
                ' Test connexion internet
                If TransfertsHTTP.hasInternet(False, Nothing) Then
                    lblInfo.Text = "Connection Internet OK"
                    lblInfo.Text &= ControlChars.NewLine
                    lblInfo.Text &= "Test de téléchargement en cours..."
                    ' Test Téléchargement
                    Dim objTelechargement As New TransfertsHTTP(New ProgressBar, New Label)
                    Dim testPath As String = PathApplicationData & "Temp\"
                    If Not Directory.Exists(testPath) Then
                        Directory.CreateDirectory(testPath)
                    End If
                    Try
                        ' Download failure is detected two ways, by AbortMAJ being set after the
                        ' call or by an exception, and both produce the same "Echec" message.
                        objTelechargement.BeginDownloadHTTP("http://www.editeur-logiciel.example/telechargements/test.zip", testPath & "test.zip")
                        If AbortMAJ Then
                            Me._resultat = "Echec du test de téléchargement."
                            lblInfo.Text = "Connection Internet OK"
                            lblInfo.Text &= ControlChars.NewLine
                            lblInfo.Text &= Me._resultat
                        End If
                    Catch ex As Exception
                        Me._resultat = "Echec du test de téléchargement."
                        lblInfo.Text = "Connection Internet OK"
                        lblInfo.Text &= ControlChars.NewLine
                        lblInfo.Text &= Me._resultat
                        lblInfo.Text &= ControlChars.NewLine
                        lblInfo.Text &= ex.Message
                    End Try
                    ' The success text is shown only when neither failure path above replaced
                    ' _resultat.
                    If Not Me._resultat.StartsWith("Echec") Then
                        lblInfo.Text = "Connection Internet OK"

                        lblInfo.Text &= ControlChars.NewLine
                        lblInfo.Text &= "Test de téléchargement réussi."
                    End If
                Else
                    Me._resultat = "Connection Internet INACTIVE ou NON DETECTEE..."
                    lblInfo.Text = "Connection Internet INACTIVE ou NON DETECTEE..."
                End If
            Else
                Me._resultat = "verifzones faux"
            End If
        Catch ex As Exception
            Me._resultat = "Erreur lors du test"
            lblInfo.Text = ex.Message
        Finally
            ' Runs even after an exception, so the button is never left disabled.
            Cursor.Current = Cursors.Default
            btnTest.Enabled = True
            Application.DoEvents()
        End Try
    End Sub

    Private Sub btnAnnuler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnuler.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnEnregistrer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnregistrer.Click
        Dim port As Integer = 0
        If String.IsNullOrEmpty(txtPort.Text.Trim()) Then
            port = 0
        Else
            ' Non-numeric text is reported here, before anything is saved or the form closes.
            Try
                port = CType(txtPort.Text.Trim(), Integer)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Port invalide", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End If
        ' The values are saved through MajParametresProxy and also copied into the in-memory
        ' properties, whether or not a test was run.
        ObjFichierConfig.MajParametresProxy(txtProxy.Text.Trim(), port, txtLoginProxy.Text.Trim(), txtMdpProxy.Text.Trim(), txtDomaine.Text.Trim())

        ObjFichierConfig.AdresseProxy = txtProxy.Text.Trim()
        ObjFichierConfig.PortProxy = port
        ObjFichierConfig.LoginProxy = txtLoginProxy.Text.Trim()
        ObjFichierConfig.MdpProxy = txtMdpProxy.Text.Trim()
        ObjFichierConfig.DomaineProxy = txtDomaine.Text.Trim()


        ' Option Compare Text makes this comparison case-insensitive.
        If Me._resultat = "OK" Then
            Me.DialogResult = DialogResult.OK
        Else
            Me.DialogResult = DialogResult.Cancel
        End If
        Me.Close()

    End Sub

    Private Sub Zones_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProxy.TextChanged, txtPort.TextChanged, txtLoginProxy.TextChanged, txtMdpProxy.TextChanged, txtDomaine.TextChanged
        ' Any edit after a test requires a new test before saving can return OK.
        Me._resultat = String.Empty
    End Sub

    Private Sub frmTestConnexion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Clears any earlier outcome so that reopening the dialog needs a new test before it can
        ' return OK.
        Me._resultat = String.Empty

        txtProxy.Text = ObjFichierConfig.AdresseProxy
        ' A port of 0 shows as "0", so an untouched field saves back as 0.
        txtPort.Text = ObjFichierConfig.PortProxy.ToString()
        txtLoginProxy.Text = ObjFichierConfig.LoginProxy
        txtMdpProxy.Text = ObjFichierConfig.MdpProxy
        txtDomaine.Text = ObjFichierConfig.DomaineProxy

    End Sub

End Class
