Imports ZendaTro
Imports ZendaTro.Dordabex
Imports ZendaTro.Welvovo.Core
Imports Dordabex.Communs

''' <summary>
''' LecteurScenario turns the screen definitions held in the shared list monLogiciel into live
''' controls on a host control and fills them with the client's stored answers. It reads those
''' answers back into monCalculateur.ReponsesAuxQuestions, checks the mandatory ones and runs
''' display rules through the calculator. It also writes the current study to storage and derives
''' departure dates from lookup tables 32 and 33. ChargeLogicielV2 must fill monLogiciel before
''' RetourneEcran, LireScenario or EcranSuivant can find anything. The Shared date helpers use only
''' the global calculator and the current client.
''' </summary>
Public Class LecteurScenario

#Region "Constructeurs"

    ''' <summary>
    ''' The constructor loads three reference tables once, calling each select with empty-string and
    ''' -1 arguments. Within this class only _dtCaissesRegimes is read again, by the Edition branch
    ''' of LireScenario. A select that returns a DataSet with no tables leaves its field Nothing.
    ''' The tables are fetched by name, and a DataTableCollection returns Nothing for an unknown
    ''' name, so a renamed table also leaves the field Nothing.
    ''' </summary>
    Public Sub New()

        Dim dtsMere As DataSet = RegimesGroupes.SelectRegimesGroupes("", "", "")
        If dtsMere.Tables.Count > 0 Then
            _dtGroupesRegimes = dtsMere.Tables("RegimesGroupes")
        End If

        dtsMere = Regimes.SelectRegimes("", "", "", "", "", -1)
        If dtsMere.Tables.Count > 0 Then
            _dtRegimes = dtsMere.Tables("Regimes")
        End If

        dtsMere = RegimesCaisses.SelectRegimesCaisses("", "", "", -1)
        If dtsMere.Tables.Count > 0 Then
            _dtCaissesRegimes = dtsMere.Tables("RegimesCaisses")
        End If

    End Sub
