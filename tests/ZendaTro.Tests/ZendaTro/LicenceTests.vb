' These tests call DorvoTor's licence checks and assert on their outcome: key verification, the
' update-period check with and without a label, and the reading of a licence number. Where a test
' changes ObjParametresClient, directly or through InterpreteNumLicenceClient, EtatPartage
' restores it afterwards.
Imports System.Windows.Forms
Imports Xunit
Imports ZendaTro

Namespace Bibliotheque

    ''' <summary>The licence and update-period checks refuse what they must refuse.</summary>
    <Collection("DorvoTor")>
    Public Class LicenceTests

        <Theory>
        <InlineData("123")>
        <InlineData("ZZZZ")>
        <InlineData("")>
        Public Sub VerifClesControle_RefuseUneCleFausse(cle As String)
            ' A short key, a key of letters and an empty key must all be refused with False.
            Assert.False(DorvoTor.VerifClesControle(cle, "CLIENT42", "motdepasse"))
        End Sub

        ''' <summary>Days since the last successful connection, against a 180-day period and a 15-day reminder.</summary>
        <Theory>
        <InlineData(200, True, False, "dépassée depuis 20 jour(s)")>
        <InlineData(20000, True, False, "pas complètement terminée")>
        <InlineData(170, False, True, "Il vous reste 10 jour(s)")>
        <InlineData(30, False, False, "")>
        Public Sub VerifieValiditeMaj_SignaleLaFinDePeriodeEtLeRappel(joursEcoules As Integer, expireAttendu As Boolean, rappelAttendu As Boolean, message As String)
            Using etat As New EtatPartage()
                ' Worked cases against a 180-day period: 200 days is 20 days past it, so the
                ' update is expired. 170 days leaves 10 days, which is within the 15-day reminder.
                ' 30 days leaves 150 days, so nothing is reported. 20000 days reports an
                ' unfinished update instead of a day count.
                DorvoTor.ObjParametresClient = New ParametresClient With {
                    .DateDerniereConnexionOK = Now.AddDays(-joursEcoules), .ValiditeMAJ = 180, .DureeRappel = 15}
                ' The label receives the message; in the 30-day case the expected text is empty,
                ' so Contains passes whatever the label holds.
                Dim lbl As New Label()
                Dim majExpiree, rappel As Boolean

                DorvoTor.VerifieValiditeMaj(lbl, majExpiree, rappel)

                Assert.Equal(expireAttendu, majExpiree)
                Assert.Equal(rappelAttendu, rappel)
                Assert.Contains(message, lbl.Text)
            End Using
        End Sub

        ''' <summary>The login screen of TelviVel passes no label: an expired period still blocks.</summary>
        <Theory>
        <InlineData(400)>
        <InlineData(20000)>
        Public Sub VerifieValiditeMaj_SansEtiquette_UnePeriodeDepasseeExpire(joursEcoules As Integer)
            Using etat As New EtatPartage()
                DorvoTor.ObjParametresClient = New ParametresClient With {
                    .DateDerniereConnexionOK = Now.AddDays(-joursEcoules), .ValiditeMAJ = 180, .DureeRappel = 15}
                Dim majExpiree, rappel As Boolean

                ' Without a label there is nowhere to write a message, but majExpiree must still
                ' be set.
                DorvoTor.VerifieValiditeMaj(Nothing, majExpiree, rappel)

                Assert.True(majExpiree)
            End Using
        End Sub

        <Fact>
        Public Sub InterpreteNumLicenceClient_UneExpirationPasseeDonneUneDateDepassee()
            Using etat As New EtatPartage()
                ' No software bit set, not active, expiry letters A/A: January 2001.
                Assert.True(DorvoTor.InterpreteNumLicenceClient("00000000AA0000", True))

                ' The expiry falls on the last day of the encoded month, not the first.
                Assert.Equal(New Date(2001, 1, 31), DorvoTor.ObjParametresClient.DateExpirationLicence)
                Assert.True(DorvoTor.ObjParametresClient.DateExpirationLicence < Today)
                Assert.False(DorvoTor.ObjParametresClient.Actif)
                Assert.Equal(0, DorvoTor.ObjParametresClient.Logiciel01)
            End Using
        End Sub

    End Class

End Namespace
