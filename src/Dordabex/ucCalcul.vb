Imports System.ComponentModel
Imports ClosedXML
Imports ClosedXML.Excel
Imports DevExpress.XtraCharts
Imports Welvovo.Shared.Utils
Imports Welvovo.Shared.Utils.RIS
Imports ZendaTro

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucCalcul
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Releases the component container only on an explicit Dispose(True), and the check skips
        ' the call while components is still Nothing.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base class release runs on every path, including finalization, where disposing is
        ' False.
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lbl7 As Label
    Friend WithEvents lbl6 As Label
    Friend WithEvents lbl5 As Label
    Friend WithEvents lbl4 As Label
    Friend WithEvents lbl3 As Label
    Friend WithEvents lbl2 As Label
    Friend WithEvents pb1 As PictureBox
    Friend WithEvents lbl1 As Label
    Friend WithEvents pbarTorveren As ZendaTro.ProgressTorveren
    Friend WithEvents pbBandeauCalculs As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so code run from its ticks can update
    ''' the labels and picture boxes directly.
    ''' </summary>
    Friend WithEvents CycleBandeau As System.Windows.Forms.Timer
    Friend WithEvents pnlDebugBonus As System.Windows.Forms.Panel
    Friend WithEvents ckbDebugBonusForceBrute As System.Windows.Forms.CheckBox
    Friend WithEvents ckbDebugBonusExporterResultats As System.Windows.Forms.CheckBox
    Friend WithEvents lblDebugBonusTitre As System.Windows.Forms.Label
    Friend WithEvents lblDebugBonusForceBrute As System.Windows.Forms.Label
    Friend WithEvents tbDebugBonusForceBrutePas As System.Windows.Forms.TextBox
    Friend WithEvents lblDebugBonusForceBrutePas As System.Windows.Forms.Label
    Friend WithEvents tbDebugBonusNomFichierResultatsForceBrute As System.Windows.Forms.TextBox
    Friend WithEvents lblDebugBonusNomFichierResultatsForceBrute As System.Windows.Forms.Label
    Friend WithEvents tbDebugBonusNomFichierResultats As System.Windows.Forms.TextBox
    Friend WithEvents lblDebugBonusNomFichierResultats As System.Windows.Forms.Label

    ''' <summary>
    ''' This is per-instance state that keeps its value between calls and starts at 1 for every new
    ''' control.
    ''' </summary>
    Private indexImageBandeauCourante As Integer = 1

    ''' <summary>
    ''' InitializeComponent creates and assigns the control fields above, and they are all Nothing
    ''' until it has run, so it must come first.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#Disable Warning

#Enable Warning

    ''' <summary>
    ''' None of the point lists is created at declaration, so each stays Nothing until assigned, and
    ''' reading one earlier throws NullReferenceException.
    ''' </summary>
    Private _listPoints_RO1 As List(Of Double)

    Private _listPoints_RO2 As List(Of Double)

    Private _listPoints_RO3 As List(Of Double)

    Private _listPoints_RO4 As List(Of Double)


    ''' <summary>
    ''' The PF lists follow the same rule as the RO lists: each is Nothing until something assigns
    ''' it.
    ''' </summary>
    Private _listPoints_PF1 As List(Of Double)

    Private _listPoints_PF2 As List(Of Double)

    Private _listPoints_PF3 As List(Of Double)

    Private _listPoints_PF4 As List(Of Double)

End Class
