Imports ZendaTro

''' <summary>
''' Report screen of the tool: lists the reports of the tool's "Editions" objects, one check box
''' each, and sorts their fiches into reports, sub-reports, tables (the synthesis tables apart)
''' and the entered-data report, which Editions reads when it builds a document. panelRapports is
''' the question host that the RES_ menu fills with the results screen: the preview and print
''' buttons of that host generate its ticked editions (ucEdition.LanceFusion).
''' </summary>
Public Class ucRapports

    Public Enum eTypeRapports
        editions = 0
        preparation = 1
        intermediaire = 2
    End Enum

    Public Property typerapport As eTypeRapports = eTypeRapports.editions
    Public Property TabTexteConclusion As ArrayList
    Public Property TypeProductivite As String

    Private ReadOnly _cases As New Dictionary(Of String, CheckBox)
    Private ReadOnly _sousRapports As New ArrayList
    Private ReadOnly _tableaux As New ArrayList
    Private ReadOnly _tableauxSynthese As New ArrayList
    Private _donneesSaisies As Fiche

    ''' <summary>
    ''' Fiches of every "Editions" object of the tool, from the object itself or from its scenario.
    ''' </summary>
    Private Function FichesDuLogiciel() As ArrayList
        Dim fiches As New ArrayList
        For Each objet As ObjetGraphique In Communs.monLogiciel
            If objet.Type = Communs.GSO_RAPPORTS Then
                If objet.ListeFiches IsNot Nothing AndAlso objet.ListeFiches.Count > 0 Then
                    fiches.AddRange(objet.ListeFiches)
                Else
                    fiches.AddRange(Fiche.ListeFichesOfScenario(objet.CodeScenario))
                End If
            End If
        Next
        Return fiches
    End Function

    ''' <summary>
    ''' Rebuilds the lists; with avecCases each report gets a new check box (checked) in
    ''' panelRapports, which the caller has emptied. Without, the host and the boxes stay as they
    ''' are: the results screen may be on it, and the boxes keep the choices made.
    ''' </summary>
    Public Sub creelisteRapports(ByVal avecCases As Boolean)
        If avecCases Then _cases.Clear()
        _sousRapports.Clear()
        _tableaux.Clear()
        _tableauxSynthese.Clear()
        _donneesSaisies = Nothing
        Dim y As Integer = 10
        For Each f As Fiche In FichesDuLogiciel()
            If f.Annulation Then Continue For
            Select Case f.Type
                Case Fiche.eTypeFiche.RapportDordabex
                    If avecCases AndAlso Not _cases.ContainsKey(f.Code) Then
                        Dim cb As New CheckBox With {.Text = f.Nom, .Checked = True, .AutoSize = True, .Location = New Drawing.Point(10, y), .Tag = f}
                        _cases.Add(f.Code, cb)
                        panelRapports.Controls.Add(cb)
                        y += 25
                    End If
                Case Fiche.eTypeFiche.SousRapportDordabex
                    _sousRapports.Add(f)
                Case Fiche.eTypeFiche.TableauDordabex
                    If f.Code IsNot Nothing AndAlso f.Code.ToUpper.Contains("SYNTH") Then
                        _tableauxSynthese.Add(f)
                    Else
                        _tableaux.Add(f)
                    End If
                Case Fiche.eTypeFiche.DonneesSaisies
                    _donneesSaisies = f
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Whether a fiche goes into the document: never when cancelled; when it has a check box and
    ''' the box is not ignored, as the box says; otherwise siAbsente.
    ''' </summary>
    Public Function affiche(ByVal f As Fiche, Optional ByVal ignorerCase As Boolean = False, Optional ByVal siAbsente As Boolean = True) As Boolean
        If f Is Nothing OrElse f.Annulation Then Return False
        If Not ignorerCase AndAlso f.Code IsNot Nothing AndAlso _cases.ContainsKey(f.Code) Then Return _cases(f.Code).Checked
        Return ignorerCase OrElse siAbsente
    End Function

    Public ReadOnly Property ListeSousRapport As ArrayList
        Get
            Return _sousRapports
        End Get
    End Property

    ''' <summary>
    ''' A new list each time: Editions appends the synthesis tables to it.
    ''' </summary>
    Public ReadOnly Property listeDesTableauxOrdonnee As ArrayList
        Get
            Return New ArrayList(_tableaux)
        End Get
    End Property

    Public ReadOnly Property TableauxDeSynthese As ArrayList
        Get
            Return _tableauxSynthese
        End Get
    End Property

    Public ReadOnly Property TableauDeSynthese As Fiche
        Get
            If _tableauxSynthese.Count = 0 AndAlso _tableaux.Count = 0 Then creelisteRapports(False)
            Return If(_tableauxSynthese.Count > 0, CType(_tableauxSynthese(0), Fiche), Nothing)
        End Get
    End Property

    Public Function RapportDonneesSaisies() As Fiche
        If _donneesSaisies Is Nothing Then creelisteRapports(False)
        Return _donneesSaisies
    End Function

End Class