#End Region
#Region "Variables Privées"

    ''' <summary>
    ''' These tables are filled by the constructor and never replaced. Each edition control receives
    ''' its own Copy of _dtCaissesRegimes, so changes made through one control never reach the
    ''' others or this master table.
    ''' </summary>
    Private _dtGroupesRegimes As DataTable
    Private _dtRegimes As DataTable
    Private _dtCaissesRegimes As DataTable


#End Region

    Public ecranAvisiter As Dictionary(Of Integer, Hashtable)

    'Lecture un objet de type scenario à partir d'un objet
    'de nom  "CodeScenario"
    Public Sub LireScenario(ByVal CodeScenario As String, _
                            ByVal Ecran As Control, _
                            Optional ByVal DejaPasse As Boolean = False)


        ' The host is emptied and stamped with its screen definition in Tag. Client-level screens
        ' then get their answers and career periods loaded if needed. The definition's graphic
        ' objects are walked in stored order, adding one control per object by type prefix. Labels
        ' named et_<question> and answer fields named REP_<question> find each other by name,
        ' whichever comes first. After the loop, date handlers are wired, career panels resized
        ' and display conditions applied. Any exception is logged and aborts the rest of the
        ' screen; the cursor is always restored.
        Dim EtudeID As Integer
        Dim monlistechilds As List(Of ZendaTro.ObjetGraphique)
        Dim VerificationCarriere As Boolean = False
        Dim separateur As Boolean = False
        Dim monecran As EcranDordabexClient = Nothing
        Dim EcranCourantComporteReleveCarriere As Boolean = False
        ' pasduplus is the vertical offset subtracted from Edition positions. It stays 0 until an
        ' info label that follows hidden editions computes it in the Case Else branch. From then
        ' on, later editions on the screen are drawn that many pixels higher.
        Dim pasduplus As Integer = 0


        Dim polices() As String
        ' listepointsEditionsCoches queues the positions left free by editions that are not
        ' displayable. A later displayable edition takes the first queued position and queues its
        ' own, so visible editions slide into the gaps in order. It stays Nothing until the first
        ' hidden edition is met, and is set back to Nothing once an info label has used it.
        Dim listepointsEditionsCoches As List(Of System.Drawing.Point) = Nothing
        Try


            Ecran.Cursor = Cursors.WaitCursor

            ' With both ids at 0, RetourneEcran searches by code. If no screen matches, monecran
            ' is Nothing. The host is still cleared and tagged, and the first access to the
            ' definition then fails into the Catch, which logs it.
            monecran = RetourneEcran(0, 0, CodeScenario)

            Dim largeurcontrole As Integer = 500


            ' The separator is looked for before the host is emptied because emptying removes it.
            ' If it existed, it is added again right after clearing. That call casts the host to
            ' ucQuestions, so a separator is only expected on such hosts.
            If Ecran.Controls.Find("SeparateurCarrieres", False).Length > 0 Then
                separateur = True
            End If


            'SIMULATION : DESTRUCTION DES CONTROLES EXISTANT
            If Ecran.GetType.FullName = "Dordabex.ucQuestions" Then
                ' ucQuestions has its own emptying routine. Any other host just has its Controls
                ' collection cleared.
                CType(Ecran, Dordabex.ucQuestions).VideEcran()
            Else
                Ecran.Controls.Clear()
            End If

            Ecran.Tag = monecran

            'SIMULATION : AJOUT DES CONTROLES SUR LE FENETRE
            If separateur Then
                CType(Ecran, Dordabex.ucQuestions).AjouteSeparateurCarrieres()
            End If

            'Ajout d'un test - 27/01/2010 
            If (EtudeCourante Is Nothing AndAlso monecran.TypeScenario = Scenario.eTypeScenario.WIDGET) _
                OrElse CodeScenario = "FicheClient" OrElse CodeScenario = "RechercheClient" _
                OrElse TypeLogiciel = ETypeLogiciel.AffichageEcranDepuisGenerateur _
                OrElse TypeLogiciel = ETypeLogiciel.AffichageTableauDepuisGenerateur Then
                ' Client-level contexts are a WIDGET screen with no open study, the client sheet,
                ' client search and the two generator display modes. They use study number -1 and
                ' clear EtudeCourante, so the answers and careers loaded are the ones stored
                ' outside any study.
                EtudeID = -1
                EtudeCourante = Nothing

                ' Answers are loaded only when the calculator holds none. Answers already in
                ' memory, possibly edited but not yet saved, are therefore not replaced by a
                ' reload.
                If monCalculateur.ReponsesAuxQuestions Is Nothing Then

                    Dordabex.Communs.Fonctions.ChargerReponsesQuestions(ClientEnCours.Code, EtudeID, False)
                End If

                ' Client career periods are loaded once, together with the index built from them
                ' by creetableIndex. Everywhere in this class the table and its index are assigned
                ' as a pair, so a consumer never sees an index built from another table.
                If monCalculateur.htCarrieres Is Nothing Then
                    monCalculateur.htCarrieres = CarrieresPeriodes.ListeCarrieresPeriodesHT(ClientEnCours.Code, Nothing, -1, -1, EtudeID)
                    monCalculateur.tableIndexCarrieres = CarrieresPeriodes.creetableIndex(monCalculateur.htCarrieres)
                End If

                ' Spouse careers are loaded only when the client has a spouse and the calculator's
                ' exact type is CalculateurSR. The check uses GetType Is, so a subclass of
                ' CalculateurSR does not qualify. Unlike the client's careers, this load is not
                ' guarded by a Nothing check, so it runs on every such display.
                If Not ClientEnCours.Conjoint Is Nothing AndAlso monCalculateur.GetType() Is GetType(CalculateurSR) Then

                    CType(monCalculateur, CalculateurSR).htCarrieresConjoint = CarrieresPeriodes.ListeCarrieresPeriodesHT(ClientEnCours.Conjoint.Code, Nothing, -1, -1, EtudeID)
                    monCalculateur.tableIndexCarrieresConjoint = CarrieresPeriodes.creetableIndex(CType(monCalculateur, CalculateurSR).htCarrieresConjoint)

                End If

                ' For WIDGET screens the departure answers are filled in without forcing.
                ' GereDateDepart keeps a valid date already stored under 987, and
                ' GererDateTauxPlein leaves early when a full-rate date already exists.
                If monecran.TypeScenario = Scenario.eTypeScenario.WIDGET Then

                    GereDateDepart(False)
                    GererDateTauxPlein(False)
                End If

            Else
                ' Inside a study, answers belong to that study's number. With no current study,
                ' EtudeID keeps its default of 0.
                If Not EtudeCourante Is Nothing Then EtudeID = EtudeCourante.Numero
            End If

            'calcul des rubriques avant l'affichage de l'ecran
            monCalculateur.preparerCalculateur()   'Charge les régimes

            ' The order of controlesecrans governs z-order, since each added control is brought to
            ' front. It also decides whether a label or its answer field is created first, which
            ' both sides handle.
            monlistechilds = monecran.controlesecrans

            For Each objetg As ZendaTro.ObjetGraphique In monlistechilds


                Dim reponse As String = Nothing
                largeurcontrole = largeurcontrole + 1
                ' Objects whose CodeScenario equals their CodeSousScenario produce no control at
                ' all; only the others are rendered.
                If objetg.CodeScenario = objetg.CodeSousScenario Then
                Else 'TYPE=ECRAN


                    ' The stored answer is looked up by the numeric question code. reponse stays
                    ' Nothing when there is no client, no question code or no stored answer. A
                    ' non-numeric CodeQuestion makes CInt throw; the outer Catch logs it and the
                    ' remaining objects are not built.
                    If Not ClientEnCours Is Nothing AndAlso Not String.IsNullOrEmpty(objetg.CodeQuestion) Then

                        If monCalculateur.ReponsesAuxQuestions.ContainsKey(CInt(objetg.CodeQuestion)) Then

                            reponse = monCalculateur.ReponsesAuxQuestions(CInt(objetg.CodeQuestion)).Libelle

                        End If

                    End If


                    'les deux lignes --> ObjQ = objetg
                    'cette maniere permet un accès aux donnees de la db
                    Dim ObjQ As ZendaTro.Question = Nothing
                    If Not String.IsNullOrEmpty(objetg.CodeQuestion) Then
                        ' ObjQ stays Nothing for objects without a question code. The
                        ' QuestionValeur and QuestionListe branches read ObjQ's properties
                        ' directly.
                        ObjQ = monCalculateur.HTQuestions(CInt(objetg.CodeQuestion))
                    End If

                    ' Only the part of Type before the first dot selects the branch, so
                    ' "QuestionListe" and "QuestionListe.anything" build the same control.
                    Select Case objetg.Type.Split("."c)(0)

                        Case "QuestionLibelle"

                            ' A question label shows the question's text, with " *" added for
                            ' mandatory questions; this is the marker the validation message in
                            ' reponsesvalides refers to. A label object with no question shows the
                            ' object's own Texte instead.
                            Dim monlibelle As New ucLabel
                            monlibelle.AutoSize = False


                            If Not ObjQ Is Nothing Then

                                monlibelle.Label1.Text = ObjQ.Libelle

                                If ObjQ.ReponseObligatoire Then
                                    monlibelle.Label1.Text += " *"
                                End If

                            Else 'QuestionLibelle sans question
                                monlibelle.Label1.Text = objetg.Texte

                            End If

                            monlibelle.textalign = ContentAlignment.TopLeft
                            monlibelle.Label1.ForeColor = CouleurDuTexte
                            monlibelle.Label1.Font = New Font("verdana", 9)
                            ' The label is 15 pixels wider than the stored length. The answer
                            ' fields below are shifted 15 pixels right for the same reason.
                            monlibelle.Size = New Size(objetg.longueur + 15, objetg.hauteur)
                            monlibelle.TabStop = False
                            ' The name "et_" plus the question code is the key answer fields use
                            ' to find their label. An object without a question code gets the bare
                            ' name "et_".
                            monlibelle.Name = "et_" + objetg.CodeQuestion

                            ' If the answer field was created before this label, it is found by
                            ' its REP_ name and handed the label. When it does not exist yet, Find
                            ' returns an empty array and indexing it throws. The empty Catch
                            ' ignores that, and the answer field will look the label up itself
                            ' when it is created later in the loop.
                            Try
                                'si le controle existe, on modifie son label

                                Select Case Ecran.Controls.Find("REP_" & objetg.CodeQuestion, False)(0).ToString
                                    Case "Dordabex.ucTextBox"
                                        CType(Ecran.Controls.Find("REP_" & objetg.CodeQuestion, False)(0), ucTextBox).monlabel = monlibelle
                                    Case "Dordabex.ucTextBoxDate"
                                        CType(Ecran.Controls.Find("REP_" & objetg.CodeQuestion, False)(0), ucTextBoxDate).monlabel = monlibelle
                                    Case "Dordabex.UcOuiNon"
                                        CType(Ecran.Controls.Find("REP_" & objetg.CodeQuestion, False)(0), UcOuiNon).monlabel = monlibelle
                                    Case "Dordabex.ucComboBox"
                                        CType(Ecran.Controls.Find("REP_" & objetg.CodeQuestion, False)(0), ucComboBox).monlabel = monlibelle

                                End Select

                            Catch ex As Exception
                            End Try


                            ' Labels keep the stored location as is; only answer fields get the
                            ' horizontal offset.
                            monlibelle.Location = objetg.location

                            Ecran.Controls.Add(monlibelle)

                            monlibelle.sonobjet = objetg
                            monlibelle.BringToFront()

                        Case "Questioncaseacocher"

                            ' InitEnCours is raised while the stored answer is pushed into the
                            ' control and lowered once it is named and placed. Only the exact
                            ' texts "Oui" and "Non" change the state; any other stored text leaves
                            ' the control's initial state.
                            Dim estenboite As New UcOuiNon(ObjQ, objetg)
                            estenboite.Size = New System.Drawing.Size(estenboite.Width, estenboite.Height)

                            'Ne pas declencher un recalcul
                            estenboite.InitEnCours = True

                            If Not String.IsNullOrEmpty(reponse) Then

                                If reponse = "Oui" Then

                                    estenboite.Cheacked = True

                                ElseIf reponse = "Non" Then

                                    estenboite.Cheacked = False

                                End If

                            End If

                            estenboite.Name = "REP_" + objetg.CodeQuestion
                            estenboite.Location = New System.Drawing.Point(objetg.location.X, objetg.location.Y)
                            ' The tab order is Y times 2000 plus X, so tabbing goes top to bottom
                            ' and left to right within a row while X stays below 2000. Example: a
                            ' control at (120, 40) gets 80120 and one at (30, 41) gets 82030, so
                            ' it comes after it.
                            estenboite.TabIndex = (estenboite.Location.Y * 2000) + estenboite.Location.X
                            estenboite.InitEnCours = False

                            Try
                                ' This is the reverse pairing: if the label was created earlier,
                                ' it is attached here. Otherwise Find returns an empty array, the
                                ' exception is swallowed, and the label will attach itself when it
                                ' is built.
                                estenboite.monlabel = CType(Ecran.Controls.Find("et_" + objetg.CodeQuestion, False)(0), ucLabel)
                            Catch ex As Exception
                            End Try

                            'MASQUER AIDE
                            Dim partiesResume() As String
                            ' TexteResume holds fields separated by "__"; the first field, read
                            ' with CBool, says whether help is shown, and MasquerAide is its
                            ' negation. Example: "False__x" gives MasquerAide True. An empty or
                            ' absent first field keeps help visible. A first field CBool cannot
                            ' convert, such as "abc", throws into the outer Catch and stops the
                            ' screen.
                            If Not IsDBNull(objetg.TexteResume) AndAlso Not String.IsNullOrEmpty(objetg.TexteResume) Then
                                partiesResume = Split(objetg.TexteResume, "__")
                                If partiesResume.Length > 0 AndAlso Not String.IsNullOrEmpty(partiesResume(0)) Then
                                    estenboite.MasquerAide = Not CBool(partiesResume(0))
                                Else
                                    estenboite.MasquerAide = False
                                End If
                            Else
                                estenboite.MasquerAide = False
                            End If

                            Ecran.Controls.Add(estenboite)
                            estenboite.BringToFront()

                        Case "Questioncase"

                            ' UcCaseACocher is forced to 20 pixels high and placed one pixel lower
                            ' than stored. The stored answer is applied by first assigning the
                            ' opposite value and then the target. That way the last assignment is
                            ' always a real change of state, whatever the control's initial value.
                            Dim estenboite As New UcCaseACocher(ObjQ, objetg)
                            estenboite.Size = New System.Drawing.Size(estenboite.Width, 20)

                            If Not String.IsNullOrEmpty(reponse) Then

                                If reponse = "Oui" Then

                                    estenboite.Checked = False
                                    estenboite.Checked = True

                                ElseIf reponse = "Non" Then
                                    estenboite.Checked = True
                                    estenboite.Checked = False
                                End If

                            End If

                            estenboite.Name = "REP_" + objetg.CodeQuestion
                            estenboite.Location = New System.Drawing.Point(objetg.location.X, objetg.location.Y + 1)
                            estenboite.TabIndex = (estenboite.Location.Y * 2000) + estenboite.Location.X

                            Try
                                estenboite.monlabel = CType(Ecran.Controls.Find("et_" + objetg.CodeQuestion, False)(0), ucLabel)
                            Catch ex As Exception
                            End Try

                            'MASQUER AIDE
                            Dim partiesResume() As String
                            If Not IsDBNull(objetg.TexteResume) AndAlso Not String.IsNullOrEmpty(objetg.TexteResume) Then
                                partiesResume = Split(objetg.TexteResume, "__")
                                If partiesResume.Length > 0 AndAlso Not String.IsNullOrEmpty(partiesResume(0)) Then
                                    estenboite.MasquerAide = Not CBool(partiesResume(0))
                                Else
                                    estenboite.MasquerAide = False
                                End If
                            Else
                                estenboite.MasquerAide = False
                            End If

                            Ecran.Controls.Add(estenboite)
                            estenboite.BringToFront()



                        ' QuestionValeur builds a date field for DateValeur questions and a text
                        ' box for every other answer type. ObjQ must be present here, because its
                        ' TypeReponse is read before anything else.
                        Case "QuestionValeur"

                            If ObjQ.TypeReponse = Question.eTypeReponse.Jour Then

                                Dim laDate As New ucTextBoxDate
                                laDate.Size = New System.Drawing.Size(objetg.longueur + 42, laDate.Height)

                                ' Only a stored answer that IsDate accepts is loaded. Anything
                                ' else leaves the date control at its own default.
                                If Not String.IsNullOrEmpty(reponse) AndAlso IsDate(reponse) Then
                                    laDate.LaDate = CDate(reponse)
                                End If

                                'MASQUER AIDE
                                Dim partiesResume() As String
                                ' Unlike the check-box branches, the help flag here is read from
                                ' the question's own TexteResume, through ObjQ seen as an
                                ' ObjetGraphique, and not from the screen object's TexteResume.
                                If Not IsDBNull(CType(ObjQ, ObjetGraphique).TexteResume) AndAlso Not String.IsNullOrEmpty(CType(ObjQ, ObjetGraphique).TexteResume) Then
                                    partiesResume = Split(CType(ObjQ, ObjetGraphique).TexteResume, "__")
                                    If partiesResume.Length > 0 AndAlso Not String.IsNullOrEmpty(partiesResume(0)) Then
                                        laDate.MasquerAide = Not CBool(partiesResume(0))
                                    Else
                                        laDate.MasquerAide = False
                                    End If
                                Else
                                    laDate.MasquerAide = False
                                End If

                                laDate.saquestion = ObjQ
                                laDate.sonobjet = objetg

                                ' genere receives Not DejaPasse, the same flag later passed to
                                ' affichemasquecontroles as ReinitValeur. A screen shown again
                                ' with DejaPasse True is therefore generated without that
                                ' reinitialisation.
                                laDate.genere(Not DejaPasse)

                                laDate.Name = "REP_" + objetg.CodeQuestion

                                ' The field sits 15 pixels right of the stored position, lining up
                                ' with the label's extra 15 pixels of width.
                                laDate.Location = New System.Drawing.Point(objetg.location.X + 15, objetg.location.Y)
                                laDate.TabIndex = (laDate.Location.Y * 2000) + laDate.Location.X

                                Try
                                    laDate.monlabel = CType(Ecran.Controls.Find("et_" + objetg.CodeQuestion, False)(0), ucLabel)
                                Catch ex As Exception
                                End Try
                                Ecran.Controls.Add(laDate)

                                laDate.BringToFront()

                            Else
                                ' The text box receives any non-empty stored answer verbatim,
                                ' whatever the question's type. The same help, question and label
                                ' wiring as the date field follows.
                                Dim lacase As New ucTextBox
                                lacase.Size = New System.Drawing.Size(objetg.longueur + 42, lacase.Height)

                                If Not String.IsNullOrEmpty(reponse) Then
                                    lacase.Text = reponse
                                End If

                                'MASQUER AIDE
                                Dim partiesResume() As String
                                If Not IsDBNull(CType(ObjQ, ObjetGraphique).TexteResume) AndAlso Not String.IsNullOrEmpty(CType(ObjQ, ObjetGraphique).TexteResume) Then
                                    partiesResume = Split(CType(ObjQ, ObjetGraphique).TexteResume, "__")
                                    If partiesResume.Length > 0 AndAlso Not String.IsNullOrEmpty(partiesResume(0)) Then
                                        lacase.MasquerAide = Not CBool(partiesResume(0))
                                    Else
                                        lacase.MasquerAide = False
                                    End If
                                Else
                                    lacase.MasquerAide = False
                                End If

                                lacase.saquestion = ObjQ
                                lacase.sonobjet = objetg

                                lacase.genere()

                                lacase.Name = "REP_" + objetg.CodeQuestion

                                lacase.Location = New System.Drawing.Point(objetg.location.X + 15, objetg.location.Y)
                                lacase.TabIndex = (lacase.Location.Y * 2000) + lacase.Location.X

                                Try
                                    lacase.monlabel = CType(Ecran.Controls.Find("et_" + objetg.CodeQuestion, False)(0), ucLabel)
                                Catch ex As Exception
                                End Try
                                Ecran.Controls.Add(lacase)

                                lacase.BringToFront()
                            End If

                        Case "QuestionListe"

                            Dim menu As ucComboBox

                            ' The combo is built from the question code and starts with no
                            ' selection. The stored answer is handed over as AncienneReponse
                            ' rather than being selected here.
                            menu = New ucComboBox(objetg.CodeQuestion)

                            menu.Size = New System.Drawing.Size(objetg.longueur + 42, menu.Height)
                            menu.SelectedIndex = -1
                            menu.Name = "REP_" + objetg.CodeQuestion

                            menu.Location = New System.Drawing.Point(objetg.location.X + 15, objetg.location.Y)
                            menu.TabIndex = (menu.Location.Y * 2000) + menu.Location.X
                            If Not String.IsNullOrEmpty(reponse) Then
                                menu.AncienneReponse = reponse
                            End If

                            menu.saquestion = ObjQ
                            menu.sonobjet = objetg

                            Try
                                menu.monlabel = CType(Ecran.Controls.Find("et_" + objetg.CodeQuestion, False)(0), ucLabel)
                            Catch ex As Exception
                            End Try

                            'MASQUER AIDE
                            Dim partiesResume() As String
                            ' As for value fields, the combo's help flag comes from the question's
                            ' own TexteResume.
                            If Not IsDBNull(CType(ObjQ, ObjetGraphique).TexteResume) AndAlso Not String.IsNullOrEmpty(CType(ObjQ, ObjetGraphique).TexteResume) Then
                                partiesResume = Split(CType(ObjQ, ObjetGraphique).TexteResume, "__")
                                If partiesResume.Length > 0 AndAlso Not String.IsNullOrEmpty(partiesResume(0)) Then
                                    menu.MasquerAide = Not CBool(partiesResume(0))
                                Else
                                    menu.MasquerAide = False
                                End If
                            Else
                                menu.MasquerAide = False
                            End If

                            Ecran.Controls.Add(menu)

                            menu.BringToFront()

                        Case "Edition"

                            Dim edit As New ucEdition
                            edit.sonobjet = objetg
                            edit.Size = New System.Drawing.Size(objetg.longueur, objetg.hauteur)
                            ' A non-displayable edition is still added to the host, but at its
                            ' default location; only its stored position goes into the queue.
                            ' Example: hidden edition at (20,100), then editions at (20,140) and
                            ' (20,180). The second is placed at (20,100), leaving (20,140) queued.
                            ' The third is placed at (20,140), leaving (20,180) queued. Every
                            ' queued position has pasduplus subtracted.
                            If edit.Affichable() = False Then
                                If listepointsEditionsCoches Is Nothing Then
                                    listepointsEditionsCoches = New List(Of System.Drawing.Point)
                                End If
                                listepointsEditionsCoches.Add(New Drawing.Point(objetg.location.X, objetg.location.Y - pasduplus))
                                EcranCourantComporteReleveCarriere = True
                            ElseIf EcranCourantComporteReleveCarriere AndAlso Not listepointsEditionsCoches Is Nothing Then
                                edit.Location = listepointsEditionsCoches(0)
                                listepointsEditionsCoches.RemoveAt(0)
                                listepointsEditionsCoches.Add(New Drawing.Point(objetg.location.X, objetg.location.Y - pasduplus))
                            Else
                                edit.Location = New System.Drawing.Point(objetg.location.X, objetg.location.Y - pasduplus)
                            End If

                            ' TypeInfo doubles as the checkable flag. Any checkable edition turns
                            ' on the host's print buttons, which requires the host to be a
                            ' ucQuestions.
                            edit.Cochable = objetg.TypeInfo
                            If objetg.TypeInfo Then
                                CType(Ecran, Dordabex.ucQuestions).AvecBoutonsImpression = True
                            End If

                            ' Each edition gets its own copy of the regime-fund table.
                            edit.dtCaissesRegimes = _dtCaissesRegimes.Copy

                            Ecran.Controls.Add(edit)


                        Case "Preconisation"

                            Dim precoedit As New ucPreconisation
                            precoedit.sonobjet = objetg
                            precoedit.Size = New System.Drawing.Size(objetg.longueur, objetg.hauteur)
                            precoedit.Location = objetg.location
                            Ecran.Controls.Add(precoedit)

                        Case "Tableau"

                            'CHARGEMENT SI EXISTANT DES VALEURS DES TABLEAUX
                            'DEPUIS LES ONGLETS" 
                            Dim leTableau As New UCSaisieTableau(Ecran)
                            ' The name is built from the object's code, so a table stays findable
                            ' by name among several on the same screen.
                            leTableau.Name = ("UCSaisieTableau" & objetg.Code)

                            leTableau.objet = objetg
                            leTableau.Size = New System.Drawing.Size(objetg.longueur, objetg.hauteur)
                            Ecran.Controls.Add(leTableau)

                            leTableau.BringToFront()

                        Case "ReleveCarrieres"

                            ' A statement object whose Texte is not a regime known to the
                            ' calculator is skipped without any control.
                            If monCalculateur.HtListeRegimes(objetg.Texte) Is Nothing Then Continue For

                            Dim couleurVertClair As Color
                            Dim couleurVertFonce As Color

                            ' TexteResume carries two ARGB integers separated by ":::", dark
                            ' colour first and light second. A missing or non-numeric part leaves
                            ' that colour at Color's default, Color.Empty.
                            If Not String.IsNullOrEmpty(objetg.TexteResume) Then
                                polices = Split(objetg.TexteResume, ":::")
                                If polices.Length > 0 AndAlso IsNumeric(polices(0)) Then
                                    'vert foncé (par defaut)
                                    couleurVertFonce = Color.FromArgb(CInt(polices(0)))
                                End If

                                If polices.Length > 1 AndAlso IsNumeric(polices(1)) Then
                                    'vert clair
                                    couleurVertClair = Color.FromArgb(CInt(polices(1)))
                                End If


                            End If


                            Dim couleurdeRegime As Color

                            ' Only three regime codes get a colour; any other regime keeps
                            ' Color.Empty.
                            If objetg.Texte = "ORGANIC" Then
                                couleurdeRegime = Color.FromArgb(251, 152, 79)
                            ElseIf objetg.Texte = "AVA" Then
                                couleurdeRegime = Color.FromArgb(206, 255, 255)
                            ElseIf objetg.Texte = "RG" Then
                                couleurdeRegime = Color.FromArgb(116, 163, 82)
                            End If

                            ' The statement control needs a ucOnglets exactly three parents above
                            ' the host, which it receives in its constructor. Without that
                            ' ancestry, the object is logged and skipped.
                            If Not Ecran.Parent Is Nothing AndAlso Not Ecran.Parent.Parent Is Nothing AndAlso Not Ecran.Parent.Parent.Parent Is Nothing _
                               AndAlso Ecran.Parent.Parent.Parent.GetType() Is GetType(ucOnglets) Then


                                Dim moncontroleDeRelevedeCarriere As _
                                    New UcCarrieresReleves(CType(monCalculateur.HtListeRegimes(objetg.Texte), Regimes), ClientEnCours, objetg.longueur, objetg.hauteur,
                                                           couleurVertClair, couleurVertFonce, couleurdeRegime, Color.Black, objetg.NoteInterne,
                                                           CType(Ecran.Parent.Parent.Parent, ucOnglets))

                                ' The size computed from TailleX and TailleY is overwritten by a
                                ' fixed 818 by 564. Dock Fill then makes the host's client area
                                ' govern the size actually shown.
                                moncontroleDeRelevedeCarriere.Size = New Size(moncontroleDeRelevedeCarriere.TailleX, moncontroleDeRelevedeCarriere.TailleY)
                                moncontroleDeRelevedeCarriere.Size = New Size(818, 564)
                                moncontroleDeRelevedeCarriere.Dock = DockStyle.Fill
                                Ecran.Controls.Add(moncontroleDeRelevedeCarriere)
                                moncontroleDeRelevedeCarriere.BringToFront()
                            Else
                                LoggingManager.LogException("LecteurScenario.LecteurScenario SELECT GSE_RELEVECARRIERE : Ecran sans parents ?? ", Ecran)
                                Continue For
                            End If

                        Case "CarrierePasseeFuture"

                            'Initialisation Carrieres Passees Futures
                            Dim laCarrierepassee As ucCarrierePeriodes

                            'PARSING EN 2 PARTIES 
                            '1
                            'ON GERE ID ET TYPE CARRIERE - existait déjà -
                            Dim SplitCarriere() As String = Split(objetg.Texte, ":::")
                            '2
                            ' ON GERE LES ID QUESTION coté application lors du transfert au ucCarrierePeriodes
                            Dim SplitVISIO() As String = Split(objetg.NoteInterne, "$$$")

                            Dim SplitTRIM() As String = Split(objetg.TexteResume, ":::")

                            Dim ValOptions As String()
                            Dim SplitAIDES() As String

                            ' NoteInterne is "option1:::option2", optionally followed by "$$$" and
                            ' up to eight help texts joined by ":::". Without "$$$" the options
                            ' are read from the whole string and all eight help texts are empty.
                            If SplitVISIO.Length = 2 Then
                                ValOptions = Split(SplitVISIO(0), ":::")
                                SplitAIDES = Split(SplitVISIO(1), ":::")
                            Else
                                ValOptions = Split(SplitVISIO(0), ":::")
                                SplitAIDES = New String() {"", "", "", "", "", "", "", ""}
                            End If


                            Dim lacarriere As String
                            Dim laDate1 As String
                            Dim laDate2 As String

                            Dim Typecarriere As ZendaTro.DorvoTor.etypeCarriere

                            Dim Typeoption1 As CarrieresPeriodes.eTypeOption
                            Dim Typeoption2 As CarrieresPeriodes.eTypeOption
                            Dim Typeoption3 As CarrieresPeriodes.eTypeOption

                            Dim valeurOption1 As Integer
                            Dim valeurOption2 As Integer

                            ' Outside generator display, a panel is built only when the first
                            ' Texte field names a regime known to the calculator. A missing or
                            ' unknown regime skips the object.
                            If Not TypeLogiciel = ETypeLogiciel.AffichageEcranDepuisGenerateur Then

                                If SplitCarriere.Length > 0 AndAlso Not String.IsNullOrEmpty(SplitCarriere(0)) Then
                                    If Not monCalculateur.HtListeRegimes(SplitCarriere(0)) Is Nothing Then
                                        If SplitCarriere.Length > 1 AndAlso IsNumeric(SplitCarriere(1)) Then
                                            ' Texte is "regimeCode:::careerType". A missing or
                                            ' non-numeric type falls back to 0.
                                            Typecarriere = CType(SplitCarriere(1), Integer)
                                        Else
                                            Typecarriere = 0
                                        End If

                                        ' Options are used only when numeric. When the first is
                                        ' numeric but the second is missing or not, the second
                                        ' becomes 0.
                                        If ValOptions.Length > 0 AndAlso IsNumeric(ValOptions(0)) Then
                                            valeurOption1 = CType(ValOptions(0), Integer)
                                            If ValOptions.Length > 1 AndAlso IsNumeric(ValOptions(1)) Then
                                                valeurOption2 = CType(ValOptions(1), Integer)
                                            Else
                                                valeurOption2 = 0
                                            End If
                                        Else
                                            valeurOption1 = 0
                                        End If


                                        ' TexteResume holds three "text$$$optionType" parts
                                        ' separated by ":::", for the first date, second date and
                                        ' career fields. Example: "A$$$1:::B$$$2:::C$$$0" gives
                                        ' laDate1 "A" with option 1, laDate2 "B" with option 2,
                                        ' lacarriere "C" with option 0. A part without "$$$" gives
                                        ' an empty text and option 0. A non-numeric option type
                                        ' gives 0.
                                        If SplitTRIM.Length > 0 AndAlso SplitTRIM(0).Contains("$$$") Then
                                            laDate1 = Split(SplitTRIM(0), "$$$")(0)
                                            If IsNumeric(Split(SplitTRIM(0), "$$$")(1)) Then
                                                Typeoption1 = CType(Split(SplitTRIM(0), "$$$")(1), CarrieresPeriodes.eTypeOption)
                                            Else
                                                Typeoption1 = 0
                                            End If
                                        Else
                                            laDate1 = String.Empty
                                            Typeoption1 = 0
                                        End If


                                        If SplitTRIM.Length > 1 AndAlso SplitTRIM(1).Contains("$$$") Then
                                            laDate2 = Split(SplitTRIM(1), "$$$")(0)
                                            If IsNumeric(Split(SplitTRIM(1), "$$$")(1)) Then
                                                Typeoption2 = CType(Split(SplitTRIM(1), "$$$")(1), CarrieresPeriodes.eTypeOption)
                                            Else
                                                Typeoption2 = 0
                                            End If
                                        Else
                                            laDate2 = String.Empty
                                            Typeoption2 = 0
                                        End If


                                        If SplitTRIM.Length > 2 AndAlso SplitTRIM(2).Contains("$$$") Then
                                            lacarriere = Split(SplitTRIM(2), "$$$")(0)
                                            If IsNumeric(Split(SplitTRIM(2), "$$$")(1)) Then
                                                Typeoption3 = CType(Split(SplitTRIM(2), "$$$")(1), CarrieresPeriodes.eTypeOption)
                                            Else
                                                Typeoption3 = 0
                                            End If
                                        Else
                                            lacarriere = String.Empty
                                            Typeoption3 = 0
                                        End If

                                        ' The panel receives the regime, the career type, the
                                        ' three text and option pairs, both option values and the
                                        ' host. It is placed at the stored location.
                                        laCarrierepassee = New ucCarrierePeriodes(CType(monCalculateur.HtListeRegimes(SplitCarriere(0)), Regimes),
                                                                                  Typecarriere, laDate1, Typeoption1, laDate2, Typeoption2,
                                                                                  lacarriere, Typeoption3, valeurOption1, valeurOption2, Ecran)


                                        laCarrierepassee.Location = objetg.location

                                        ' AIDES 14/12/2010 ***
                                        If SplitAIDES.Length > 0 Then
                                            laCarrierepassee.AideTrimCotises = SplitAIDES(0)
                                        End If

                                        If SplitAIDES.Length > 1 Then
                                            laCarrierepassee.AideTrimAssimiles = SplitAIDES(1)
                                        End If

                                        If SplitAIDES.Length > 2 Then
                                            laCarrierepassee.AideTrimEquivalents = SplitAIDES(2)
                                        End If

                                        If SplitAIDES.Length > 3 Then
                                            laCarrierepassee.AideTrimTotaux = SplitAIDES(3)
                                        End If

                                        If SplitAIDES.Length > 4 Then
                                            laCarrierepassee.AideRevenus = SplitAIDES(4)
                                        End If

                                        If SplitAIDES.Length > 5 Then
                                            laCarrierepassee.AideOption1 = SplitAIDES(5)
                                        End If

                                        If SplitAIDES.Length > 6 Then
                                            laCarrierepassee.AideOption2 = SplitAIDES(6)
                                        End If

                                        If SplitAIDES.Length > 7 Then
                                            laCarrierepassee.AideOption3 = SplitAIDES(7)
                                        End If


                                        ' Initialiser gets the calculator's own career table and
                                        ' index, so the panel reads and later writes the same data
                                        ' the calculation uses.
                                        laCarrierepassee.Initialiser(monCalculateur.htCarrieres, monCalculateur.tableIndexCarrieres)

                                    Else
                                        Continue For

                                    End If

                                Else
                                    Continue For

                                End If
                            Else
                                ' In generator display the panel uses a locally built regime coded
                                ' "Reg" with label "Régime", the fixed texts "Option1" to
                                ' "Option3", and no career data. It is placed from the object's x
                                ' and y.
                                laCarrierepassee = New ucCarrierePeriodes(New Regimes("Reg", "", "Régime", "", Nothing, 0, "", Nothing, Nothing, 0,
                                                                                      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                                                                      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing),
                                                                          0, "Option1", 0, "Option2", 0, "Option3", 0, valeurOption1, valeurOption2, Ecran)
                                laCarrierepassee.Location = New System.Drawing.Point(objetg.x, objetg.y)
                                laCarrierepassee.Initialiser(Nothing, Nothing)

                            End If

                            Ecran.Controls.Add(laCarrierepassee)
                            laCarrierepassee.BringToFront()

                            ' VerificationCarriere triggers the pass after the loop that resizes
                            ' career panels.
                            VerificationCarriere = True

                        Case "LienInternet"
                            ' Links and videos take Texte and NoteInterne in their constructor.
                            ' Their conditionAffichage is stored for affichemasquecontroles to
                            ' evaluate after the loop.
                            Dim lienInternet As New UcLienInternet(objetg.Texte, objetg.NoteInterne)
                            lienInternet.Size = New Size(objetg.longueur, objetg.hauteur)
                            lienInternet.Location = objetg.location
                            lienInternet.conditionAffichage = objetg.conditionAffichage
                            Ecran.Controls.Add(lienInternet)
                            lienInternet.BringToFront()

                        Case "VideoALaDemande"
                            Dim VOD As New UcVOD(objetg.Texte, objetg.NoteInterne)
                            VOD.Size = New Size(objetg.longueur, objetg.hauteur)
                            VOD.Location = objetg.location
                            VOD.conditionAffichage = objetg.conditionAffichage
                            Ecran.Controls.Add(VOD)
                            VOD.BringToFront()

                        Case "GPS"

                            ' A GPS control requires a non-empty Texte and a numeric NoteInterne,
                            ' which becomes its integer argument. Otherwise the object is skipped.
                            If String.IsNullOrEmpty(objetg.Texte) _
                                OrElse String.IsNullOrEmpty(objetg.NoteInterne) _
                                OrElse Not IsNumeric(objetg.NoteInterne) Then
                                Continue For

                            Else
                                'MODIFICATION DE TA AUXILIAIRE POUR IDENTIFIER LES CAISSES DE REGIMES
                                Dim Gps As New ucGPS(objetg.Texte, CInt(objetg.NoteInterne))
                                Gps.Size = New Size(objetg.longueur, objetg.hauteur)
                                Gps.Location = objetg.location
                                Gps.conditionAffichage = objetg.conditionAffichage
                                Ecran.Controls.Add(Gps)
                                Gps.BringToFront()
                            End If

                        Case "CumulEmploiRetraite"

                            ' The employment-retirement table is built from the object's height.
                            ' It also sets VerificationCarriere, so that it is repositioned once
                            ' after the loop.
                            Dim ucTabCumpulEmploiRetraite = New ucTabCumulEmploiRetraite(objetg.hauteur)
                            ucTabCumpulEmploiRetraite.Location = objetg.location
                            Ecran.Controls.Add(ucTabCumpulEmploiRetraite)
                            ucTabCumpulEmploiRetraite.BringToFront()

                            VerificationCarriere = True
                        Case Else

                            ' Any type not matched above is rendered as a static info label.
                            ' Libelle3D and LibelleBlanc pick those styles, and everything else
                            ' gets the plain style.
                            Dim libelle As ucInfo

                            If objetg.Type.Split("."c)(0) = "Libelle3D" Then

                                libelle = New ucInfo(ucInfo.eTypeInfo.Libelle3D)

                            ElseIf objetg.Type.Split("."c)(0) = "LibelleBlanc" Then

                                libelle = New ucInfo(ucInfo.eTypeInfo.LibelleBlanc)

                            Else
                                libelle = New ucInfo(ucInfo.eTypeInfo.Libelle)

                            End If

                            libelle.Size = New System.Drawing.Size(objetg.longueur, objetg.hauteur)
                            libelle.Text = objetg.Texte

                            ' NoteInterne is "font$size$style". CSng parses the size with the
                            ' current culture after '.' is turned into ','. The font is drawn 2
                            ' points smaller, and the style integer is cast to FontStyle. Example:
                            ' "Verdana$10.5$1" on a comma-decimal culture gives Verdana 8.5 pt
                            ' Bold. An empty size means 12, so 10 pt. A value with fewer than
                            ' three parts throws.
                            If Not String.IsNullOrEmpty(objetg.NoteInterne) AndAlso objetg.NoteInterne <> "EDITIONS" Then

                                Dim tailleDePolice As Single
                                tailleDePolice = 12

                                If Not String.IsNullOrEmpty(objetg.NoteInterne.Split("$"c)(1)) Then
                                    tailleDePolice = CSng(objetg.NoteInterne.Split("$"c)(1).Replace("."c, ","c))
                                End If


                                libelle.Font = New Font(objetg.NoteInterne.Split("$"c)(0), tailleDePolice - 2, CType(CInt(objetg.NoteInterne.Split("$"c)(2)), FontStyle), GraphicsUnit.Point, CType(0, Byte))
                            End If

                            ' After hidden editions, the first info label met fixes pasduplus from
                            ' the queued positions. It uses the first queued point if its X is
                            ' below 150, else the second when there is one. Example: queue
                            ' [(20,100)], label at (20,300) gives pasduplus 200, so the label goes
                            ' to (20,100) and later editions move up 200. The queue and flag are
                            ' then reset, so only one label does this.
                            If EcranCourantComporteReleveCarriere Then

                                If listepointsEditionsCoches(0).X < 150 Then
                                    pasduplus = objetg.location.Y - listepointsEditionsCoches(0).Y
                                Else
                                    If listepointsEditionsCoches.Count > 1 Then
                                        pasduplus = objetg.location.Y - listepointsEditionsCoches(1).Y
                                    End If

                                End If

                                libelle.Location = New System.Drawing.Point(objetg.location.X, objetg.location.Y - pasduplus)
                                EcranCourantComporteReleveCarriere = False
                                listepointsEditionsCoches = Nothing

                            Else
                                libelle.Location = objetg.location
                            End If


                            libelle.TabStop = False

                            ' Info labels are named from the object's code, not a question code,
                            ' so they never pair with answer fields.
                            libelle.Name = "et_" & objetg.Code

                            Ecran.Controls.Add(libelle)

                            libelle.BringToFront()

                    End Select

                End If ' => objetg.CodeScenario = objetg.CodeSousScenario Then

            Next

            ' For these two tool and screen pairs, the host shows the retirement recalculation
            ' button. The first date control found has its inner text field's LostFocus hooked to
            ' ModifDateDepartALaVolee, so leaving that field updates the departure answers at
            ' once. DoEvents lets pending UI messages run during the scan.
            If (CodeOutilEnCours = "Dordabex2" AndAlso CodeScenario = "BRCE_Compl") OrElse (CodeOutilEnCours = "Dordabex7" AndAlso CodeScenario = "EXP_Ret") Then
                If TypeOf Ecran Is ucQuestions Then
                    CType(Ecran, ucQuestions).AvecBoutonRecalculRetraite = True

                    For Each c As Control In CType(Ecran, ucQuestions).Controls

                        Application.DoEvents()
                        If c.GetType.FullName = "Dordabex.ucTextBoxDate" Then
                            AddHandler CType(CType(c, Dordabex.ucTextBoxDate).txtdate, Control).LostFocus, AddressOf ModifDateDepartALaVolee
                            Exit For
                        End If

                    Next
                End If
            End If

            ' This pass runs only when career panels or the employment-retirement table were
            ' built. The table must be repositioned just once after generation, as its existing
            ' comment explains.
            If VerificationCarriere Then

                For i As Integer = 0 To Ecran.Controls.Count - 1

                    Select Case Ecran.Controls(i).ToString
                        Case "Dordabex.ucCarrierePeriodes"
                            Dim periodes As Dordabex.ucCarrierePeriodes = CType(Ecran.Controls(i), Dordabex.ucCarrierePeriodes)
                            periodes.RedimmensionnerEcran(497)
                        Case "Dordabex.ucTabCumulEmploiRetraite"
                            'Le tableaux doit etre repositionné juste une foiss après la genération de l'écran 
                            'sinon on décale les questions et le deplacement qui doit se produir
                            'à l'écran "Cumul emploi retraite" dans le cas d'une modif manuel de l'age.
                            Dim cumulemploiray As ucTabCumulEmploiRetraite = CType(Ecran.Controls(i), ucTabCumulEmploiRetraite)
                            cumulemploiray.RepositionneQuestions(Ecran)

                    End Select
                Next
                VerificationCarriere = False
            End If


            ' Display conditions are skipped in generator display mode. When DejaPasse is True,
            ' controls are told not to reinitialise their values.
            If TypeLogiciel <> ETypeLogiciel.AffichageEcranDepuisGenerateur Then
                affichemasquecontroles(Ecran, Not DejaPasse)
            End If

            '' On déclenche ConditionAffichageChanged pour les carrières futures
            If TypeLogiciel <> ETypeLogiciel.AffichageEcranDepuisGenerateur AndAlso monecran.TypeScenario = Scenario.eTypeScenario.IMPORT_DONNEES Then
                'Affichage selon des regles CarrieresFuture/ Carrieres Simulation.
                affichemasquecontrolesCarrieres(Ecran, CodeScenario, False)
                ' For IMPORT_DONNEES screens, the past-career rule (the screen's
                ' conditionAffichage) runs first. Then the future-career rule runs: the rubric
                ' whose code is in the screen's NoteInterne.
                affichemasquecontrolesCarrieres(Ecran, CodeScenario, True)
            End If

        Catch ex As Exception

            LoggingManager.LogException(ex, "LecteurScenario.LecteurScenario")

        Finally
            ' The Finally restores the cursor even when the Catch has logged an error.
            Ecran.Cursor = Cursors.Default
        End Try

    End Sub

#Region "Sauvegarde Des Réponses"

    'Sauvegarde les réponses en provenance 
    'de l'ecran de question en memoire 
    'dans calculateur.reponseauxquestions
    Public Sub ModifDateDepartALaVolee(ByVal sender As Object, ByVal e As System.EventArgs)

        ' sender is the inner text field of a date control. Two parents up is the control the
        ' screen owns directly, and three up is the screen itself. The loop finds that control's
        ' index among the screen's children, because enregistrerLaReponse works by index. After
        ' the answer is saved, GereDateDepart(True) recomputes the departure answers.
        Dim i As Integer = 0
        For Each element As Control In DirectCast(sender, Control).Parent.Parent.Parent.Controls
            If element Is DirectCast(sender, Control).Parent.Parent Then
                Me.enregistrerLaReponse(DirectCast(DirectCast(sender, Control).Parent.Parent.Parent, UserControl), i, True)
                GereDateDepart(True)
                Exit For
            End If
            i = i + 1
        Next

    End Sub

    Public Function EnregistrerReponses(ByVal CodeScenario As String, _
                                        Optional ByRef ecranModifie As Boolean = False, _
                                        Optional ByVal codecontrole As Integer = -1, _
                                        Optional ByRef monucQuestionauxiliaire As ucQuestions = Nothing, _
                                        Optional ByRef ALRegimes As ArrayList = Nothing, _
                                        Optional ByVal dansUnOnglet As Boolean = False, _
                                        Optional ByVal memoriserTrimestresAssimiles As Boolean = False) As Boolean


        'sauvegarde des réponses en provenance de l'ecran de question
        Dim monecran As UserControl
        ' There are three modes. The client sheet creates or updates the client. A non-negative
        ' codecontrole saves the single control at that index. Otherwise every REP_ control of the
        ' screen is saved, and the method stops with False at the first rejected answer. Tab sets
        ' are saved recursively, tab by tab, and career panels write their periods into the shared
        ' career table. Exceptions are logged and give False.
        Dim laReponseAeteModifie As Boolean = False

        ' This flag makes ReinitialiseDonnees run only for the first career panel met, before any
        ' panel writes its periods back.
        Dim nepasEffacerCarrieres As Boolean = True

        Try

            Dordabex.Communs.Communs.FenetrePrincipale.Cursor = Cursors.WaitCursor
            ' With no client, a new one is created from the sheet; failure returns False, success
            ' falls through to the final True. With an existing client, the result of
            ' MettreAJourClient is returned.
            If CodeScenario = "FicheClient" Then

                monecran = Dordabex.Communs.Communs.FenetrePrincipale.UcFicheClient1

                If ClientEnCours Is Nothing Then

                    If Not FenetrePrincipale.UcFicheClient1.CreerNouveauClient(1) Then

                        Dordabex.Communs.Communs.FenetrePrincipale.Cursor = Cursors.Default
                        Return False

                    End If

                Else
                    Dordabex.Communs.Communs.FenetrePrincipale.Cursor = Cursors.Default
                    Return FenetrePrincipale.UcFicheClient1.MettreAJourClient
                End If

                'Mise à jour de ne simulation
            ElseIf codecontrole <> -1 Then

                ' codecontrole is an index into the host's Controls collection, not a question
                ' code.
                If monucQuestionauxiliaire Is Nothing Then
                    monecran = Dordabex.Communs.Communs.FenetrePrincipale.UcQuestions1
                Else
                    monecran = monucQuestionauxiliaire
                End If
                'enregistrement de la réponse 

                enregistrerLaReponse(monecran, codecontrole, laReponseAeteModifie, dansUnOnglet)
                ' ecranModifie only ever moves from False to True. A caller reusing the same
                ' variable across calls keeps a True once any change has been seen.
                If ecranModifie = False Then ecranModifie = laReponseAeteModifie

            Else

                'CAS PARTICULIER DE LA RECHERCHE CLIENT
                'PAS DE VERIF SUR L'ECRAN DE QUESTION
                'SINON Problème 
                If CodeScenario = "RechercheClient" Then
                    Return True
                End If

                If monucQuestionauxiliaire Is Nothing Then
                    monecran = Dordabex.Communs.Communs.FenetrePrincipale.UcQuestions1
                Else
                    monecran = monucQuestionauxiliaire
                End If


                ' i counts every child, REP_ or not, so it always matches the Controls index that
                ' enregistrerLaReponse expects.
                Dim i As Integer = 0
                'Sauvegarde puis validation des réponses des ecrans de questions
                'VERIFICATION AUSSI POUR LES UCCARRIERCHITPERIODE
                For Each c As Control In monecran.Controls

                    If c.Name.StartsWith("REP_", StringComparison.Ordinal) Then
                        If Not enregistrerLaReponse(monecran, i, laReponseAeteModifie, dansUnOnglet) Then


                            Dordabex.Communs.Communs.FenetrePrincipale.Cursor = Cursors.Default
                            Return False

                        Else
                            If ecranModifie = False Then ecranModifie = laReponseAeteModifie
                        End If
                    End If

                    'Prise en compte des carrières modifiées.
                    'test si c'est un control onglet
                    If c.Name = "ucOnglets" Then
                        ' monTooltip is a copy of the calculator's regime list, handed ByRef to
                        ' the nested calls. Its count is compared with nbrregime afterwards to
                        ' detect regimes added while saving the tabs.
                        Dim monTooltip As New ArrayList  'pour envoyer une copie de la liste

                        For Each regimeous As Regimes In monCalculateur.ArrayListeRegimes
                            monTooltip.Add(regimeous)

                        Next
                        Dim nbrregime As Integer
                        nbrregime = monTooltip.Count

                        ' On the tab set tagged "Carrieres", answers 1490, 1491 and 1492 are set
                        ' to "0" for the current study before the tabs are saved. This path
                        ' requires a current study and client.
                        If Not c.Tag Is Nothing _
                            AndAlso c.Tag.ToString = "Carrieres" Then

                            'pour DEFAULT
                            ZendaTro.Dordabex.Fonctions.AffecterValeurAUneReponse(monCalculateur, 1490, "0", False, ClientEnCours.Code, EtudeCourante.Numero, True)
                            ZendaTro.Dordabex.Fonctions.AffecterValeurAUneReponse(monCalculateur, 1491, "0", False, ClientEnCours.Code, EtudeCourante.Numero, True)
                            ZendaTro.Dordabex.Fonctions.AffecterValeurAUneReponse(monCalculateur, 1492, "0", False, ClientEnCours.Code, EtudeCourante.Numero, True)

                        End If

                        ' Each tab's screen is saved through a recursive call with its own
                        ' ucQuestions, the shared regime copy, dansUnOnglet True and
                        ' memoriserTrimestresAssimiles True.
                        For j As Integer = 0 To CType(c, ucOnglets).maListeEcrans.Count - 1

                            If Not Me.EnregistrerReponses(CType(CType(c, ucOnglets).maListeEcrans(j), ZendaTro.Dordabex.EcranDordabexClient).CodeScenario, False, -1, _
                                              CType(CType(c, ucOnglets).maListeUcQuestions(j), Dordabex.ucQuestions), _
                                              monTooltip, True, True) Then
                                Dordabex.Communs.Communs.FenetrePrincipale.Cursor = Cursors.Default
                                Return False
                            End If

                        Next

                        ' DepartMRG is 11 unless a regime in the list has GroupeID "Reg_PL", in
                        ' which case it is 1.
                        Dim DepartMRG As Integer = 11
                        Dim reg As Regimes

                        For Each reg In monTooltip
                            If reg.GroupeID = "Reg_PL" Then
                                DepartMRG = 1
                            End If
                        Next


                        ' When the tabs added regimes, the synthesis answers for acquired and
                        ' to-acquire quarters are removed from the answer map. This only happens
                        ' for regimes that have a to-acquire synthesis question.
                        If nbrregime <> monTooltip.Count Then
                            'on remet les carrieres dans la hashtable car elle sont appliquées à l'apre de la saisie et chargement des regimes complementaires
                            Dim regimecar As Regimes
                            For Each regimecar In monTooltip

                                If Not regimecar.QuestionTrimAAcquerirSynthese Is Nothing Then
                                    If Not regimecar.QuestionTrimAcquisSynthese Is Nothing AndAlso
                                       monCalculateur.ReponsesAuxQuestions.ContainsKey(CInt(regimecar.QuestionTrimAcquisSynthese.CodeQuestion)) Then
                                        monCalculateur.ReponsesAuxQuestions.Remove(CInt(regimecar.QuestionTrimAcquisSynthese.CodeQuestion))

                                    End If

                                    If Not regimecar.QuestionTrimAAcquerirSynthese Is Nothing AndAlso
                                        monCalculateur.ReponsesAuxQuestions.ContainsKey(CInt(regimecar.QuestionTrimAAcquerirSynthese.CodeQuestion)) Then
                                        monCalculateur.ReponsesAuxQuestions.Remove(CInt(regimecar.QuestionTrimAAcquerirSynthese.CodeQuestion))

                                    End If

                                    If DepartMRG = 0 AndAlso Not regimecar.QuestionTrimEquivalents Is Nothing AndAlso
                                         monCalculateur.ReponsesAuxQuestions.ContainsKey(CInt(regimecar.QuestionTrimEquivalents.CodeQuestion)) Then
                                        monCalculateur.ReponsesAuxQuestions.Remove(CInt(regimecar.QuestionTrimEquivalents.CodeQuestion))

                                    End If

                                End If

                            Next
                        End If

                    End If

                    'Prise en compte des carrières modifiées.
                    'test si c'est un control carriere
                    If c.Name = "ucCarrierePeriodes" Then

                        ' Only the first career panel is reinitialised, with the regime list
                        ' passed in by the caller.
                        If nepasEffacerCarrieres Then
                            CType(c, ucCarrierePeriodes).ReinitialiseDonnees(ALRegimes)
                            nepasEffacerCarrieres = False
                        End If


                        ' Every career panel writes its periods into the calculator's career table
                        ' and index, and passes on whether assimilated quarters are memorised.
                        CType(c, ucCarrierePeriodes).mettreAJourHT(monCalculateur.htCarrieres, monCalculateur.tableIndexCarrieres, memoriserTrimestresAssimiles)
                    End If

                    i = i + 1
                Next

            End If

            Dordabex.Communs.Communs.FenetrePrincipale.Cursor = Cursors.Default
            Return True

        Catch ex As Exception
            Dordabex.Communs.Communs.FenetrePrincipale.Cursor = Cursors.Default
            LoggingManager.LogException(ex, "LecteurScenario.EnregistrerReponses")
            Return False
        End Try

    End Function


    Public Function enregistrerLaReponse(ByVal ecran As UserControl, ByVal index As Integer, Optional ByRef reponseModifie As Boolean = False, _
                                         Optional ByVal dansUnOnglet As Boolean = False) As Boolean

        Try

            ' Only controls named REP_<code> are read; the code is the name with "REP_" removed. A
            ' non-REP_ control, or a logged exception, makes the function return False by default.
            If ecran.Controls(index).Name.StartsWith("REP_", StringComparison.Ordinal) Then
                Dim codeQuestion As Integer = CInt(ecran.Controls(index).Name.Replace("REP_", ""))
                Dim libelleReponse As String = String.Empty
                Dim actif As Boolean = True


                ' Each control type maps to an answer text. Check-box types give "Oui" or "Non", a
                ' text box its Text, and a date its ToShortDateString in the current culture. A
                ' combo gives RenvoiLibelleCombo of the selected item, or "" when nothing is
                ' selected. A REP_ control of any other type yields "", which is still saved.
                Select Case ecran.Controls(index).ToString

                    Case "Dordabex.UcOuiNon"
                        Dim bouton As UcOuiNon = DirectCast(ecran.Controls(index), UcOuiNon)

                        If bouton.Cheacked = True Then
                            libelleReponse = "Oui"
                        Else
                            libelleReponse = "Non"
                        End If

                        actif = bouton.Enabled

                    Case "Dordabex.UcCaseACocher"
                        Dim bouton As UcCaseACocher = DirectCast(ecran.Controls(index), UcCaseACocher)

                        If bouton.Checked = True Then
                            libelleReponse = "Oui"
                        Else
                            libelleReponse = "Non"
                        End If


                        actif = bouton.Enabled

                    Case "Dordabex.ucTextBox"
                        Dim textbox As ucTextBox = DirectCast(ecran.Controls(index), ucTextBox)
                        libelleReponse = textbox.Text
                        actif = textbox.enable


                    Case "Dordabex.ucTextBoxDate"
                        Dim textbox As ucTextBoxDate = DirectCast(ecran.Controls(index), ucTextBoxDate)
                        Dim aDate As Date = textbox.LaDate
                        libelleReponse = aDate.ToShortDateString
                        actif = textbox.enable

                    Case "Dordabex.ucComboBox"

                        Dim menu As ucComboBox = DirectCast(ecran.Controls(index), ucComboBox)

                        If menu.ComboBox1.SelectedIndex > -1 Then
                            libelleReponse = ZendaTro.Communs.RenvoiLibelleCombo(CStr(menu.ComboBox1.SelectedItem))
                        End If
                        actif = menu.Enabled

                End Select

                ' Inside a tab, a disabled control whose answer already exists and is already
                ' marked modified is left alone and reported as success. A greyed field therefore
                ' cannot overwrite a value already changed in memory.
                If dansUnOnglet AndAlso monCalculateur.ReponsesAuxQuestions.ContainsKey(codeQuestion) AndAlso monCalculateur.ReponsesAuxQuestions(codeQuestion).modifie AndAlso Not actif Then
                    Return True
                End If

                Return sauverReponse(codeQuestion, libelleReponse, reponseModifie)

            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "LecteurScenario.enregistrerLaReponse")
        End Try

    End Function


    'Sauvegarde dans la
    'collection Calculaeur.ReponseaLaQustion
    Public Function sauverReponse(ByVal codeQuestion As Integer, ByVal libelleReponse As String, Optional ByRef reponseModifie As Boolean = False) As Boolean

        ' The study number is -1 while the current screen is a WIDGET, otherwise the current
        ' study's number. With neither, nothing is saved and False is returned.
        Dim numeroEtude As Integer = -1

        'ajout pour la gestion des rubriques pour l'ecran client
        If Not (RetourneEcran(0, 0, EcranEnCours) Is Nothing) AndAlso RetourneEcran(0, 0, EcranEnCours).TypeScenario = Scenario.eTypeScenario.WIDGET Then
            numeroEtude = -1
        ElseIf Not EtudeCourante Is Nothing Then
            numeroEtude = EtudeCourante.Numero
        Else
            Return False
        End If

        Try


            ' A new answer is stored under its code formatted on three digits (7 gives "007"). It
            ' is marked modified and reported as a change.
            If Not monCalculateur.ReponsesAuxQuestions.ContainsKey(codeQuestion) Then

                'code pour stocker l'etude
                Dim Reponse As New Reponse(codeQuestion.ToString("000"), ClientEnCours.Code, numeroEtude, libelleReponse, "", Now, UtilisateurCourant.Login)
                Reponse.modifie = True

                monCalculateur.ReponsesAuxQuestions.Add(codeQuestion, Reponse)
                reponseModifie = True

            Else
                'la réponse existe deja, verifier si elle a modifiee
                Dim typerep As Question.eTypeReponse = monCalculateur.renvoiQuestion(codeQuestion).TypeReponse

                ' For answer type 4, numbers are compared as integers. Stored "1000" against
                ' entered "01000" is not a change, while clearing the field is. A non-numeric
                ' stored text that differs is a change and is logged. Entered text CInt cannot
                ' read throws, and the Catch returns False. All other types compare the raw
                ' strings.
                If typerep = 4 Then
                    If IsNumeric(monCalculateur.ReponsesAuxQuestions(codeQuestion).Libelle) Then


                        If Not String.IsNullOrEmpty(libelleReponse) Then
                            If CInt(monCalculateur.ReponsesAuxQuestions(codeQuestion).Libelle) <> CInt(libelleReponse) Then
                                reponseModifie = True
                            End If
                        Else
                            reponseModifie = True
                        End If

                    Else
                        If monCalculateur.ReponsesAuxQuestions(codeQuestion).Libelle <> libelleReponse Then
                            reponseModifie = True
                            LoggingManager.LogException(Nothing, String.Format("LecteurScenario.sauverReponse() : Montant non numérique et non vide code question={0} libelle={1}", codeQuestion, monCalculateur.ReponsesAuxQuestions(codeQuestion).Libelle))
                        End If
                    End If
                Else
                    If monCalculateur.ReponsesAuxQuestions(codeQuestion).Libelle <> libelleReponse Then
                        reponseModifie = True
                    End If

                End If


                ' The study number is moved to the current study only when neither the stored nor
                ' the current one is -1, so client-level answers stay at -1.
                If monCalculateur.ReponsesAuxQuestions(codeQuestion).NumeroEtude <> -1 AndAlso numeroEtude <> -1 Then
                    monCalculateur.ReponsesAuxQuestions(codeQuestion).NumeroEtude = numeroEtude
                End If

                ' The text is always overwritten and marked modified, even when unchanged.
                ' reponseModifie alone reports whether it really changed.
                monCalculateur.ReponsesAuxQuestions(codeQuestion).Libelle = libelleReponse
                monCalculateur.ReponsesAuxQuestions(codeQuestion).modifie = True
            End If

            'Pour vérifier la saisie d'une SAM dans le cadre des régimes LURA
            'Nous avons besoin de mémoriser le fait qu'une saisie ait un sens pour les clients non bi-pensionnable
            Dim regimeLURA As ZendaTro.Regimes = CType(monCalculateur.HtListeRegimes("LURA"), ZendaTro.Regimes)
            If Not regimeLURA Is Nothing AndAlso Not regimeLURA.QuestionSAMSynthese Is Nothing _
                AndAlso codeQuestion = CInt(CType(regimeLURA.QuestionSAMSynthese, ZendaTro.ObjetGraphique).CodeQuestion) _
                AndAlso IsNumeric(libelleReponse) Then
                RetraiteHelper.MemoriserSAMLURA(monCalculateur, ClientEnCours.Code, numeroEtude, CDbl(libelleReponse))
            End If


            Return True

        Catch ex As Exception

            LoggingManager.LogException(ex, "LecteurScenario.sauverReponse()")
            Return False
        End Try

    End Function

    Public Function reponsesvalides() As Boolean


        'certaines sont obligatoires
        'la fonction verifie que les reponses obligatoires sont saisies
        'fonction appellee avant l'enregistrement des reponses

        '2. VERIFICATION DES REPONSES PAR LE LECTEUR TRID
        '__________________________________________________

        Dim monupdate As UserControl
        ' The screen to check comes from EcranEnCours. The client sheet is checked as such, the
        ' listed result and navigation screens are always valid, and any other screen means the
        ' main question panel.
        Dim erreurconjoint As String = String.Empty

        Dim reponsesvalide As Boolean

        Dim ecrandemonstration As String = EcranEnCours


        Select Case ecrandemonstration

            Case "FicheClient"
                monupdate = Dordabex.Communs.Communs.FenetrePrincipale.UcFicheClient1
                Exit Select


            Case "ChoixEtude", "RechercheClient", "Synthese", "Calculs", "Rapports", "Tableaux", "SynthseCS", "SyntheseAP", "Synthese2", "SynthesePensionsRetraite"
                Return True
            Case Else

                monupdate = Dordabex.Communs.Communs.FenetrePrincipale.UcQuestions1

        End Select


        'Parcours de l'ensemble des controlues
        reponsesvalide = True
        ' Results are combined with AndAlso, so after the first failing control the later
        ' controleValidation calls are skipped. Those controls are not checked in that pass.
        If monupdate.Controls.Count > 0 Then

            For Each c As Control In monupdate.Controls

                If c.Name.StartsWith("REP_", StringComparison.Ordinal) Then

                    Select Case c.ToString

                        Case "Dordabex.UcOuiNon"
                            Dim boutonradio As UcOuiNon = DirectCast(c, UcOuiNon)
                            reponsesvalide = reponsesvalide AndAlso boutonradio.controleValidation

                        Case "Dordabex.ucTextBox"
                            Dim textbox As ucTextBox = DirectCast(c, ucTextBox)
                            reponsesvalide = reponsesvalide AndAlso textbox.controleValidation()

                        Case "Dordabex.ucTextBoxDate"
                            Dim textbox As ucTextBoxDate = DirectCast(c, ucTextBoxDate)
                            reponsesvalide = reponsesvalide AndAlso textbox.controleValidation()

                        Case "Dordabex.ucComboBox"

                            Dim Combo As ucComboBox = DirectCast(c, ucComboBox)
                            reponsesvalide = reponsesvalide AndAlso Combo.controleValidation

                    End Select

                ElseIf c.ToString() = "Dordabex.ucOnglets" Then

                    ' On the last tab, every tab is checked; otherwise only the active one. The
                    ' rule: a past-career panel with exactly one line, both dates filled and an
                    ' income that is non-numeric or not above 0, is marked red on white and fails.
                    ' Example: dates filled with income "0" or "", it fails; a date left empty, it
                    ' passes. The extra hint about checking all tabs is added only on the last
                    ' tab.
                    If CType(c, Dordabex.ucOnglets).NoOngletActif = CType(c, Dordabex.ucOnglets).ListeOnglets.Count - 1 Then

                        ' Vérification en dernier onglet consulté
                        For Each ongletCourant As Infragistics.Win.UltraWinTabControl.UltraTab In CType(c, Dordabex.ucOnglets).ListeOnglets

                            For Each ongletCourantCtrl As Control In ongletCourant.TabPage.Controls

                                If ongletCourantCtrl.ToString() = "Dordabex.ucQuestions" Then

                                    For Each ongletCourantC As Control In CType(ongletCourantCtrl, Dordabex.ucQuestions).Controls

                                        If ongletCourantC.ToString() = "Dordabex.ucCarrierePeriodes" _
                                            AndAlso CType(ongletCourantC, Dordabex.ucCarrierePeriodes).TypeCarriere = ZendaTro.DorvoTor.etypeCarriere.Passée _
                                            AndAlso CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Count = 1 Then

                                            ' Traitement validation des revenus si dernière carrière passée saisie
                                            If Not IsNumeric(CType(CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Item(0), Dordabex.ucCarrieresPeriodesElement).tbRevenus.Text) _
                                                OrElse CInt(CType(CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Item(0), Dordabex.ucCarrieresPeriodesElement).tbRevenus.Text) <= 0 Then


                                                If Not String.IsNullOrEmpty(CType(CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Item(0), Dordabex.ucCarrieresPeriodesElement).tbDate1.Text) _
                                                    AndAlso Not String.IsNullOrEmpty(CType(CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Item(0), Dordabex.ucCarrieresPeriodesElement).tbDate2.Text) Then

                                                    CType(CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Item(0), Dordabex.ucCarrieresPeriodesElement).tbRevenus.BackColor = Color.Red
                                                    CType(CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Item(0), Dordabex.ucCarrieresPeriodesElement).tbRevenus.ForeColor = Color.White
                                                    reponsesvalide = False
                                                    erreurconjoint = vbCrLf & "Veuillez vérifier l'ensemble des onglets."

                                                End If
                                            End If

                                        End If

                                    Next

                                End If
                            Next
                        Next

                    Else

                        ' Vérification de l'onglet courant
                        Dim ongletCourant As Infragistics.Win.UltraWinTabControl.UltraTab = CType(c, Dordabex.ucOnglets).ListeOnglets.Item(CType(c, Dordabex.ucOnglets).NoOngletActif)

                        For Each ongletCourantCtrl As Control In ongletCourant.TabPage.Controls

                            If ongletCourantCtrl.ToString() = "Dordabex.ucQuestions" Then

                                For Each ongletCourantC As Control In CType(ongletCourantCtrl, Dordabex.ucQuestions).Controls

                                    If ongletCourantC.ToString() = "Dordabex.ucCarrierePeriodes" _
                                        AndAlso CType(ongletCourantC, Dordabex.ucCarrierePeriodes).TypeCarriere = ZendaTro.DorvoTor.etypeCarriere.Passée _
                                        AndAlso CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Count = 1 Then

                                        ' Traitement validation des revenus si dernière carrière passée saisie
                                        If Not IsNumeric(CType(CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Item(0), Dordabex.ucCarrieresPeriodesElement).tbRevenus.Text) _
                                            OrElse CInt(CType(CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Item(0), Dordabex.ucCarrieresPeriodesElement).tbRevenus.Text) <= 0 Then

                                            If Not String.IsNullOrEmpty(CType(CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Item(0), Dordabex.ucCarrieresPeriodesElement).tbDate1.Text) _
                                                AndAlso Not String.IsNullOrEmpty(CType(CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Item(0), Dordabex.ucCarrieresPeriodesElement).tbDate2.Text) Then

                                                CType(CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Item(0), Dordabex.ucCarrieresPeriodesElement).tbRevenus.BackColor = Color.Red
                                                CType(CType(ongletCourantC, Dordabex.ucCarrierePeriodes).ListeElements.Item(0), Dordabex.ucCarrieresPeriodesElement).tbRevenus.ForeColor = Color.White
                                                reponsesvalide = False

                                            End If
                                        End If

                                    End If

                                Next

                            End If
                        Next

                    End If

                End If

            Next

            ' One message reports every failure together, and the caller gets False.
            If Not reponsesvalide Then
                ZendaTro.Communs.MessageBoxONYX("Vous devez valider toutes les réponses pour continuer. Les Questions avec une * sont obligatoires." & erreurconjoint, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Return False
            End If

        End If

        Return True
    End Function

#End Region



#Region "Execution Des Regles"

    Public Function calculer(ByVal RubriqueACalculer As DonneesRubriques, Optional ByVal forcerRecalcul As Boolean = False, Optional ByVal avecMessages As Boolean = False, Optional ByVal forcerRecalculRubriqueUnique As Boolean = False) As Boolean

        'Controle si la règle doit confirmer pour afficher cette page
        'ou si le resultat du calcul dois rendre visible cette page

        Try

            ' A missing rubric counts as satisfied. Otherwise the calculator is prepared,
            ' optionally reset entirely or for this rubric only, and the rubric is computed. The
            ' result is True only when its stored result is exactly "1". avecMessages sets the
            ' calculator's verbose flag for this and later calls. An exception is logged and
            ' yields False.
            If Not RubriqueACalculer Is Nothing Then

                monCalculateur.verbose = avecMessages
                monCalculateur.preparerCalculateur()

                Dim miseAjour As String = String.Empty

                If forcerRecalcul Then
                    monCalculateur.ReinitDatatableRubrique()
                End If

                If forcerRecalculRubriqueUnique Then
                    monCalculateur.ReinitRubriqueUnique(RubriqueACalculer.codeRubrique)
                End If

                monCalculateur.CalculRubrique(RubriqueACalculer.codeRubrique, miseAjour, RubriqueACalculer.codeRubrique, "", False)


                Return ((monCalculateur.HtRubriques(RubriqueACalculer.codeRubrique).resultat = "1"))
            End If

            Return True

        Catch ex As Exception
            LoggingManager.LogException(ex, "LecteurScenario.calculer")
        End Try

    End Function


    Private Function valideResultat(ByVal moncalculateur As Calculateur, ByVal monresultat As String) As Boolean

        ' Only the exact string "1" counts as success, the same convention calculer applies to
        ' rubric results.
        If monresultat = "1" Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region

    Public Function RetourneEtude(Optional ByVal idobj As Integer = 0, _
                                            Optional ByVal idtableau As Integer = 0, Optional ByVal code As String = Nothing) As Scenario

        ' idobj (an object code) takes priority over idtableau (a list index), which takes
        ' priority over code. Only objects of type "Simulation" qualify. The loops do not stop at
        ' a match, so with duplicates the last one in monLogiciel wins. An out-of-range index
        ' throws to the caller.
        Dim etudeTrouvee As Scenario = Nothing

        If idobj <> 0 Then
            For Each ecran As ObjetGraphique In monLogiciel
                If ecran.Code = idobj Then
                    If ecran.Type = "Simulation" Then etudeTrouvee = CType(ecran, Scenario)
                End If
            Next

        ElseIf idtableau <> 0 Then

            If monLogiciel.Item(idtableau).Type = "Simulation" Then
                etudeTrouvee = CType(monLogiciel.Item(idtableau), Scenario)
            End If

        ElseIf Not code Is Nothing Then

            For Each ecran As ObjetGraphique In monLogiciel
                If ecran.CodeScenario = code Then
                    If ecran.Type = "Simulation" Then etudeTrouvee = CType(ecran, Scenario)
                End If
            Next
        Else
            etudeTrouvee = Nothing
        End If

        Return etudeTrouvee

    End Function
    Public Function RetourneEcran(Optional ByVal idobj As Integer = 0, _
                                  Optional ByVal idtableau As Integer = 0, Optional ByVal code As String = Nothing) As EcranDordabexClient
        Dim listeObjets As List(Of ZendaTro.ObjetGraphique)

        Try

            Dim EcranEnCour As EcranDordabexClient = Nothing

            ' The search priority is the same as in RetourneEtude, but only "Ecran" objects are
            ' accepted by code or index. Any exception, such as an index out of range or a failed
            ' cast, returns Nothing.
            If idobj <> 0 Then

                listeObjets = monLogiciel

                For Each objg As ZendaTro.ObjetGraphique In listeObjets
                    If objg.Code = idobj Then
                        If objg.Type = "Ecran" Then EcranEnCour = CType(objg, EcranDordabexClient)
                    End If
                Next

            ElseIf idtableau <> 0 Then

                If monLogiciel.Item(idtableau).Type = "Ecran" Then EcranEnCour = CType(monLogiciel.Item(idtableau), EcranDordabexClient)

            ElseIf Not code Is Nothing Then

                'traitement particulier du client 
                'REDIM ASPECT
                For Each objg As ObjetGraphique In monLogiciel
                    ' By code, an "Ecran" or "Editions" object is accepted when no study is
                    ' selected, or when its CodeSousScenario equals the selected study's scenario
                    ' or sub-scenario code. Failing that, an import-data screen or one with empty
                    ' NoteInterne in the current tool is accepted. The last match wins.
                    If objg.CodeScenario = code Then

                        'Recherche du contexte autorisant l'affichage
                        If objg.Type = "Ecran" OrElse objg.Type = "Editions" Then

                            If Lecteur.RetourneEtude(EtudeSelectionnee) Is Nothing OrElse objg.CodeSousScenario = Lecteur.RetourneEtude(EtudeSelectionnee).CodeScenario OrElse objg.CodeSousScenario = Lecteur.RetourneEtude(EtudeSelectionnee).CodeSousScenario Then
                                EcranEnCour = CType(objg, EcranDordabexClient)
                                Continue For
                            End If

                        End If

                        ' The type is checked by its full name, so only the exact
                        ' EcranDordabexClient type qualifies here.
                        If objg.CodeScenario = code AndAlso CType(objg, Object).GetType.ToString = "ZendaTro.Dordabex.EcranDordabexClient" AndAlso CType(objg, EcranDordabexClient).TypeScenario = Scenario.eTypeScenario.IMPORT_DONNEES Then
                            EcranEnCour = CType(objg, EcranDordabexClient)
                            Continue For
                        ElseIf objg.CodeScenario = code AndAlso String.IsNullOrEmpty(objg.NoteInterne) AndAlso objg.CodeSousScenario = Dordabex.Communs.CodeOutilEnCours Then
                            ' que si objg n'est pas un ecran ontologique 
                            EcranEnCour = CType(objg, EcranDordabexClient)
                            Continue For

                        End If

                    End If
                Next
            Else : Return Nothing

            End If


            Return EcranEnCour

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    'Renvoie un objet graphique (au 06/09/2010) quand il est appélé
    Public Function retourneObjet(ByVal code As Integer) As ZendaTro.ObjetGraphique

        ' Returns the first object with that code, or Nothing.
        For Each ojetg As ObjetGraphique In monLogiciel

            If ojetg.Code = code Then
                Return ojetg
            End If

        Next

        Return Nothing

    End Function

    Public Function EcranSuivant() As ZendaTro.Dordabex.EcranDordabexClient
        Dim leecransuivant As ZendaTro.ObjetGraphique
        Dim echange As ZendaTro.ObjetGraphique
        Dim iesc As Integer

        ' EcranEnCours must be numeric, as it is used as an object code. The result is the screen
        ' whose code is two ObjetSuivant links past the current one. It is Nothing when that
        ' object is not of type "Ecran".
        leecransuivant = CType(RetourneEcran(CInt(EcranEnCours)), ZendaTro.ObjetGraphique).ObjetSuivant
        echange = leecransuivant.ObjetSuivant
        iesc = echange.Code
        Return RetourneEcran(iesc)
    End Function

    Public Function ChargeLogicielV2(ByVal cmdArgs As String()) As Boolean


        Try


            Dim controlesdecodecommande As New ArrayList
            Dim e As Integer
            Dim dtsFiches As DataSet
            Dim ObjGraph As ZendaTro.ObjetGraphique
            Dim OngletTrans As ZendaTro.Onglets


            If TypeLogiciel = ETypeLogiciel.AffichageEcranDepuisGenerateur Then

                Dim codeImport As String = String.Empty

                If cmdArgs.Length > 1 Then
                    codeImport = cmdArgs(1)

                End If

                dtsFiches = ObjetGraphique.SelectObjetGraphique(0, , , , , , , , , , codeImport, , , , True)

            End If

            ' monLogiciel is rebuilt from every object of the current tool. An empty list makes
            ' loading fail with False.
            dtsFiches = ObjetGraphique.SelectObjetGraphique(0, CodeOutilEnCours)

            monLogiciel = ObjetGraphique.ListeObjetGraphique(0, CodeOutilEnCours, , , , , , , , dtsFiches)

            e = monLogiciel.Count


            'trié par ordre decroissant de priorité
            If e = 0 Then Return False


            ' The upper bound is fixed at the initial count. Screens appended while loading tab
            ' sets are therefore not visited again; they are loaded with their controls when
            ' appended.
            For exc As Integer = 0 To e - 1

                ' ObjGraph keeps the generic object so its fields can be copied onto the typed
                ' replacement, which is built fresh and lacks them.
                ObjGraph = monLogiciel.Item(exc)
                Select Case monLogiciel.Item(exc).Type


                    Case "Simulation"
                        ' Each type is replaced by the first typed object loaded for it.
                        ' Simulations become an ONGLETS scenario and software entries an OBJET
                        ' scenario, both loaded by their codes. Screens become an
                        ' EcranDordabexClient loaded by CodeFiches, with its controls. An empty
                        ' result makes (0) throw, and the load returns False.
                        monLogiciel.Item(exc) = ZendaTro.Scenario.ListeScenario(monLogiciel.Item(exc).CodeFiches, ZendaTro.Scenario.eTypeScenario.SolEcranOnglets)(0)

                    Case "Logiciel"

                        monLogiciel.Item(exc) = ZendaTro.Scenario.ListeScenario(monLogiciel.Item(exc).CodeScenario, ZendaTro.Scenario.eTypeScenario.OBJET)(0)

                    Case "Ecran"
                        monLogiciel.Item(exc) = ZendaTro.Dordabex.EcranDordabexClient.ListeEcran(code:=monLogiciel.Item(exc).CodeFiches)(0)
                        CType(monLogiciel.Item(exc), ZendaTro.Dordabex.EcranDordabexClient).chargecontroles()

                    Case "Editions"

                        ' Editions lose their ListeFiches. Only those whose NoteInterne is
                        ' "EDITIONS" are replaced by a loaded screen; the others stay generic.
                        monLogiciel.Item(exc).ListeFiches = Nothing

                        'Type Editions
                        If monLogiciel.Item(exc).NoteInterne = "EDITIONS" Then
                            monLogiciel.Item(exc) = ZendaTro.Dordabex.EcranDordabexClient.ListeEcran(code:=monLogiciel.Item(exc).CodeFiches)(0)
                            CType(monLogiciel.Item(exc), ZendaTro.Dordabex.EcranDordabexClient).chargecontroles()
                        End If

                    Case "Onglet"

                        'Charges les ecrans intermediares 
                        OngletTrans = New ZendaTro.Onglets()

                        OngletTrans = CType(monLogiciel.Item(exc), ZendaTro.Onglets)


                        ' Every screen of the tab set is loaded again by using its CodeScenario as
                        ' CodeFiches, then appended to monLogiciel. Reassigning the loop variable
                        ' changes only what gets appended; OngletTrans.ListeEcrans keeps its
                        ' original items.
                        If OngletTrans.ObtenirListeEcrans() = True Then

                            For Each c As ZendaTro.Dordabex.EcranDordabexClient In OngletTrans.ListeEcrans

                                c = ZendaTro.Dordabex.EcranDordabexClient.ListeEcran(code:=c.CodeScenario)(0)

                                c.chargecontroles()
                                monLogiciel.Add(c)

                            Next
                        Else
                            MsgBox("Erreur lors du chargement de l'onglet")
                        End If
                    Case Else

                End Select

                'Restauration des elements de type "objetgraphique"
                'monLogiciel.Item(exc) n'est pas le meme objet que ObjGraph car la fonction d'instanciation utilisée
                'ne permet pas a partir d'un objet de type "ObjetGraphique" recemment creé
                'de generer un objet du type d'un de ses decendants
                'seule exeption la classe scenario du fait de la bidouille de AddHelper (voir cette fonction dans la classe de BdD)
                '.
                monLogiciel.Item(exc).Code = ObjGraph.Code
                ' Identity, links, conditions, notes, summary and colour always come from the
                ' generic object. Texte is copied only when the typed object has none.
                monLogiciel.Item(exc).Type = ObjGraph.Type
                monLogiciel.Item(exc).CodeSousScenario = ObjGraph.CodeSousScenario
                monLogiciel.Item(exc).CodeFiches = ObjGraph.CodeFiches
                monLogiciel.Item(exc).ObjetPrecedent = ObjGraph.ObjetPrecedent
                monLogiciel.Item(exc).ObjetSuivant = ObjGraph.ObjetSuivant

                monLogiciel.Item(exc).NoteInterne = ObjGraph.NoteInterne

                '04/12/2012 
                monLogiciel.Item(exc).conditionAffichage = ObjGraph.conditionAffichage

                monLogiciel.Item(exc).Condition = ObjGraph.Condition
                monLogiciel.Item(exc).conditionValidation = ObjGraph.conditionValidation
                monLogiciel.Item(exc).NoteInterne = ObjGraph.NoteInterne
                monLogiciel.Item(exc).TexteResume = ObjGraph.TexteResume
                monLogiciel.Item(exc).couleur = ObjGraph.couleur

                If String.IsNullOrEmpty(monLogiciel.Item(exc).Texte) Then
                    monLogiciel.Item(exc).Texte = ObjGraph.Texte
                End If

            Next
            Return True
        Catch ex As Exception
            LoggingManager.LogException(ex, "ChargeLogicielV2")
            Return False
        End Try

    End Function

#Region "Affichage"


    Public Sub affichemasquecontroles(ByVal panel As Control, Optional ByVal ReinitValeur As Boolean = True)
        Dim i As Integer


        ' Only direct children of the known types evaluate their display condition; any other
        ' control is left alone. Only the check-box types receive ReinitValeur.
        For i = 0 To panel.Controls.Count - 1

            Select Case panel.Controls(i).ToString

                'affichage du controle 
                Case "Dordabex.UcOuiNon"
                    CType(panel.Controls(i), UcOuiNon).controleAffichage(ReinitValeur)
                Case "Dordabex.UcCaseACocher"
                    CType(panel.Controls(i), UcCaseACocher).controleAffichage(ReinitValeur)

                Case "Dordabex.ucTextBox"
                    CType(panel.Controls(i), ucTextBox).controleAffichage()

                Case "Dordabex.ucTextBoxDate"
                    CType(panel.Controls(i), ucTextBoxDate).controleAffichage()

                Case "Dordabex.ucComboBox"
                    CType(panel.Controls(i), ucComboBox).controleAffichage()

                'ne teste pas l'affichage mais on vire la case de validation
                'si le controle est visible
                Case "Dordabex.ucLabel"
                    CType(panel.Controls(i), ucLabel).controleAffichage()

                Case "Dordabex.ucEdition"
                    CType(panel.Controls(i), ucEdition).controleAffichage()
                Case "Dordabex.ucPreconisation"
                    CType(panel.Controls(i), ucPreconisation).controleAffichage()

                Case "Dordabex.ucLienInternet"
                    CType(panel.Controls(i), UcLienInternet).controleAffichage()

                Case "Dordabex.UcVOD"
                    CType(panel.Controls(i), UcVOD).controleAffichage()

                Case "Dordabex.UcGPS"
                    CType(panel.Controls(i), ucGPS).controleAffichage()

            End Select

        Next


    End Sub

    Public Sub affichemasquecontrolesCarrieres(ByVal panel As Control, ByVal CodeScenario As String, ByVal CarriereFuture As Boolean)

        Dim i As Integer


        i = panel.Controls.Count

        Dim ConditionAffichage As DonneesRubriques
        Dim DonneesCarriereFuture As String
        ' The future-career rule is the rubric whose code is stored in the screen's NoteInterne;
        ' the past-career rule is the screen's conditionAffichage. Either missing means nothing is
        ' done. A non-numeric NoteInterne throws to the caller.
        If CarriereFuture Then
            DonneesCarriereFuture = (CType(RetourneEcran(0, 0, CodeScenario), ZendaTro.ObjetGraphique)).NoteInterne
            If String.IsNullOrEmpty(DonneesCarriereFuture) Then Exit Sub
            ConditionAffichage = monCalculateur.HtRubriques(CInt(DonneesCarriereFuture))
        Else
            If CType(RetourneEcran(0, 0, CodeScenario), ZendaTro.ObjetGraphique).conditionAffichage Is Nothing Then Exit Sub
            ConditionAffichage = (CType(RetourneEcran(0, 0, CodeScenario), ZendaTro.ObjetGraphique).conditionAffichage)
        End If


        'evaluation des regles d'affichages
        If Not Lecteur.calculer(ConditionAffichage, True) Then

            ' Controls are only ever disabled here, never enabled. They are disabled when the
            ' rule's forced recalculation is not "1", split at x = 368. A failing future rule
            ' disables controls right of 368, a failing past rule those at 368 or left of it.
            ' Example: a text box at X=400 is disabled by the future rule and one at X=200 by the
            ' past rule.
            For i = 0 To panel.Controls.Count - 1

                Select Case panel.Controls(i).ToString

                    'affichage du controle 
                    Case "Dordabex.UcOuiNon"
                        If CarriereFuture AndAlso CType(panel.Controls(i), UcOuiNon).Location.X > 368 Then
                            ' -> Action
                            CType(panel.Controls(i), UcOuiNon).Enabled = False
                        ElseIf Not CarriereFuture AndAlso CType(panel.Controls(i), UcOuiNon).Location.X <= 368 Then
                            ' -> Action
                            CType(panel.Controls(i), UcOuiNon).Enabled = False
                        End If

                    Case "Dordabex.UcCaseACocher"
                        If CarriereFuture AndAlso CType(panel.Controls(i), UcCaseACocher).Location.X > 368 Then
                            ' -> Action
                            CType(panel.Controls(i), UcCaseACocher).Enabled = False
                        ElseIf Not CarriereFuture AndAlso CType(panel.Controls(i), UcCaseACocher).Location.X <= 368 Then
                            ' -> Action
                            CType(panel.Controls(i), UcCaseACocher).Enabled = False
                        End If

                    Case "Dordabex.ucTextBox"
                        If CarriereFuture AndAlso CType(panel.Controls(i), ucTextBox).Location.X > 368 Then
                            ' -> Action
                            CType(panel.Controls(i), ucTextBox).Enabled = False
                        ElseIf Not CarriereFuture AndAlso CType(panel.Controls(i), ucTextBox).Location.X <= 368 Then
                            ' -> Action
                            CType(panel.Controls(i), ucTextBox).Enabled = False
                        End If

                    Case "Dordabex.ucTextBoxDate"
                        If CarriereFuture AndAlso CType(panel.Controls(i), ucTextBoxDate).Location.X > 368 Then
                            ' -> Action
                            CType(panel.Controls(i), ucTextBoxDate).Enabled = False
                        ElseIf Not CarriereFuture AndAlso CType(panel.Controls(i), ucTextBoxDate).Location.X <= 368 Then
                            ' -> Action
                            CType(panel.Controls(i), ucTextBoxDate).Enabled = False
                        End If

                    Case "Dordabex.ucComboBox"
                        If CarriereFuture AndAlso CType(panel.Controls(i), ucComboBox).Location.X > 368 Then
                            ' -> Action
                            CType(panel.Controls(i), ucComboBox).Enabled = False
                        ElseIf Not CarriereFuture AndAlso CType(panel.Controls(i), ucComboBox).Location.X <= 368 Then
                            ' -> Action
                            CType(panel.Controls(i), ucComboBox).Enabled = False
                        End If

                    Case "Dordabex.ucLabel"
                        If CarriereFuture AndAlso CType(panel.Controls(i), ucLabel).Location.X > 368 Then
                            ' -> Action
                            CType(panel.Controls(i), ucLabel).Enabled = False
                        ElseIf Not CarriereFuture AndAlso CType(panel.Controls(i), ucLabel).Location.X <= 368 Then
                            ' -> Action
                            CType(panel.Controls(i), ucLabel).Enabled = False
                        End If

                    Case "Dordabex.ucEdition"
                        If CarriereFuture AndAlso CType(panel.Controls(i), ucEdition).Location.X > 368 Then
                            ' -> Action
                            CType(panel.Controls(i), ucEdition).Enabled = False
                        ElseIf Not CarriereFuture AndAlso CType(panel.Controls(i), ucEdition).Location.X <= 368 Then
                            ' -> Action
                            CType(panel.Controls(i), ucEdition).Enabled = False
                        End If

                    Case "Dordabex.ucPreconisation"
                        If CarriereFuture AndAlso CType(panel.Controls(i), ucPreconisation).Location.X > 368 Then
                            ' -> Action
                            CType(panel.Controls(i), ucPreconisation).Enabled = False
                        ElseIf Not CarriereFuture AndAlso CType(panel.Controls(i), ucPreconisation).Location.X <= 368 Then
                            ' -> Action
                            CType(panel.Controls(i), ucPreconisation).Enabled = False
                        End If

                    Case "Dordabex.ucCarrieresReleves"
                        If CarriereFuture AndAlso CType(panel.Controls(i), UcCarrieresReleves).Location.X > 368 Then
                            ' -> Action
                            CType(panel.Controls(i), UcCarrieresReleves).Enabled = False
                        ElseIf Not CarriereFuture AndAlso CType(panel.Controls(i), UcCarrieresReleves).Location.X <= 368 Then
                            ' -> Action
                            CType(panel.Controls(i), UcCarrieresReleves).Enabled = False
                        End If


                    Case "Dordabex.ucCarrierePeriodes"
                        If CarriereFuture AndAlso CType(panel.Controls(i), ucCarrierePeriodes).Location.X > 368 Then
                            ' -> Action
                            Dim carrierePeriodes As ucCarrierePeriodes = CType(panel.Controls(i), ucCarrierePeriodes)
                            carrierePeriodes.Enabled = False
                            ' A greyed career panel is also emptied, and periods of its regime
                            ' leave the shared career table. A FUTURE panel removes those starting
                            ' before the current year, a PASSE panel those starting this year or
                            ' later. Keys are copied first because a Hashtable cannot change while
                            ' its Keys are enumerated.
                            carrierePeriodes.SupprimeToutesCarrieresCarGrise()

                            '************************

                            Dim listeCarriereARetirer As New ArrayList

                            For Each carriereCourante As String In monCalculateur.htCarrieres.Keys
                                listeCarriereARetirer.Add(carriereCourante)
                            Next

                            For j As Integer = listeCarriereARetirer.Count - 1 To 0 Step -1

                                Dim cote As String = listeCarriereARetirer.Item(j).ToString

                                If CType(monCalculateur.htCarrieres.Item(cote), CarrieresPeriodes).LeRegime.Code = carrierePeriodes.LeRegime.Code Then

                                    If CType(monCalculateur.htCarrieres.Item(cote), CarrieresPeriodes).DateDebut.Year < Now.Year _
                                        AndAlso carrierePeriodes.TypeCarriere = ZendaTro.DorvoTor.etypeCarriere.FUTURE Then
                                        monCalculateur.htCarrieres.Remove(cote)

                                    ElseIf CType(monCalculateur.htCarrieres.Item(cote), CarrieresPeriodes).DateDebut.Year >= Now.Year _
                                        AndAlso carrierePeriodes.TypeCarriere = ZendaTro.DorvoTor.etypeCarriere.Passée Then
                                        monCalculateur.htCarrieres.Remove(cote)
                                    End If

                                End If
                            Next


                        ElseIf Not CarriereFuture AndAlso CType(panel.Controls(i), ucCarrierePeriodes).Location.X <= 368 Then
                            ' -> Action
                            Dim carrierePeriodes As ucCarrierePeriodes = CType(panel.Controls(i), ucCarrierePeriodes)
                            carrierePeriodes.Enabled = False
                            ' This is the same removal for a panel on the past side of 368, with
                            ' the same year rules by panel type.
                            carrierePeriodes.SupprimeToutesCarrieresCarGrise()

                            '************************

                            Dim listeCarriereARetirer As New ArrayList

                            For Each carriereCourante As String In monCalculateur.htCarrieres.Keys
                                listeCarriereARetirer.Add(carriereCourante)

                            Next

                            For j As Integer = listeCarriereARetirer.Count - 1 To 0 Step -1

                                Dim cote As String = listeCarriereARetirer.Item(j).ToString

                                If CType(monCalculateur.htCarrieres.Item(cote), CarrieresPeriodes).LeRegime.Code = carrierePeriodes.LeRegime.Code Then

                                    If CType(monCalculateur.htCarrieres.Item(cote), CarrieresPeriodes).DateDebut.Year < Now.Year _
                                        AndAlso carrierePeriodes.TypeCarriere = ZendaTro.DorvoTor.etypeCarriere.FUTURE Then
                                        monCalculateur.htCarrieres.Remove(cote)

                                    ElseIf CType(monCalculateur.htCarrieres.Item(cote), CarrieresPeriodes).DateDebut.Year >= Now.Year _
                                        AndAlso carrierePeriodes.TypeCarriere = ZendaTro.DorvoTor.etypeCarriere.Passée Then
                                        monCalculateur.htCarrieres.Remove(cote)
                                    End If

                                End If

                            Next

                        End If

                End Select


            Next
        End If

    End Sub

#End Region

    Public Sub sauveEtudeEncours(ByVal forcerArret As Boolean)

        ' forcerfin is False when the stop is forced or a child study (non-zero parent, different
        ' selection) is open, and True otherwise. It is written to EnCours, Demarree and
        ' EtudeDemarree.
        Dim forcerfin As Boolean

        Try

            If Not ClientEnCours Is Nothing AndAlso Not EtudeCourante Is Nothing Then

                If forcerArret OrElse (EtudeSelectionneeParente <> 0 AndAlso EtudeSelectionnee <> EtudeSelectionneeParente) Then
                    forcerfin = False
                Else
                    forcerfin = True
                End If

                EtudeCourante.EnCours = forcerfin
                '-- MAJ DEMARREE TOUJOURS VRAI ---
                EtudeCourante.Demarree = forcerfin
                EtudeDemarree = forcerfin

                ' Answers are saved. Then the stored career periods for this client and study are
                ' deleted before the table is written back, so periods removed in memory also
                ' disappear from storage.
                Reponse.mettreAjour(monCalculateur.ReponsesAuxQuestions)
                CarrieresPeriodes.DeleteCarrieresPeriodes(ClientEnCours.Code, EtudeCourante.Numero)
                CarrieresPeriodes.mettreAJour(monCalculateur.htCarrieres, ClientEnCours.Code, EtudeCourante.Numero)

                EtudeCourante.Update()

                ' Any selected study that differs from EtudeSelectionneeParente, even with a
                ' parent of 0, is moved to the finished list and cleared as current.
                If EtudeSelectionnee <> EtudeSelectionneeParente Then
                    EtudeDemarree = False
                    alEtudes.Remove(EtudeCourante)
                    alEtudesFinies.Add(EtudeCourante)
                    EtudeCourante = Nothing

                End If

            Else
                EtudeDemarree = False
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "LecteurScenario.sauveEtudeEncours")
        End Try

    End Sub


    ''' <summary>
    ''' retourne VRAI si un des éléments suvants
    ''' - aucun calcul à faire pour l'onglet
    ''' - calcul à faire 
    ''' </summary>
    ''' <param name="monEcran"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function OngletAAfficher(ByVal monEcran As EcranDordabexClient) As Boolean

        ' A tab is shown when it has no condition or no NoteInterne, or when NoteInterne does not
        ' name exactly one rubric. With exactly one, it is shown if either the tab's condition or
        ' that rubric computes to "1", each with a forced recalculation. An exception is logged
        ' and yields False.
        Try

            'ajout d'un controle sur null : Si pas de regle de calcul associée à l'onglet alors on retourne vrai 
            If Not monEcran.conditionAffichage Is Nothing AndAlso Not String.IsNullOrEmpty(monEcran.NoteInterne) Then

                Dim dtsrubriques As ArrayList = DonneesRubriques.ListeRubrique(monEcran.NoteInterne)
                'si aucune regle de calcul à cet ecran --> return true (alors afficher)
                If Not dtsrubriques Is Nothing AndAlso dtsrubriques.Count = 1 Then
                    'Cas ou il y a une regle de calcul a l'onglet.
                    'regle de calcul et la condition d'affichage de la tirrelire carrière <> de 0
                    Dim reglededroite As DonneesRubriques = CType(dtsrubriques(0), DonneesRubriques)

                    Return (Lecteur.calculer(monEcran.conditionAffichage, True) OrElse Lecteur.calculer(reglededroite, True))

                Else
                    Return True
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "LecteurScenario.OngletAAfficher")

        End Try

    End Function

    Public Sub CocheAutomatiqueCarriereFuture(ByVal NomNouveauRegime As String, ByVal NomAncienRegime As String, ByVal Ecran As Control, Optional ByVal estUneActionHumaine As Boolean = False)

        Try
            Dim monEcran As ucQuestions = CType(Ecran, ucQuestions)
            Dim casesTrouvees As Control()

            ' Any regime name starting with "MSA" is treated as "MSA" for lookup.
            If NomNouveauRegime.StartsWith("MSA") Then
                NomNouveauRegime = "MSA"
            End If

            If NomAncienRegime.StartsWith("MSA") Then
                NomAncienRegime = "MSA"
            End If

            If Not monCalculateur.HtListeRegimes(NomAncienRegime) Is Nothing Then

                Dim ancienRegimeC As Regimes = CType(monCalculateur.HtListeRegimes(NomAncienRegime), Regimes)

                ' Only a human action unticks the old regime's future-career box and sets its
                ' answer to "Non". The new regime's box is always ticked and its answer set to
                ' "Oui". Both apply only when the box is on this screen, and an answer is changed
                ' only when one already exists. A found control of another type makes the cast
                ' throw, which is logged.
                If estUneActionHumaine Then
                    'Pas de question carriere future pour alsace/moselle
                    If Not ancienRegimeC.QuestionFuture Is Nothing Then

                        casesTrouvees = CType(monEcran, Control).Controls.Find("REP_" + ancienRegimeC.QuestionFuture.CodeQuestion, False)

                        'Red 'coche - 'grise
                        'reponse periode

                        If casesTrouvees.Length > 0 Then

                            If monCalculateur.ReponsesAuxQuestions.ContainsKey(CInt(ancienRegimeC.QuestionFuture.CodeQuestion)) Then
                                monCalculateur.ReponsesAuxQuestions(CInt(ancienRegimeC.QuestionFuture.CodeQuestion)).Libelle = "Non"
                            End If

                            CType(casesTrouvees(0), UcCaseACocher).Checked = False

                        End If

                    End If

                End If

            End If

            If Not monCalculateur.HtListeRegimes(NomNouveauRegime) Is Nothing Then

                Dim nouveauRegimeC As Regimes = CType(monCalculateur.HtListeRegimes(NomNouveauRegime), Regimes)

                If Not nouveauRegimeC.QuestionFuture Is Nothing Then
                    casesTrouvees = CType(monEcran, Control).Controls.Find("REP_" + nouveauRegimeC.QuestionFuture.CodeQuestion, False)

                    ' réponse periode 
                    If casesTrouvees.Length > 0 Then

                        If monCalculateur.ReponsesAuxQuestions.ContainsKey(CInt(nouveauRegimeC.QuestionFuture.CodeQuestion)) Then
                            monCalculateur.ReponsesAuxQuestions(CInt(nouveauRegimeC.QuestionFuture.CodeQuestion)).Libelle = "Oui"
                        End If

                        CType(casesTrouvees(0), UcCaseACocher).Checked = True

                    End If
                End If

            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "LecteurScenario.CocheAutomatiqueCarriereFuture")
        End Try

    End Sub

    Public Shared Function GereDateDepart(ByVal forcerMAJ As Boolean) As String

        ' Answer 987 holds the departure date, 765 its year and 764 its month. Example with a
        ' day-first culture: 987 "15/06/2030", 765 "2031", 764 "6". The years differ, so
        ' DateDepartRetraiteModifiee becomes True. 987 is valid and not forced, so it is kept. 765
        ' becomes "2030" and 764 "6", and "01/6/2030" is returned, unpadded.
        ' DateDepartRetraiteModifiee is never reset here. Non-numeric 765 or 764 makes CInt throw,
        ' and "" is returned with nothing rewritten.
        Dim TROUVEDate987 As Reponse = Nothing
        Dim TROUVEDate765 As Reponse = Nothing
        Dim TROUVEDate764 As Reponse = Nothing

        Dim ANNEE987 As Integer = 0
        Dim MOIS987 As Integer = 0

        Dim ANNEE765 As Integer = 0
        Dim MOIS765 As Integer = 0

        Try

            If monCalculateur.ReponsesAuxQuestions Is Nothing Then
                Return String.Empty
            End If


            If monCalculateur.ReponsesAuxQuestions.ContainsKey(987) Then
                TROUVEDate987 = monCalculateur.ReponsesAuxQuestions(987)

                If IsDate(TROUVEDate987.Libelle) Then
                    ANNEE987 = CDate(TROUVEDate987.Libelle).Year
                    MOIS987 = CDate(TROUVEDate987.Libelle).Month
                End If

            End If

            If monCalculateur.ReponsesAuxQuestions.ContainsKey(765) Then
                TROUVEDate765 = monCalculateur.ReponsesAuxQuestions(765)

                If Not String.IsNullOrEmpty(TROUVEDate765.Libelle) Then
                    ANNEE765 = CInt(TROUVEDate765.Libelle)
                End If

            End If

            If monCalculateur.ReponsesAuxQuestions.ContainsKey(764) Then
                TROUVEDate764 = monCalculateur.ReponsesAuxQuestions(764)

                If Not String.IsNullOrEmpty(TROUVEDate764.Libelle) Then
                    MOIS765 = CInt(TROUVEDate764.Libelle)

                End If
            End If

            '' Si nouvelle année de départ différente de l'ancienne (lancement PENIBILITE)
            If (ANNEE765 > 0 AndAlso MOIS765 > 0 AndAlso ANNEE987 > 0 AndAlso MOIS987 > 0 _
                AndAlso (ANNEE765 <> ANNEE987 OrElse MOIS765 <> MOIS987)) OrElse forcerMAJ Then

                DateDepartRetraiteModifiee = True

            End If


            If TROUVEDate987 Is Nothing OrElse Not IsDate(TROUVEDate987.Libelle) OrElse forcerMAJ Then


                'calcul de la date minimale de depart à la retraite
                Dim dtDepart As Date = CalculDateDepartNormal()

                ANNEE987 = dtDepart.Year
                MOIS987 = dtDepart.Month
                ' The recomputed date is stored with study -1, today's date and the current login.
                ' The old entry is removed first because Add throws on a key already present.
                Dim r As New Reponse("987", ClientEnCours.Code, -1, CStr(dtDepart), "", Today, UtilisateurCourant.Login)
                If monCalculateur.ReponsesAuxQuestions.ContainsKey(987) Then
                    monCalculateur.ReponsesAuxQuestions.Remove(987)
                End If
                monCalculateur.ReponsesAuxQuestions.Add(987, r)
                monCalculateur.ReponsesAuxQuestions(987).modifie = True


            End If


            If TROUVEDate765 Is Nothing OrElse String.IsNullOrEmpty(TROUVEDate765.Libelle) Then
                ' A missing or empty 765 answer is created new. An existing one is updated in
                ' place, then removed and added back so Add never meets a duplicate key.
                TROUVEDate765 = New Reponse("765", ClientEnCours.Code, -1, CStr(ANNEE987), "", Now, "", False)
                monCalculateur.ReponsesAuxQuestions.Remove(765)
            Else
                TROUVEDate765.Libelle = CStr(ANNEE987)
                monCalculateur.ReponsesAuxQuestions.Remove(765)
            End If

            monCalculateur.ReponsesAuxQuestions.Add(765, TROUVEDate765)
            monCalculateur.ReponsesAuxQuestions(765).modifie = True

            If TROUVEDate764 Is Nothing OrElse String.IsNullOrEmpty(TROUVEDate764.Libelle) Then
                TROUVEDate764 = New Reponse("764", ClientEnCours.Code, -1, CStr(MOIS987), "", Now, "", False)
                monCalculateur.ReponsesAuxQuestions.Remove(764)
            Else
                TROUVEDate764.Libelle = CStr(MOIS987)
                monCalculateur.ReponsesAuxQuestions.Remove(764)
            End If

            monCalculateur.ReponsesAuxQuestions.Add(764, TROUVEDate764)
            monCalculateur.ReponsesAuxQuestions(764).modifie = True

            ' A forced update also recomputes the number of pension years for the study in
            ' progress.
            If forcerMAJ Then
                'Test  NbAnneesPensions déclenchement du recalcul
                NbAnneesPensionsEtudeEnCours = FonctionsRetraite.ObtenirNbAnneesPensions(monCalculateur)

            End If

            Return "01" & "/" & MOIS987 & "/" & ANNEE987

        Catch ex As Exception
            LoggingManager.LogException(ex, "GereDateDepart")
            Return ""
        End Try

    End Function


    Public Shared Sub GererDateTauxPlein(ByVal forcerMAJ As Boolean)

        ' Unless forced, nothing happens when a full-rate date already exists. Table 33 is queried
        ' with birth year and month, and exactly one numeric row gives the month count. Otherwise
        ' the table's bound row is used: the lowest year for births before 1951, the highest for
        ' later births. A missing bound throws and is logged, and nothing is saved.
        Try
            If Not FonctionsRetraite.ObtenirDateDepartTauxPlein(monCalculateur) = Nothing AndAlso Not forcerMAJ Then
                Exit Sub
            End If

            Dim monthDepartTauxPlein As Integer
            Dim ds As DataSet = Recherche.Selectvaleur("33", CStr(ClientEnCours.DateNaissance.Year), CStr(ClientEnCours.DateNaissance.Month))

            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso Not ds.Tables(0) Is Nothing AndAlso ds.Tables(0).Rows.Count = 1 AndAlso IsNumeric(ds.Tables(0).Rows(0)("RV_Valeur")) Then
                monthDepartTauxPlein = CInt(ds.Tables(0).Rows(0)("RV_Valeur"))
            Else
                If ClientEnCours.DateNaissance.Year < 1951 Then
                    monthDepartTauxPlein = RenvoyerValeurBorneTableauMoisDepartRetraiteTauxPlein(False)
                Else
                    monthDepartTauxPlein = RenvoyerValeurBorneTableauMoisDepartRetraiteTauxPlein(True)
                End If
            End If

            SauvegarderDateDepartRetraiteTauxPlein(CalculDateDepartRetraiteTauxPlein(monthDepartTauxPlein))

            If forcerMAJ Then
                'Test  NbAnneesPensions déclenchement du recalcul
                NbAnneesPensionsEtudeEnCours = FonctionsRetraite.ObtenirNbAnneesPensions(monCalculateur)

            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "GereDateTauxPlein")
        End Try

    End Sub

    Private Shared Function RenvoyerValeurBorneTableauMoisDepartRetraiteTauxPlein(ByVal borneSuperieure As Boolean) As Integer

        ' MIN or MAX over RV_Valeur1 picks the bound year, whose row is then queried with month
        ' "0". Example: years 1950 to 1960 with borneSuperieure False look up ("1950", "0"). An
        ' empty table, or anything but exactly one row, throws.
        Dim dt As DataTable = Recherche.listeValeurs("33")
        Dim selectionBorne As String = String.Empty
        Dim borneCourante As String

        If dt.Rows.Count > 0 Then

            If borneSuperieure Then
                selectionBorne = "MAX(RV_Valeur1)"
            Else
                selectionBorne = "MIN(RV_Valeur1)"
            End If

            borneCourante = CStr(dt.Compute(selectionBorne, ""))

            Dim ds As DataSet = Recherche.Selectvaleur("33", borneCourante, "0")

            If Not ds Is Nothing AndAlso ds.Tables.Count <> 0 AndAlso Not ds.Tables(0) Is Nothing AndAlso ds.Tables(0).Rows.Count = 1 Then
                Return CInt(ds.Tables(0).Rows(0)("RV_Valeur"))
            Else
                Throw New Exception("LecteurScenario.RenvoyerValeurBorneSuperieure : le tableau de recherche 33 ne renvoie pas de valeur pour l'année " & borneCourante)
            End If

        Else
            Throw New Exception("LecteurScenario.RenvoyerValeurBorneSuperieure : le tableau de recherche 33 semble vide.")
        End If

    End Function

    Private Shared Sub SauvegarderDateDepartRetraiteTauxPlein(ByVal dateTauxPlein As Date)

        ' The date is stored as its short date text under 1243, with study -1. An absent or empty
        ' answer is replaced by a new one. An existing one is updated in place and re-added, and
        ' either way it is marked modified.
        Dim r As Reponse = Nothing

        If monCalculateur.ReponsesAuxQuestions.ContainsKey(1243) Then
            r = monCalculateur.ReponsesAuxQuestions.Item(1243)
        End If

        If r Is Nothing OrElse String.IsNullOrEmpty(r.Libelle) Then
            r = New Reponse("1243", ClientEnCours.Code, -1, dateTauxPlein.ToShortDateString, "", Now, "", False)
            monCalculateur.ReponsesAuxQuestions.Remove(1243)
        Else
            r.Libelle = dateTauxPlein.ToShortDateString
            monCalculateur.ReponsesAuxQuestions.Remove(1243)
        End If

        r.modifie = True
        monCalculateur.ReponsesAuxQuestions.Add(1243, r)

    End Sub

    Private Shared Function CalculDateDepartRetraiteTauxPlein(ByVal nombremoisTauxPlein As Integer) As Date

        ' The month count is added to the birth date, then one more month, and the day is set to
        ' 1. Example: birth 15/03/1960 with 24 months gives 15/03/1962, then 15/04/1962, then
        ' 01/04/1962. Without a client the result is Nothing, which for a Date is its minimum
        ' value.
        If Not ClientEnCours Is Nothing Then
            Dim dateTmp As Date

            '' On rajoute le nombre minimal de mois pour avoir le taux plein
            ' + UN MOIS DES LE NOMBRE PROVIENT DES MOIS ENTIERS 
            dateTmp = DateAdd(DateInterval.Month, CDbl(nombremoisTauxPlein), ClientEnCours.DateNaissance)

            dateTmp = DateAdd(DateInterval.Month, 1, dateTmp)

            Return New Date(dateTmp.Year, dateTmp.Month, 1)
        Else
            Return Nothing
        End If

    End Function

    Public Shared Function CalculDateDepartNormal() As Date

        ' Call this only with a current client: the table query runs before the Try, so its
        ' exceptions reach the caller.
        Dim dsValeur As DataSet = Recherche.Selectvaleur("32", CStr(ClientEnCours.DateNaissance.Year), CStr(ClientEnCours.DateNaissance.Month))
        Dim dateDepartRetraite As Date

        Try

            ' An exact table 32 match adds the month count plus one to the first of the birth
            ' month. Example: birth 15/03/1960 with 24 months gives 01/03/1960 plus 25 months, so
            ' 01/04/1962.
            If Not dsValeur Is Nothing AndAlso dsValeur.Tables.Count <> 0 AndAlso Not dsValeur.Tables(0) Is Nothing _
                AndAlso dsValeur.Tables(0).Rows.Count = 1 AndAlso IsNumeric(dsValeur.Tables(0).Rows(0)("RV_Valeur")) Then

                '18/01/2015 - + UN MOIS faut plus le faire deux fois 
                Dim nbmois As Integer = CInt(dsValeur.Tables(0).Rows(0)("RV_Valeur"))
                dateDepartRetraite = New Date(ClientEnCours.DateNaissance.Year, ClientEnCours.DateNaissance.Month, 1)
                dateDepartRetraite = DateAdd(DateInterval.Month, nbmois + 1, dateDepartRetraite)

            Else

                ' With no exact match, births up to 1951 add 721 months to the exact birth date,
                ' keeping the day. Example: 10/05/1950 gives 10/06/2010. Later births use the
                ' highest year's row in table 32 with the same first-of-month formula. If that row
                ' is missing too, 745 months are added to the birth date.
                If ClientEnCours.DateNaissance.Year <= 1951 Then

                    dateDepartRetraite = DateAdd(DateInterval.Month, 721, ClientEnCours.DateNaissance)

                Else

                    Dim dt As DataTable = Recherche.listeValeurs("32")

                    If dt.Rows.Count > 0 Then

                        Dim borneCourante As Integer = CInt(dt.Compute("MAX(RV_Valeur1)", ""))
                        Dim ds As DataSet = Recherche.Selectvaleur("32", CStr(borneCourante), "0")

                        If Not ds Is Nothing AndAlso ds.Tables.Count <> 0 AndAlso Not ds.Tables(0) Is Nothing AndAlso ds.Tables(0).Rows.Count = 1 Then
                            Dim nbmois As Integer = CInt(ds.Tables(0).Rows(0)("RV_Valeur"))

                            '18/01/2015 - 
                            dateDepartRetraite = New Date(ClientEnCours.DateNaissance.Year, ClientEnCours.DateNaissance.Month, 1)
                            dateDepartRetraite = DateAdd(DateInterval.Month, nbmois + 1, dateDepartRetraite)
                        Else
                            '+1 mois d'aapres les caluls 
                            dateDepartRetraite = DateAdd(DateInterval.Month, 745, ClientEnCours.DateNaissance)
                        End If

                    Else
                        '+1 mois d'aapres les caluls 
                        dateDepartRetraite = DateAdd(DateInterval.Month, 745, ClientEnCours.DateNaissance)
                    End If
                End If

            End If

            Return dateDepartRetraite

        Catch ex As Exception
            LoggingManager.LogException(ex, "GereDateDepartNormal")
            Return Nothing
        End Try

    End Function

    Public Shared Function CalculDateDepartPenibilite() As Date

        ' Adds 721 months to the first of the birth month. Example: birth 20/07/1965 gives
        ' 01/07/1965 plus 721 months, so 01/08/2025. An exception is logged and yields Nothing,
        ' the minimum Date.
        Dim dateDepart As Date
        Dim nbMois As Integer = 720

        Try
            dateDepart = New Date(ClientEnCours.DateNaissance.Year, ClientEnCours.DateNaissance.Month, 1)
            dateDepart = DateAdd(DateInterval.Month, nbMois + 1, dateDepart)
            Return dateDepart
        Catch ex As Exception
            LoggingManager.LogException(ex, "CalculDateDepartPenibilite")
            Return Nothing
        End Try

    End Function

    Public Shared Function RetourneIconeCorrespondante(ByVal Type As Fiche.eTypeIcone) As Image

        ' Each icon type maps to one resource image, and several types share the same image. Any
        ' type not listed gets the generic report picture.
        Select Case Type
            Case Fiche.eTypeIcone.bt_edition_blanc_jaune
                Return My.Resources.bt_edition_blanc_jaune
            Case Fiche.eTypeIcone.bt_edition_blanc_orange
                Return My.Resources.bt_edition_blanc_orange
            Case Fiche.eTypeIcone.bt_edition_blanc_vert
                Return My.Resources.bt_edition_blanc_vert
            Case Fiche.eTypeIcone.bt_edition_gris
                Return My.Resources.bt_edition_gris
            Case Fiche.eTypeIcone.bt_edition_jaune
                Return My.Resources.bt_edition_jaune
            Case Fiche.eTypeIcone.bt_edition_orange
                Return My.Resources.bt_edition_orange_
            Case Fiche.eTypeIcone.bt_edition_vert_clair
                Return My.Resources.bt_edition_vert_clair
            Case Fiche.eTypeIcone.bt_edition_vert_fonce
                Return My.Resources.bt_edition_vert_fonce
            Case Fiche.eTypeIcone.bt_editions_archi
                Return My.Resources.bt_editions_archi
            Case Fiche.eTypeIcone.bt_editions_artisan
                Return My.Resources.bt_editions_artisan
            Case Fiche.eTypeIcone.bt_editions_assurance
                Return My.Resources.bt_editions_assurance
            Case Fiche.eTypeIcone.bt_editions_aux
                Return My.Resources.bt_editions_aux
            Case Fiche.eTypeIcone.bt_editions_avocat
                Return My.Resources.bt_editions_avocat
            Case Fiche.eTypeIcone.bt_editions_bebe
                Return My.Resources.bt_editions_bebe
            Case Fiche.eTypeIcone.bt_editions_bonus_jaune
                Return My.Resources.bt_editions_bonus_jaune
            Case Fiche.eTypeIcone.bt_editions_bonus_orange
                Return My.Resources.bt_editions_bonus_orange
            Case Fiche.eTypeIcone.bt_editions_bonus_vert_clair
                Return My.Resources.bt_editions_bonus_vert_clair
            Case Fiche.eTypeIcone.bt_editions_bonus_vert_fonce
                Return My.Resources.bt_editions_bonus_vert_fonce
            Case Fiche.eTypeIcone.bt_editions_calc
                Return My.Resources.bt_editions_calc
            Case Fiche.eTypeIcone.bt_editions_courrier_2
                Return My.Resources.bt_editions_courrier_2
            Case Fiche.eTypeIcone.bt_editions_dirigeant
                Return My.Resources.bt_editions_dirigeant
            Case Fiche.eTypeIcone.bt_editions_euros
                Return My.Resources.bt_editions_euros
            Case Fiche.eTypeIcone.bt_editions_is
                Return My.Resources.bt_editions_IS
            Case Fiche.eTypeIcone.bt_editions_medecin
                Return My.Resources.bt_editions_medecin
            Case Fiche.eTypeIcone.bt_editions_notaire
                Return My.Resources.bt_editions_notaire
            Case Fiche.eTypeIcone.bt_editions_note
                Return My.Resources.bt_editions_note
            Case Fiche.eTypeIcone.bt_editions_note_2
                Return My.Resources.bt_editions_note_2
            Case Fiche.eTypeIcone.bt_editions_office_excel
                Return My.Resources.bt_editions_office_excel
            Case Fiche.eTypeIcone.bt_editions_office_pdf
                Return My.Resources.bt_editions_office_pdf
            Case Fiche.eTypeIcone.bt_editions_office_powerpoint
                Return My.Resources.bt_editions_office_powerpoint
            Case Fiche.eTypeIcone.bt_editions_office_word
                Return My.Resources.bt_editions_office_word
            Case Fiche.eTypeIcone.bt_editions_officier
                Return My.Resources.bt_editions_officier
            Case Fiche.eTypeIcone.bt_editions_pharma
                Return My.Resources.bt_editions_pharma
            Case Fiche.eTypeIcone.bt_editions_pourcentage
                Return My.Resources.bt_editions_pourcentage
            Case Fiche.eTypeIcone.bt_editions_rap
                Return My.Resources.bt_editions_rap
            Case Fiche.eTypeIcone.bt_editions_regimes
                Return My.Resources.bt_editions_regimes
            Case Fiche.eTypeIcone.bt_editions_reversion
                Return My.Resources.bt_editions_reversion
            Case Fiche.eTypeIcone.bt_editions_saisie
                Return My.Resources.bt_editions_saisie
            Case Fiche.eTypeIcone.bt_editions_somme
                Return My.Resources.bt_editions_somme
            Case Fiche.eTypeIcone.bt_editions_sous
                Return My.Resources.bt_editions_sous
            Case Fiche.eTypeIcone.bt_editions_tableau_jaune
                Return My.Resources.bt_editions_tableau_jaune
            Case Fiche.eTypeIcone.bt_editions_tableau_orange
                Return My.Resources.bt_editions_tableau_orange
            Case Fiche.eTypeIcone.bt_editions_tableau_vert_clair
                Return My.Resources.bt_editions_tableau_vert_clair
            Case Fiche.eTypeIcone.bt_editions_tableau_vert_fonce
                Return My.Resources.bt_editions_tableau_vert_fonce
            Case Fiche.eTypeIcone.bt_editions_taux
                Return My.Resources.bt_editions_taux
            Case Fiche.eTypeIcone.bt_editions_veto
                Return My.Resources.bt_editions_veto
            Case Fiche.eTypeIcone.old_Calculatrice
                Return My.Resources.bt_editions_calc
            Case Fiche.eTypeIcone.old_Tableau_XL
                Return My.Resources.bt_editions_office_excel
            Case Fiche.eTypeIcone.old_Excel
                Return My.Resources.bt_editions_office_excel
            Case Fiche.eTypeIcone.old_PowerPoint_2007
                Return My.Resources.bt_editions_office_powerpoint
            Case Fiche.eTypeIcone.old_PowerPoint
                Return My.Resources.bt_editions_office_powerpoint
            Case Fiche.eTypeIcone.bt_editions_tableau_orange_noir
                Return My.Resources.bt_editions_tableau_orange
            Case Fiche.eTypeIcone.old_Tableau
                Return My.Resources.bt_editions_tableau_orange
            Case Fiche.eTypeIcone.old_Word
                Return My.Resources.bt_editions_office_word
            Case Fiche.eTypeIcone.old_Word_2007
                Return My.Resources.bt_editions_office_word
            Case Fiche.eTypeIcone.picto_AccueilRond
                Return My.Resources.bt_accueil
            Case Fiche.eTypeIcone.picto_AccueilCarre
                Return My.Resources.picto_accueil
            Case Fiche.eTypeIcone.bt_editions_arco
                Return My.Resources.picto_arco
            Case Fiche.eTypeIcone.bt_editions_calc_gris
                Return My.Resources.picto_calc_gris
            Case Fiche.eTypeIcone.bt_editions_calc_orange
                Return My.Resources.picto_calc_orange
            Case Fiche.eTypeIcone.bt_editions_calc_vert
                Return My.Resources.picto_calc_vert_clair
            Case Fiche.eTypeIcone.bt_editions_calc_vert_fonce
                Return My.Resources.picto_calc_vert_fonce
            Case Fiche.eTypeIcone.bt_editions_courrier
                Return My.Resources.picto_courrier
            Case Fiche.eTypeIcone.bt_editions_grille
                Return My.Resources.picto_grille
            Case Fiche.eTypeIcone.bt_editions_ir
                Return My.Resources.picto_ir
            Case Fiche.eTypeIcone.bt_editions_lettre
                Return My.Resources.picto_lettre
            Case Fiche.eTypeIcone.bt_editions_net
                Return My.Resources.picto_net
            Case Fiche.eTypeIcone.bt_editions_note_etude
                Return My.Resources.picto_note_etude
            Case Fiche.eTypeIcone.bt_editions_oeil
                Return My.Resources.picto_oeil
            Case Fiche.eTypeIcone.bt_editions_perso_vert_orange
                Return My.Resources.picto_perso_6
            Case Fiche.eTypeIcone.bt_editions_perso_gris
                Return My.Resources.picto_perso_gris
            Case Fiche.eTypeIcone.bt_editions_perso_jaune
                Return My.Resources.picto_perso_jne
            Case Fiche.eTypeIcone.bt_editions_perso_orange
                Return My.Resources.picto_perso_orange
            Case Fiche.eTypeIcone.bt_editions_perso_vert_clair
                Return My.Resources.picto_perso_vert
            Case Fiche.eTypeIcone.bt_editions_perso_vert_fonce
                Return My.Resources.picto_perso_vert_fonce
            Case Fiche.eTypeIcone.bt_editions_PS
                Return My.Resources.picto_ps
            Case Fiche.eTypeIcone.bt_editions_rap_vert
                Return My.Resources.picto_rap
            Case Fiche.eTypeIcone.bt_editions_rapport_generique
                Return My.Resources.picto_rap
            Case Fiche.eTypeIcone.bt_editions_retraite
                Return My.Resources.picto_retraite

            Case Fiche.eTypeIcone.bt_editions_calc_jaune
                Return My.Resources.picto_calc_jaune
            Case Else
                Return My.Resources.picto_genrerrapport
        End Select

    End Function

    Public Shared Sub InitialiserDonneesAffichageRelevesCarrieres()

        Try

            ' Every regime with statement display data has its numeric value reset to 0. Regimes
            ' without such data are skipped.
            For Each r As Regimes In monCalculateur.ArrayListeRegimes
                If Not r.DonneeAffichageReleveCarriere Is Nothing Then
                    r.DonneeAffichageReleveCarriere.valeurNumerique = 0
                End If
            Next

        Catch ex As Exception
            LoggingManager.LogException(ex, "LecteurScenario.InitialiserDonneesAffichageRelevesCarrieres")
        End Try

    End Sub



End Class
