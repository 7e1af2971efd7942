Imports System.Threading
Imports Dordabex.FctSQL
Imports Dordabex.FctCalculDiverses
Imports Dordabex.FonctionsGeneriques
Imports Dordabex.FonctionsExportMSOffice

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPrincipale
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The condition is True only when Dispose is called explicitly, not from a finalizer, so
        ' the container is released only on that path; components stays Nothing when the form
        ' holds no components, and the Nothing check avoids a NullReferenceException.
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        ' The base call runs whether or not the branch above ran, so the form's own handle and
        ' child controls are always released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring these fields WithEvents lets Handles clauses attach to them, and assigning a new
    ''' control to such a field moves those handlers from the old instance to the new one.
    ''' </summary>
    Friend WithEvents lblfiche As System.Windows.Forms.Label
    Friend WithEvents lblrechercheclient As System.Windows.Forms.Label
    Friend WithEvents lblChoixScenario As System.Windows.Forms.Label
    Friend WithEvents lblcreationclient As System.Windows.Forms.Label
    Friend WithEvents lblchoisirclient As System.Windows.Forms.Label
    Friend WithEvents pnlMenu As System.Windows.Forms.Panel
    Friend WithEvents lbltitreZone As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lblClient As System.Windows.Forms.Label
    Friend WithEvents lblsociete As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents lblQuitter As System.Windows.Forms.Label
    Friend WithEvents lblQuestionPreliminaire As System.Windows.Forms.Label
    Friend WithEvents pnlEcrans As System.Windows.Forms.Panel
    ''' <summary>
    ''' Two separate instances of ucChoixEtude exist, and each raises its own events.
    ''' </summary>
    Friend WithEvents UcChoixEtude1 As Dordabex.ucChoixEtude
    Friend WithEvents UcChoixEtude2 As Dordabex.ucChoixEtude
    Friend WithEvents UcRapports1 As Dordabex.ucRapports
    Friend WithEvents UcTableaux1 As Dordabex.ucTableaux
    Friend WithEvents UcRecherche1 As Dordabex.UCRecherche
    Friend WithEvents UcFicheClient1 As Dordabex.ucFicheClient
    Friend WithEvents UcQuestions1 As Dordabex.ucQuestions
    Friend WithEvents bquitter As System.Windows.Forms.Button
    Friend WithEvents bretour As System.Windows.Forms.Button
    Friend WithEvents bsuivant As System.Windows.Forms.Button
    Friend WithEvents lblPreparer As System.Windows.Forms.Label
    Friend WithEvents lblSignaletique As System.Windows.Forms.Label
    Friend WithEvents lblGestionClient As System.Windows.Forms.Label
    Friend WithEvents UcCalcul1 As Dordabex.ucCalcul
    Friend WithEvents UcSynthese1 As Dordabex.ucSynthese
    Friend WithEvents UcSyntheseCS1 As Dordabex.ucSyntheseCS
    Friend WithEvents ucSyntheseRetExp1 As Dordabex.ucSyntheseRetExp
    Friend WithEvents ucSyntheseGraphAP1 As Dordabex.ucSyntheseGraphAP
    Friend WithEvents ucSynthesePensionsRetraite1 As Dordabex.ucSynthesePensionsRetraite
    Friend WithEvents pbPreparer As System.Windows.Forms.PictureBox
    Friend WithEvents pbGestionClient As System.Windows.Forms.PictureBox
    Friend WithEvents pbChoixScenario As System.Windows.Forms.PictureBox
    Friend WithEvents pbQuitter As System.Windows.Forms.PictureBox
    Friend WithEvents pnlChargement As System.Windows.Forms.Panel
    Friend WithEvents lblChargement As System.Windows.Forms.Label
    Friend WithEvents lblNomLogiciel As System.Windows.Forms.Label
    Friend WithEvents pnlFinChargement As System.Windows.Forms.Panel
    Friend WithEvents lblFinChargement As System.Windows.Forms.Label
    Friend WithEvents lblVersionBuild As System.Windows.Forms.Label

    ''' <summary>
    ''' Holds an array of strings and is Nothing until something assigns it.
    ''' </summary>
    Private _cmdArgs() As String

    ''' <summary>
    ''' An ArrayList is untyped, so every item read from it comes back as Object and must be cast
    ''' before its members are used.
    ''' </summary>
    Private _listeEcrans As ArrayList
    ''' <summary>
    ''' Starts at 0 when the form is created, so it refers to the first element of any list it
    ''' indexes until it is changed.
    ''' </summary>
    Private _pointeurEcrans As Integer

    ''' <summary>
    ''' Remains Nothing until a thread is assigned; Windows Forms controls may only be touched from
    ''' the thread that created them, so code running on this thread must use Invoke or BeginInvoke
    ''' to reach them.
    ''' </summary>
    Private threadChargement As Thread

End Class
