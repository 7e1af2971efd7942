' Checks study duplication end to end: it writes a client with one study, one answer and one
' career period, then drives the duplication control inside its form as a user would. The control
' is given the client and the source study, a name is typed, and the button is clicked while the
' fixture's timer closes the closing message box. Afterwards the database must hold a second study
' with that name, carrying the same answer and period under its own number.
Imports Xunit
Imports Programme = Dordabex
Imports Commun = Dordabex.Communs.Communs

Namespace DordabexTests

    ''' <summary>
    ''' The study duplication: a new study under the chosen name with a copy of the study's answers and career periods.
    ''' </summary>
    <Collection("Dordabex")>
    Public Class DuplicationTests

        ''' <summary>
        ''' The collection fixture that xUnit passes to every class in the "Dordabex" collection, so
        ''' these tests share its setup.
        ''' </summary>
        Private ReadOnly _dx As DordabexFixture

        Public Sub New(dx As DordabexFixture)
            _dx = dx
        End Sub

        <Fact>
        Public Sub Dupliquer_CreeLEtudeEtCopieSesReponses()
            Dim client As New ZendaTro.Client()
            client.Nom = "Duplication"
            client.DateCreation = Now
            client.DateModification = Now
            Assert.True(client.Insert() >= 0)
            Dim etude As New ZendaTro.Etude(client.Code, 0, Now, "", DordabexFixture.Login, "", False, True, 0, 0, "", Nothing, ZendaTro.Etude.eTypeEtude.DORDABEX, "Etude d'origine")
            Assert.Equal(1, etude.Insert())
            Assert.True(New ZendaTro.Reponse("101", client.Code, etude.Numero, "32000", "", Now, DordabexFixture.Login).Insert() >= 0)
            Dim periode As New ZendaTro.CarrieresPeriodes(client.Code, ZendaTro.Regimes.ObtenirRegime("RG"), New Date(2010, 1, 1), New Date(2015, 12, 31))
            ' The period is tied to the source study's number, so the duplication can find it and
            ' the final query can look for it under the copy's number.
            periode.NumEtude = etude.Numero
            Assert.True(periode.InsertCarrieresPeriodes() >= 0)

            Using f As New Programme.frmDuplicationDossier()
                Dim uc As Programme.ucDuplicationDossier = f.Controls.OfType(Of Programme.ucDuplicationDossier)().Single()
                ' The control is primed in order: first the client, then its name, then its
                ' studies loaded with the original's number.
                uc.ObtenirClientEnCours(client)
                uc.InitNomClient()
                uc.ChargeEtudes(etude.Numero)
                ' The form is shown first, because PerformClick raises Click only on a button that
                ' can be selected, and a hidden one cannot.
                f.Show()
                CType(uc.Controls.Find("txtNomEtudeDupliquer", True)(0), TextBox).Text = "Copie"
                ' The duplication ends on a message box: it is closed as soon as it opens.
                Using fermeture As Timer = DordabexFixture.RepondreAuxDialogues()
                    CType(uc.Controls.Find("btDupliquer", True)(0), Button).PerformClick()
                    fermeture.Stop()
                End Using
                Assert.True(uc.aDuplique)
            End Using

            Dim etudes As List(Of ZendaTro.Etude) = ZendaTro.Etude.ListeEtude(client.Code, 0, False, Nothing, Nothing, True, True, False, Nothing, ZendaTro.Etude.eTypeEtude.DORDABEX, Nothing).Cast(Of ZendaTro.Etude)().ToList()
            ' Single also fails if the click made two copies, since the original is labelled
            ' "Etude d'origine".
            Dim copie As ZendaTro.Etude = etudes.Single(Function(e) e.Libelle = "Copie")
            Assert.NotEqual(etude.Numero, copie.Numero)
            Dim reponses As DataSet = ZendaTro.Reponse.SelectReponse(Nothing, client.Code, copie.Numero, Nothing, Nothing, False, Nothing, False, False)
            ' The answer to question 101, "32000", reads as "101:32000", and it must be the copy's
            ' only answer.
            Assert.Equal({"101:32000"}, reponses.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("rp_codeQuestion")) & ":" & CStr(r("rp_reponse"))).ToArray())
            Dim periodes As New DataSet
            Assert.True(ZendaTro.DorvoTor.ObjGestionBDClient.ExecuteSelect("SELECT cp_Regime, cp_DateDebut FROM CarrieresPeriodes WHERE cp_ClientID = '" & client.Code & "' AND cp_numEtude = " & copie.Numero, periodes, "P"))
            ' The period that began on 1 January 2010 under RG reads as "RG:2010"; only the start
            ' year is compared.
            Assert.Equal({"RG:2010"}, periodes.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("cp_Regime")) & ":" & CDate(r("cp_DateDebut")).Year).ToArray())
        End Sub

    End Class

End Namespace
