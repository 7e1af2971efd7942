Option Compare Text

Imports System.Windows.Forms
Imports ZendaTro.Welvovo
Imports ZendaTro.Welvovo.Core

Namespace Dordabex
	''' <summary>
	''' Holds one lookup-table header and moves it to and from the RechercheEntete table. A header
	''' is a code, a label, up to ten reference slots (each with a type, a text and a comparison
	''' operator) and a value type. Listerecherche reads rows through SelectRecherche and rebuilds
	''' each object, using DecryptReference to split every stored reference into operator and text.
	''' InsertRechercheEntete takes the next numeric code from RenvoiProchainCode before writing all
	''' columns. UpdaterechercheEntete compares the object with its earlier copy, rewrites only the
	''' slots that differ, and asks through UpdateColonneRechercheValeurs before changing slot ten.
	''' Deletion must pass estutilisee and Recherche.SupprimerValeurs before the header row is
	''' removed.
	''' </summary>
	Public Class RechercheEntete
		''' <summary>
		''' Kept as text, but RenvoiProchainCode casts RE_Code to int to find the next one, so codes
		''' created by InsertRechercheEntete are numeric strings such as "13".
		''' </summary>
		Private _Code As String
		''' <summary>
		''' The label is always written on insert and always set on update, whether or not it
		''' changed, unlike the reference slots.
		''' </summary>
		Private _Libelle As String


		''' <summary>
		''' Each slot, here slot 1 and the same for slots 2 to 10, is an operator, a type and a
		''' reference text. The operator is filled only when loading, when DecryptReference splits
		''' it off the stored RE_refN text. InsertRechercheEntete and UpdaterechercheEntete write
		''' _refN alone and never the operator field.
		''' </summary>
		Private _opref1 As String
		''' <summary>
		''' A type of 0 stands for an empty slot, since no eTypeChoix member has that value. The
		''' constructor leaves it at 0 when given 0, and InsertRechercheEntete writes NULL for it.
		''' </summary>
		Private _typeref1 As eTypeChoix
		''' <summary>
		''' Empty or Nothing text is written as NULL on insert. In UpdaterechercheEntete, Nothing
		''' and "" compare equal under VB string rules, so switching one for the other does not
		''' count as a change.
		''' </summary>
		Private _ref1 As String


		Private _opref2 As String
		Private _typeref2 As eTypeChoix
		Private _ref2 As String


		Private _opref3 As String
		Private _typeref3 As eTypeChoix
		Private _ref3 As String


		Private _opref4 As String
		Private _typeref4 As eTypeChoix
		Private _ref4 As String

		Private _opref5 As String
		Private _typeref5 As eTypeChoix
		Private _ref5 As String

		Private _opref6 As String
		Private _typeref6 As eTypeChoix
		Private _ref6 As String

		Private _opref7 As String
		Private _typeref7 As eTypeChoix
		Private _ref7 As String

		Private _opref8 As String
		Private _typeref8 As eTypeChoix
		Private _ref8 As String

		Private _opref9 As String
		Private _typeref9 As eTypeChoix
		Private _ref9 As String

		Private _opref10 As String
		Private _typeref10 As eTypeChoix
		Private _ref10 As String

        ''' <summary>
        ''' Unlike the slot types, this is written on insert even when it is 0. Listerecherche fills
        ''' it with an explicit CType to eTypeChoix.
        ''' </summary>
        Private _typeValeur As eTypeChoix
        '-------------------------------------------------------------------------------
        '                   Déclaration des Propriétés
        '-------------------------------------------------------------------------------
        Public Property Code() As String
            Get
                Return _Code
            End Get
            Set(ByVal Value As String)
                _Code = Value
            End Set
        End Property


        Public Property Libelle() As String
            Get
                Return _Libelle
            End Get
            Set(ByVal Value As String)
                _Libelle = Value
            End Set
        End Property
        ''' <summary>
        ''' Numbering starts at 1, which leaves 0 free to mean "no type"; the constructor and
        ''' InsertRechercheEntete rely on that. Recherche and valeurListe have no entry in
        ''' selectindextype.
        ''' </summary>
        Public Enum eTypeChoix As Integer
            Question = 1
            Rubrique
            Valeur
            Donnee
            Recherche
            valeurListe
        End Enum


		Public Property typeref1() As eTypeChoix
			Get
				Return _typeref1
			End Get
			Set(ByVal Value As eTypeChoix)
				_typeref1 = Value
			End Set
		End Property


        Public Property ref1() As String
            Get
                Return _ref1
            End Get
            Set(ByVal Value As String)
                _ref1 = Value
            End Set
        End Property


        Public Property typeref2() As eTypeChoix
            Get
                Return _typeref2
            End Get
            Set(ByVal Value As eTypeChoix)
                _typeref2 = Value
            End Set
        End Property


        Public Property ref2() As String
            Get
                Return _ref2
            End Get
            Set(ByVal Value As String)
                _ref2 = Value
            End Set
        End Property


        Public Property typeref3() As eTypeChoix
            Get
                Return _typeref3
            End Get
            Set(ByVal Value As eTypeChoix)
                _typeref3 = Value
            End Set
        End Property


        Public Property ref3() As String
            Get
                Return _ref3
            End Get
            Set(ByVal Value As String)
                _ref3 = Value
            End Set
        End Property


        Public Property typeref4() As eTypeChoix
            Get
                Return _typeref4
            End Get
            Set(ByVal Value As eTypeChoix)
                _typeref4 = Value
            End Set
        End Property


        Public Property ref4() As String
            Get
                Return _ref4
            End Get
            Set(ByVal Value As String)
                _ref4 = Value
            End Set
        End Property


        Public Property typeref5() As eTypeChoix
            Get
                Return _typeref5
            End Get
            Set(ByVal Value As eTypeChoix)
                _typeref5 = Value
            End Set
        End Property

        Public Property ref5() As String
            Get
                Return _ref5
            End Get
            Set(ByVal Value As String)
                _ref5 = Value
            End Set
        End Property

        Public Property typeref6() As eTypeChoix
            Get
                Return _typeref6
            End Get
            Set(ByVal Value As eTypeChoix)
                _typeref6 = Value
            End Set
        End Property

        Public Property ref6() As String
            Get
                Return _ref6
            End Get
            Set(ByVal Value As String)
                _ref6 = Value
            End Set
        End Property

        Public Property typeref7() As eTypeChoix
            Get
                Return _typeref7
            End Get
            Set(ByVal Value As eTypeChoix)
                _typeref7 = Value
            End Set
        End Property

        Public Property ref7() As String
            Get
                Return _ref7
            End Get
            Set(ByVal Value As String)
                _ref7 = Value
            End Set
        End Property

        Public Property typeref8() As eTypeChoix
            Get
                Return _typeref8
            End Get
            Set(ByVal Value As eTypeChoix)
                _typeref8 = Value
            End Set
        End Property


        Public Property ref8() As String
            Get
                Return _ref8
            End Get
            Set(ByVal Value As String)
                _ref8 = Value
            End Set
        End Property

        Public Property typeref9() As eTypeChoix
            Get
                Return _typeref9
            End Get
            Set(ByVal Value As eTypeChoix)
                _typeref9 = Value
            End Set
        End Property


        Public Property ref9() As String
            Get
                Return _ref9
            End Get
            Set(ByVal Value As String)
                _ref9 = Value
            End Set
        End Property


        Public Property typeref10() As eTypeChoix
            Get
                Return _typeref10
            End Get
            Set(ByVal Value As eTypeChoix)
                _typeref10 = Value
            End Set
        End Property


        Public Property ref10() As String
            Get
                Return _ref10
            End Get
            Set(ByVal Value As String)
                _ref10 = Value
            End Set
        End Property

        Public Property typeValeur() As eTypeChoix
            Get
                Return _typeValeur
            End Get
            Set(ByVal Value As eTypeChoix)
                _typeValeur = Value
            End Set
        End Property


        ''' <summary>
        ''' DecryptReference fills this through a ByRef argument during loading. VB passes a
        ''' property ByRef by copying its value in and writing the result back through this setter.
        ''' </summary>
        Public Property opRef1() As String
            Get
                Return _opref1
            End Get
            Set(ByVal Value As String)
                _opref1 = Value
            End Set
        End Property

        Public Property opRef2() As String
            Get
                Return _opref2
            End Get

            Set(value As String)
                _opref2 = value
            End Set
        End Property


        Public Property opRef3() As String
            Get
                Return _opref3
            End Get
            Set(value As String)
                _opref3 = value
            End Set
        End Property


        Public Property opRef4() As String
            Get
                Return _opref4
            End Get
            Set(ByVal Value As String)
                _opref4 = Value
            End Set
        End Property


        Public Property opRef5() As String
            Get
                Return _opref5
            End Get
            Set(ByVal Value As String)
                _opref5 = Value
            End Set
        End Property


        Public Property opRef6() As String
            Get
                Return _opref6
            End Get
            Set(ByVal Value As String)
                _opref6 = Value
            End Set
        End Property


        Public Property opRef7() As String
            Get
                Return _opref7
            End Get
            Set(ByVal Value As String)
                _opref7 = Value
            End Set
        End Property


        Public Property opRef8() As String
            Get
                Return _opref8
            End Get
            Set(ByVal Value As String)
                _opref8 = Value
            End Set
        End Property


        Public Property opRef9() As String
            Get
                Return _opref9
            End Get
            Set(ByVal Value As String)
                _opref9 = Value
            End Set
        End Property


        Public Property opRef10() As String
            Get
                Return _opref10
            End Get
            Set(ByVal Value As String)
                _opref10 = Value
            End Set
        End Property


        ''' <summary>
        ''' Optional Integer parameters default to Nothing, which for Integer is 0, so an omitted
        ''' slot type arrives as 0. The integers go into eTypeChoix fields without a range check, so
        ''' a value such as 9 is stored as is. References are copied whatever they hold, including
        ''' Nothing, and no operator is set here, so every opRef starts as Nothing.
        ''' </summary>
        Sub New(ByVal uncode As String, ByVal libe As String, ByVal t1 As Integer, ByVal r1 As String, ByVal typeval As Integer,
            Optional ByVal t2 As Integer = Nothing, Optional ByVal r2 As String = Nothing, Optional ByVal t3 As Integer = Nothing, Optional ByVal r3 As String = Nothing,
            Optional ByVal t4 As Integer = Nothing, Optional ByVal r4 As String = Nothing, Optional ByVal t5 As Integer = Nothing, Optional ByVal r5 As String = Nothing,
            Optional ByVal t6 As Integer = Nothing, Optional ByVal r6 As String = Nothing, Optional ByVal t7 As Integer = Nothing, Optional ByVal r7 As String = Nothing,
            Optional ByVal t8 As Integer = Nothing, Optional ByVal r8 As String = Nothing, Optional ByVal t9 As Integer = Nothing, Optional ByVal r9 As String = Nothing,
            Optional ByVal t10 As Integer = Nothing, Optional ByVal r10 As String = Nothing)


            _Code = uncode
            _Libelle = libe

            _ref1 = r1
            _ref2 = r2
            _ref3 = r3
            _ref4 = r4
            _ref5 = r5
            _ref6 = r6
            _ref7 = r7
            _ref8 = r8
            _ref9 = r9
            _ref10 = r10


            ' Each test compares an Integer with Nothing, that is with 0. A 0 argument skips the
            ' assignment and the field keeps its default of 0.
            If typeval <> Nothing Then
                _typeValeur = typeval
            End If
            If t1 <> Nothing Then
                _typeref1 = t1
            End If
            If t2 <> Nothing Then
                _typeref2 = t2
            End If
            If t3 <> Nothing Then
                _typeref3 = t3
            End If
            If t4 <> Nothing Then
                _typeref4 = t4
            End If
            If t5 <> Nothing Then
                _typeref5 = t5
            End If
            If t6 <> Nothing Then
                _typeref6 = t6
            End If
            If t7 <> Nothing Then
                _typeref7 = t7
            End If
            If t8 <> Nothing Then
                _typeref8 = t8
            End If
            If t9 <> Nothing Then
                _typeref9 = t9
            End If
            If t10 <> Nothing Then
                _typeref10 = t10
            End If
        End Sub
		''' <summary>
		''' Chains to the full constructor with every required argument Nothing: Code and Libelle
		''' become Nothing, and typeValeur and typeref1 stay 0. Listerecherche starts each row from
		''' this state, so a NULL column keeps these defaults.
		''' </summary>
		Sub New()
            Me.New(Nothing, Nothing, Nothing, Nothing, Nothing)
		End Sub

        '*******************************************************************************************************
        'Procédure		: Listerecherche
        'Description	    :	
        'Déclaration      : Public Shared Function Listerecherche() As ArrayList
        'Parametres	    : 
        'Retour           :  
        'Date			  :	11/01/16
        '*******************************************************************************************************
        Public Shared Function Listerecherche(Optional ByVal codeRech As String = Nothing) As ArrayList

            ' Builds one RechercheEntete per row returned by SelectRecherche, optionally for a
            ' single code. On error SelectRecherche returns a DataSet with no tables, so the table
            ' lookup gives Nothing and reading its Rows throws. That exception, like any other, is
            ' logged and becomes an empty ArrayList, so callers cannot tell an error from an empty
            ' result.
            Dim objgestionBD As GestionBD = VariablesConstantesOnyx.ObjGestionBD
            Dim lstRecherche As New ArrayList
            Try
                Dim dtrecherche As DataSet = RechercheEntete.SelectRecherche(codeRech)
                Dim objrecherche As RechercheEntete
                '----------------------------------------------------------------------
                'Alimentation des objets recherche 
                '-------------------------------------------------------------------
                For i = 0 To dtrecherche.Tables("RechercheEntete").Rows.Count - 1

                    ' The loop bound looks the table up by the name RechercheEntete, while rows
                    ' are read through Tables(0). SelectRecherche stores a single table named
                    ' rechercheentete, and a by-name lookup in a DataSet falls back to a
                    ' case-insensitive match, so both refer to the same table.
                    objrecherche = New RechercheEntete
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_Code")) Then
                        objrecherche.Code = dtrecherche.Tables(0).Rows(i).Item("RE_Code").ToString
                    End If
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_Libelle")) Then
                        objrecherche.Libelle = dtrecherche.Tables(0).Rows(i).Item("RE_Libelle").ToString
                    End If


                    ' The raw row value is assigned straight to the enum property. A NULL column
                    ' is skipped and leaves the type at 0, meaning an empty slot.
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_typeref1")) Then
                        objrecherche.typeref1 = dtrecherche.Tables(0).Rows(i).Item("RE_typeref1")
                    End If
                    ' The stored text carries its operator as a prefix. For example, "<=50" gives
                    ' ref1 "50" and opRef1 "<=", and text with no prefix gives opRef1 "=". When
                    ' RE_ref1 is NULL, the call is skipped and opRef1 stays Nothing rather than
                    ' "=".
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_ref1")) Then
                        DecryptReference(dtrecherche.Tables(0).Rows(i).Item("RE_ref1").ToString(), objrecherche.ref1, objrecherche.opRef1)
                    End If

                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_typeref2")) Then
                        objrecherche.typeref2 = dtrecherche.Tables(0).Rows(i).Item("RE_typeref2")
                    End If
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_ref2")) Then
                        DecryptReference(dtrecherche.Tables(0).Rows(i).Item("RE_ref2").ToString(), objrecherche.ref2, objrecherche.opRef2)
                    End If

                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_typeref3")) Then
                        objrecherche.typeref3 = dtrecherche.Tables(0).Rows(i).Item("RE_typeref3")
                    End If
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_ref3")) Then
                        DecryptReference(dtrecherche.Tables(0).Rows(i).Item("RE_ref3").ToString(), objrecherche.ref3, objrecherche.opRef3)
                    End If


                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_typeref4")) Then
                        objrecherche.typeref4 = dtrecherche.Tables(0).Rows(i).Item("RE_typeref4")
                    End If
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_ref4")) Then
                        DecryptReference(dtrecherche.Tables(0).Rows(i).Item("RE_ref4").ToString(), objrecherche.ref4, objrecherche.opRef4)
                    End If

                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_typeref5")) Then
                        objrecherche.typeref5 = dtrecherche.Tables(0).Rows(i).Item("RE_typeref5")
                    End If
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_ref5")) Then
                        DecryptReference(dtrecherche.Tables(0).Rows(i).Item("RE_ref5").ToString(), objrecherche.ref5, objrecherche.opRef5)

                    End If

                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_typeref6")) Then
                        objrecherche.typeref6 = dtrecherche.Tables(0).Rows(i).Item("RE_typeref6")
                    End If
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_ref6")) Then
                        DecryptReference(dtrecherche.Tables(0).Rows(i).Item("RE_ref6").ToString(), objrecherche.ref6, objrecherche.opRef6)
                    End If


                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_typeref7")) Then
                        objrecherche.typeref7 = dtrecherche.Tables(0).Rows(i).Item("RE_typeref7")
                    End If
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_ref7")) Then
                        DecryptReference(dtrecherche.Tables(0).Rows(i).Item("RE_ref7").ToString(), objrecherche.ref7, objrecherche.opRef7)
                    End If

                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_typeref8")) Then
                        objrecherche.typeref8 = dtrecherche.Tables(0).Rows(i).Item("RE_typeref8")
                    End If
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_ref8")) Then
                        DecryptReference(dtrecherche.Tables(0).Rows(i).Item("RE_ref8").ToString(), objrecherche.ref8, objrecherche.opRef8)
                    End If

                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_typeref9")) Then
                        objrecherche.typeref9 = dtrecherche.Tables(0).Rows(i).Item("RE_typeref9")
                    End If
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_ref9")) Then
                        DecryptReference(dtrecherche.Tables(0).Rows(i).Item("RE_ref9").ToString(), objrecherche.ref9, objrecherche.opRef9)
                    End If


                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_typeref10")) Then
                        objrecherche.typeref10 = dtrecherche.Tables(0).Rows(i).Item("RE_typeref10")
                    End If
                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_ref10")) Then
                        DecryptReference(dtrecherche.Tables(0).Rows(i).Item("RE_ref10").ToString(), objrecherche.ref10, objrecherche.opRef10)
                    End If


                    If Not IsDBNull(dtrecherche.Tables(0).Rows(i).Item("RE_typeValeur")) Then
                        objrecherche.typeValeur = CType(dtrecherche.Tables(0).Rows(i).Item("RE_typeValeur"), eTypeChoix)
                    End If

                    ' Objects are added in the order the rows arrive; SelectRecherche adds no
                    ' ORDER BY.
                    lstRecherche.Add(objrecherche)
                Next i
                Return lstRecherche
            Catch ex As Exception
                LoggingManager.LogException(ex, "RechercheEntete.Listerecherche", LoggingManager.eTypeLogApplication.Log_Seul)
                Return New ArrayList()
            End Try
        End Function
        '*******************************************************************************************************
        'Procédure		: SelectRecherche
        'Description	    :	
        'Déclaration      : Sub Selectrecherche()
        'Parametres	    : 
        'Retour           :  
        'Date			  :	11/01/16
        '*******************************************************************************************************
        Public Shared Function SelectRecherche(Optional ByVal coderech As String = Nothing, Optional ByVal recherchevaltexte As String = Nothing, Optional ByVal recherchevaltexteexact As String = Nothing) As DataSet
            ' Builds one SELECT over RechercheEntete that always leaves out the row with code '0'.
            ' Each non-empty argument adds an AND filter; Nothing or "" adds none. For example,
            ' coderech "5" adds AND RE_code = followed by DoubleLesQuotes("5").
            Dim Objgestionbd As GestionBD
            Dim SelectString As String = String.Empty
            ' ----
            Dim dtRecherche As DataSet = Nothing
            ' ----
            Objgestionbd = VariablesConstantesOnyx.ObjGestionBD
            ' ----
            SelectString = SelectString & "SELECT * FROM RechercheEntete "
            SelectString = SelectString & " WHERE RE_code <> '0'"


            If Not String.IsNullOrEmpty(coderech) Then
                SelectString &= " AND RE_code = " & Communs.DoubleLesQuotes(coderech)
            End If


            ' The text is wrapped in % on both sides before DoubleLesQuotes, which makes a
            ' contains match on the label. The exact variant below gets no wildcards, so it
            ' matches the whole label unless the caller puts wildcards in it.
            If Not String.IsNullOrEmpty(recherchevaltexte) Then
                SelectString &= " and RE_Libelle like " & Communs.DoubleLesQuotes("%" & recherchevaltexte & "%")
            End If

            If Not String.IsNullOrEmpty(recherchevaltexteexact) Then
                SelectString &= "and RE_libelle like " & Communs.DoubleLesQuotes(recherchevaltexteexact)
            End If
            ' The rows are read into a table named rechercheentete.
            Try
                ' When ExecuteSelect reports success it has filled dtRecherche by reference. On
                ' failure or exception the caller gets a new DataSet with no tables, never
                ' Nothing.
                If (Objgestionbd.ExecuteSelect(SelectString, dtRecherche, "rechercheentete", "", 30)) Then
                    dtRecherche.DataSetName = "Rechercheentete"
                    Return dtRecherche
                Else
                    Return New DataSet
                End If
            Catch ex As Exception
                LoggingManager.LogException(ex, "Rechercheentete.Selectrecherche : " & SelectString, LoggingManager.eTypeLogApplication.Log_Seul)
                Return New DataSet
            End Try
        End Function

        ''' <summary>
        ''' Maps a type to a fixed position: Donnee 0, Rubrique 1, Question 2, Valeur 3. Recherche,
        ''' valeurListe and 0 match no Case. A VB function that ends without Return gives the
        ''' default Integer 0, so they map to the same position as Donnee.
        ''' </summary>
        Public Shared Function selectindextype(ByVal choix As eTypeChoix) As Integer
            Select Case choix

                Case eTypeChoix.Donnee
                    Return 0

                Case eTypeChoix.Question
                    Return 2
                Case eTypeChoix.Rubrique
                    Return 1
                Case eTypeChoix.Valeur
                    Return 3
            End Select
        End Function
        ''' <summary>
        ''' Maps an operator to a position: "=" 0, "&lt;" 1, "&lt;=" 2, "&gt;" 3, "&gt;=" 4,
        ''' "&lt;&gt;" 5. Any other text, including Nothing or " &gt;" with a space, returns the
        ''' default 0, the same as "=". This matches DecryptReference, which also treats a missing
        ''' operator as "=".
        ''' </summary>
        Public Shared Function selectindextypeoperande(ByVal choix As String) As Integer
            Select Case choix

                Case ">"
                    Return 3
                Case "<"
                    Return 1
                Case "="
                    Return 0
                Case "<="
                    Return 2
                Case ">="
                    Return 4
                Case "<>"
                    Return 5

            End Select
        End Function

        '*******************************************************************************************************
        'Procédure		: InsertRechercheEntete
        'Description	    :	
        'Déclaration      : Public Function InsertRechercheEntete() As Integer
        'Parametres	    : 
        'Retour           : code 
        'Date			  :	11/03/14
        '*******************************************************************************************************
        Public Function InsertRechercheEntete() As Integer

            ' Takes a fresh code first and stores it in _Code, so the object keeps the new code
            ' even if the INSERT then fails. Column names and values are appended in the same
            ' fixed order, so adding or moving a column means editing both lists together. Returns
            ' what ExecuteRequete returns, or -1 when no code could be found or anything throws.
            Dim ReqINSERT As String = String.Empty
            Try

                _Code = RenvoiProchainCode()
                ' RenvoiProchainCode reports every failure as "-1". Throwing here jumps to the
                ' Catch, which logs the request as built so far (still empty at this point) and
                ' returns -1.
                If _Code = "-1" Then
                    Throw New Exception("Problème Code à -1")
                End If
                ' --
                ReqINSERT = "INSERT Into RechercheEntete ( "
                ReqINSERT = ReqINSERT + " Re_code, "
                ReqINSERT = ReqINSERT + " RE_libelle, "
                ReqINSERT = ReqINSERT + " RE_typeref1, "
                ReqINSERT = ReqINSERT + " RE_ref1, "
                ReqINSERT = ReqINSERT + " RE_typeref2, "
                ReqINSERT = ReqINSERT + " RE_ref2, "
                ReqINSERT = ReqINSERT + " RE_typeref3, "
                ReqINSERT = ReqINSERT + " RE_ref3, "
                ReqINSERT = ReqINSERT + " RE_typeref4, "
                ReqINSERT = ReqINSERT + " RE_ref4, "
                ReqINSERT = ReqINSERT + " RE_typeref5, "
                ReqINSERT = ReqINSERT + " RE_ref5, "
                ReqINSERT = ReqINSERT + " RE_typeref6, "
                ReqINSERT = ReqINSERT + " RE_ref6, "
                ReqINSERT = ReqINSERT + " RE_typeref7, "
                ReqINSERT = ReqINSERT + " RE_ref7, "
                ReqINSERT = ReqINSERT + " RE_typeref8, "
                ReqINSERT = ReqINSERT + " RE_ref8, "
                ReqINSERT = ReqINSERT + " RE_typeref9, "
                ReqINSERT = ReqINSERT + " RE_ref9, "
                ReqINSERT = ReqINSERT + " RE_typeref10, "
                ReqINSERT = ReqINSERT + " RE_ref10, "
                ReqINSERT = ReqINSERT + " RE_typevaleur "
                ReqINSERT = ReqINSERT + "  ) values ("
                ' --
                ReqINSERT = ReqINSERT + Communs.DoubleLesQuotes(_Code)
                ReqINSERT &= "," & Communs.DoubleLesQuotes(_Libelle)
                ' Comparing the enum with Nothing compares it with 0, so an unset type becomes
                ' NULL. A set type is concatenated as its number; for example, Rubrique adds ",2".
                If _typeref1 <> Nothing Then
                    ReqINSERT &= "," & _typeref1
                Else
                    ReqINSERT &= ",NULL"
                End If


                ' Any operator meant to survive must already be the prefix of _ref1. opRef1 is not
                ' written, and Listerecherche recovers the operator only from this column.
                If Not String.IsNullOrEmpty(_ref1) Then
                    ReqINSERT &= "," & Communs.DoubleLesQuotes(_ref1)
                Else
                    ReqINSERT &= ",NULL"
                End If

                If _typeref2 <> Nothing Then
                    ReqINSERT &= "," & _typeref2
                Else
                    ReqINSERT &= ",NULL"
                End If


                If Not String.IsNullOrEmpty(_ref2) Then
                    ReqINSERT &= "," & Communs.DoubleLesQuotes(_ref2)
                Else
                    ReqINSERT &= ",NULL"
                End If


                If _typeref3 <> Nothing Then
                    ReqINSERT &= "," & _typeref3
                Else
                    ReqINSERT &= ",NULL"
                End If

                If Not String.IsNullOrEmpty(_ref3) Then
                    ReqINSERT &= "," & Communs.DoubleLesQuotes(_ref3)
                Else
                    ReqINSERT &= ",NULL"
                End If
                If _typeref4 <> Nothing Then
                    ReqINSERT &= "," & _typeref4
                Else
                    ReqINSERT &= ",NULL"
                End If

                If Not String.IsNullOrEmpty(_ref4) Then
                    ReqINSERT &= "," & Communs.DoubleLesQuotes(_ref4)
                Else
                    ReqINSERT &= ",NULL"
                End If
                If _typeref5 <> Nothing Then
                    ReqINSERT &= "," & _typeref5
                Else
                    ReqINSERT &= ",NULL"
                End If

                If Not String.IsNullOrEmpty(_ref5) Then
                    ReqINSERT &= "," & Communs.DoubleLesQuotes(_ref5)
                Else
                    ReqINSERT &= ",NULL"
                End If
                If _typeref6 <> Nothing Then
                    ReqINSERT &= "," & _typeref6
                Else
                    ReqINSERT &= ",NULL"
                End If
                If Not String.IsNullOrEmpty(_ref6) Then
                    ReqINSERT &= "," & Communs.DoubleLesQuotes(_ref6)
                Else
                    ReqINSERT &= ",NULL"
                End If
                If _typeref7 <> Nothing Then
                    ReqINSERT &= "," & _typeref7
                Else
                    ReqINSERT &= ",NULL"
                End If
                If Not String.IsNullOrEmpty(_ref7) Then
                    ReqINSERT &= "," & Communs.DoubleLesQuotes(_ref7)
                Else
                    ReqINSERT &= ",NULL"
                End If
                If _typeref8 <> Nothing Then
                    ReqINSERT &= "," & _typeref8
                Else
                    ReqINSERT &= ",NULL"
                End If
                If Not String.IsNullOrEmpty(_ref8) Then
                    ReqINSERT &= "," & Communs.DoubleLesQuotes(_ref8)
                Else
                    ReqINSERT &= ",NULL"
                End If
                If _typeref9 <> Nothing Then
                    ReqINSERT &= "," & _typeref9
                Else
                    ReqINSERT &= ",NULL"
                End If
                If Not String.IsNullOrEmpty(_ref9) Then
                    ReqINSERT &= "," & Communs.DoubleLesQuotes(_ref9)
                Else
                    ReqINSERT &= ",NULL"
                End If
                If _typeref10 <> Nothing Then
                    ReqINSERT &= "," & _typeref10
                Else
                    ReqINSERT &= ",NULL"
                End If

                If Not String.IsNullOrEmpty(_ref10) Then
                    ReqINSERT &= "," & Communs.DoubleLesQuotes(_ref10)
                Else
                    ReqINSERT &= ",NULL"
                End If

                ' There is no NULL branch here, so an unset value type is written as 0.
                ReqINSERT &= "," & _typeValeur
                ReqINSERT = ReqINSERT & ")"
                ' --
                Dim objgestionbd As GestionBD = VariablesConstantesOnyx.ObjGestionBD
                Return (objgestionbd.ExecuteRequete(ReqINSERT, "", 30, True))

            Catch ex As Exception
                LoggingManager.LogException(ex, "Rechercheentete.insertrecherche : " & ReqINSERT, LoggingManager.eTypeLogApplication.Log_Seul)
                Return -1
            End Try
            ' --
        End Function

        '*******************************************************************************************************
        'Procédure		: RenvoiProchainCode
        'Description	    :	 fonction qui retourne le prochain code à utiliser
        'Déclaration      : Private Function RenvoiProchainCode() As String
        'Parametres	    : 
        'Retour           : 
        'Date			  :	27/05/13
        '*******************************************************************************************************
        Private Function RenvoiProchainCode() As String
            ' Returns one more than the largest code, compared as integers. For codes "3", "12"
            ' and "7" it returns "13", whereas a text sort would have picked "7". Every failure
            ' returns "-1": a failed select, an empty table, a NULL or non-numeric top value, or
            ' any exception. So at least one existing row is needed to get a new code.
            Dim ReqSLECT As String = String.Empty
            ' --
            Dim dtproch As DataSet = Nothing

            Try
                ReqSLECT = "SELECT TOP 1 CAST(RE_Code AS int) AS Code FROM RechercheEntete ORDER BY CAST(RE_Code AS int) DESC"
                ' --
                Dim objgestionbd As GestionBD = VariablesConstantesOnyx.ObjGestionBD
                ' --
                If (objgestionbd.ExecuteSelect(ReqSLECT, dtproch, "RechercheEntete", "", 30)) Then
                    If (dtproch.Tables.Count > 0 AndAlso dtproch.Tables("RechercheEntete").Rows.Count > 0 AndAlso Not IsDBNull(dtproch.Tables("RechercheEntete").Rows(0)("Code")) AndAlso IsNumeric(dtproch.Tables("RechercheEntete").Rows(0)("Code"))) Then
                        Return CStr(CInt(dtproch.Tables("RechercheEntete").Rows(0)("Code")) + 1)
                    Else
                        Return "-1"
                    End If
                Else
                    Return "-1"
                End If
            Catch ex As Exception
                LoggingManager.LogException(ex, "Rechercheentete.renvoirprochaincode : " & ReqSLECT, LoggingManager.eTypeLogApplication.Log_Seul)
                Return "-1"
            End Try
        End Function

        ''' <summary>
        ''' Deletes in three guarded steps. First, estutilisee must report the header unused;
        ''' otherwise it shows its own error box. Second, Recherche.SupprimerValeurs must return 0
        ''' or more for this code. Only then is the header row deleted. The values go first, so if
        ''' the header delete then fails, the header stays but its values are already gone. True
        ''' needs exactly one deleted header row; every other path, including a logged exception,
        ''' ends at False.
        ''' </summary>
        Public Function deleterechercheEntete() As Boolean

            If Not estutilisee() Then
                If Recherche.SupprimerValeurs(Code) >= 0 Then

                    Dim Reqdelete As String = Nothing
                    Try
                        Reqdelete = "DELETE from RechercheEntete WHERE RE_code=" & Communs.DoubleLesQuotes(Code)

                        Dim objgestionbd As GestionBD = VariablesConstantesOnyx.ObjGestionBD
                        ' --
                        Return (objgestionbd.ExecuteRequete(Reqdelete, "", 30, True) = 1)
                    Catch ex As Exception
                        LoggingManager.LogException(ex, "RechercheEntete.deleteRechercheEntete : " & Reqdelete, LoggingManager.eTypeLogApplication.Log_Seul)
                    End Try
                Else
                    'message rubrique utilisé avec paramètres ajoutés.
                End If
            End If
            Return False
        End Function

        'verifie si la rechercheEntete est utlisée par une rubrique
        Public Function estutilisee() As Boolean
            ' Runs two DonneesRubriques.SelectRubrique queries, passing Code in two different
            ' argument positions and swapping the DonneesRubriques.eTypeChoix pair
            ' Recherche/Rubrique between them. That enum is separate from this class's own
            ' eTypeChoix. A row from either query counts as a use. Comparing Count with Nothing
            ' compares it with 0, and AndAlso stops Tables(0) from being read when the DataSet has
            ' no table.
            Dim resReq As DataSet = DonneesRubriques.SelectRubrique(Nothing, Nothing, Nothing, -1, Nothing, Nothing, Nothing, Nothing, Code, 0, DonneesRubriques.eTypeChoix.Recherche, DonneesRubriques.eTypeChoix.Rubrique, Nothing, False, -1, Date.MinValue, False, Nothing)
            If resReq.Tables.Count <> Nothing AndAlso resReq.Tables(0).Rows.Count <> Nothing Then
                ' The message box is shown here, before returning True, so callers such as
                ' deleterechercheEntete show nothing more.
                Communs.MessageBoxONYX("Suppression impossible, la rubrique est utilisée au moins une fois dans un calcul", "ERREUR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return True

            Else
                ' This second query runs only when the first found no row.
                resReq = DonneesRubriques.SelectRubrique(Nothing, Nothing, Nothing, -1, Nothing, Nothing, Nothing, Nothing, 0, Code, DonneesRubriques.eTypeChoix.Rubrique, DonneesRubriques.eTypeChoix.Recherche, Nothing, False, -1, Date.MinValue, False, Nothing)
                If resReq.Tables.Count <> Nothing AndAlso resReq.Tables(0).Rows.Count <> Nothing Then
                    Communs.MessageBoxONYX("Suppression impossible, la rubrique est utilisée au moins une fois dans un calcul", "ERREUR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns True as soon as Recherche.listeValeurs for this Code yields at least one row,
        ''' and False when it yields none.
        ''' </summary>
        Public Function estvide() As Boolean
            If Recherche.listeValeurs(Code, Nothing, Nothing).Rows.Count > 0 Then
                Return True
            End If
            Return False

        End Function
        '------------------------------------------------------------------------------
        'Mise à jour d'une rechercheEntete sans tenir compte des valeurs
        Public Function UpdaterechercheEntete(essaiVieux As RechercheEntete) As Boolean
            ' essaiVieux is the header as it was before editing. A slot is written only when its
            ' type or text differs from that copy, and the row is found by essaiVieux.Code, not
            ' _Code. String tests follow Option Compare Text, so a reference changed only in
            ' letter case, such as "abc" to "ABC", counts as unchanged and is not written.
            Dim ReqUPDATE As String = String.Empty
            Dim UpdateRechercheValeurOK As Boolean = True ' false si l'update de RechercheValeur est à false
            ' --
            Try
                '-------------------------------------------
                'faire requete update avec toutes les valeurs 
                '---------------------------------------------
                ReqUPDATE = "UPDATE RechercheEntete"
                ' RE_libelle always comes first in the SET list, which is why every later item
                ' begins with a comma. If only slot 2 and typeValeur changed, the list reads
                ' RE_libelle, Re_typeref2, Re_ref2, Re_typevaleur.
                ReqUPDATE = ReqUPDATE & " SET"
                ReqUPDATE &= " RE_libelle = " & Communs.DoubleLesQuotes(_Libelle)
                '---------------------------------------------
                ' ajout de toutes les valeur de recherche dans la requete update 
                '--------------------------------------------
                If _typeref1 <> essaiVieux.typeref1 OrElse _ref1 <> essaiVieux.ref1 Then
                    ' The type is written as numeric text through DoubleLesQuotes, because CStr of
                    ' an enum gives its number, for example "3" for Valeur. The insert instead
                    ' appends the bare number.
                    ReqUPDATE &= ", Re_typeref1 = " & Communs.DoubleLesQuotes(CStr(_typeref1)) & ","
                    ReqUPDATE &= "Re_ref1 =" & Communs.DoubleLesQuotes(_ref1)


                End If
                If _typeref2 <> essaiVieux.typeref2 OrElse _ref2 <> essaiVieux.ref2 Then
                    ReqUPDATE &= ",Re_typeref2 = " & Communs.DoubleLesQuotes(CStr(_typeref2)) & ","
                    ReqUPDATE &= "Re_ref2 =" & Communs.DoubleLesQuotes(_ref2)

                End If
                If _typeref3 <> essaiVieux.typeref3 OrElse _ref3 <> essaiVieux.ref3 Then
                    ReqUPDATE &= ", Re_typeref3 = " & Communs.DoubleLesQuotes(CStr(_typeref3)) & ","
                    ReqUPDATE &= "Re_ref3 =" & Communs.DoubleLesQuotes(_ref3)


                End If
                If _typeref4 <> essaiVieux.typeref4 OrElse _ref4 <> essaiVieux.ref4 Then

                    ReqUPDATE &= " ,Re_typeref4 = " & Communs.DoubleLesQuotes(CStr(_typeref4)) & ","
                    ReqUPDATE &= "Re_ref4 =" & Communs.DoubleLesQuotes(_ref4)


                End If
                If _typeref5 <> essaiVieux.typeref5 OrElse _ref5 <> essaiVieux.ref5 Then

                    ReqUPDATE &= " , Re_typeref5 = " & Communs.DoubleLesQuotes(CStr(_typeref5)) & ","
                    ReqUPDATE &= "Re_ref5 =" & Communs.DoubleLesQuotes(_ref5)


                End If
                If _typeref6 <> essaiVieux.typeref6 OrElse _ref6 <> essaiVieux.ref6 Then

                    ReqUPDATE &= " , Re_typeref6 = " & Communs.DoubleLesQuotes(CStr(_typeref6)) & ","
                    ReqUPDATE &= "Re_ref6 =" & Communs.DoubleLesQuotes(_ref6)


                End If
                If _typeref7 <> essaiVieux.typeref7 OrElse _ref7 <> essaiVieux.ref7 Then

                    ReqUPDATE &= " , Re_typeref7 = " & Communs.DoubleLesQuotes(CStr(_typeref7)) & ","
                    ReqUPDATE &= "Re_ref7 =" & Communs.DoubleLesQuotes(_ref7)


                End If
                If _typeref8 <> essaiVieux.typeref8 OrElse _ref8 <> essaiVieux.ref8 Then

                    ReqUPDATE &= " , Re_typeref8 = " & Communs.DoubleLesQuotes(CStr(_typeref8)) & ","
                    ReqUPDATE &= "Re_ref8 =" & Communs.DoubleLesQuotes(_ref8)

                End If
                If _typeref9 <> essaiVieux.typeref9 OrElse _ref9 <> essaiVieux.ref9 Then

                    ReqUPDATE &= " , Re_typeref9 = " & Communs.DoubleLesQuotes(CStr(_typeref9)) & ","
                    ReqUPDATE &= "Re_ref9 =" & Communs.DoubleLesQuotes(_ref9)


                End If
                If _typeref10 <> essaiVieux.typeref10 OrElse _ref10 <> essaiVieux.ref10 Then

                    ' Only slot 10 is guarded. Changing it first asks the user, then blanks column
                    ' Rv_valeur10 of the RechercheValeurs rows for the old code. If the user
                    ' declines, or the blanking request fails, the flag turns False and the whole
                    ' UPDATE is skipped, including the label and the other slots.
                    If UpdateColonneRechercheValeurs(essaiVieux.Code, CStr(10)) Then ' si la verif est Ok
                        ReqUPDATE &= " , Re_typeref10 = " & Communs.DoubleLesQuotes(CStr(_typeref10)) & ","
                        ReqUPDATE &= "Re_ref10 =" & Communs.DoubleLesQuotes(_ref10)
                    Else
                        UpdateRechercheValeurOK = False
                    End If


                End If

                ' A new value type is written with no prompt and without clearing any stored
                ' values.
                If _typeValeur <> essaiVieux.typeValeur Then ' mise à jout du type de valeur 
                    ReqUPDATE &= " , Re_typevaleur = " & Communs.DoubleLesQuotes(CStr(_typeValeur))
                End If

                ReqUPDATE &= " where re_code = " & Communs.DoubleLesQuotes(essaiVieux.Code)


                ' True here means only that no guard failed and nothing threw; the count
                ' ExecuteRequete returns is not used for the result.
                If UpdateRechercheValeurOK Then
                    Dim objgestionbd As GestionBD = VariablesConstantesOnyx.ObjGestionBD
                    objgestionbd.ExecuteRequete(ReqUPDATE, "", 30, True)
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                LoggingManager.LogException(ex, "Rechercheentete.UpdateRechercheEntete : " & ReqUPDATE, LoggingManager.eTypeLogApplication.Log_Seul)
                Return False
            End Try


        End Function


        ''' <summary>
        ''' Asks the user, then blanks one value column of RechercheValeurs for every row with this
        ''' code. The column name is Rv_valeur followed by val, so "10" targets Rv_valeur10 and the
        ''' default "" targets Rv_valeur. True needs both a Yes answer and a request that did not
        ''' fail, so a header with no RechercheValeurs rows still gets True after Yes.
        ''' </summary>
        Public Shared Function UpdateColonneRechercheValeurs(code As String, Optional val As String = "") As Boolean
            Try
                If Communs.MessageBoxONYX("ATTENTION vouz allez perdre les valeurs inscrites pours cette colonne si vous continuez. Voulez vous continuer", "", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then

                    Dim rqtVid As String = "update RechercheValeurs set Rv_valeur" & val
                    rqtVid &= "= '' "
                    rqtVid &= "where RV_code = " & Communs.DoubleLesQuotes(code)

                    Dim objgestionbd As GestionBD = VariablesConstantesOnyx.ObjGestionBD
                    If objgestionbd.ExecuteRequete(rqtVid, "", 30, True) >= 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception ' au cas ou le numero de la colonne excéderai les numéros gérés par l'appli 

                ' Unlike the other methods of the class, this Catch logs nothing; the failure
                ' shows only as False.
                Return False
            End Try


        End Function

        ''' <summary>
        ''' Splits a stored reference into its leading operator and the rest. Two-character
        ''' operators are tested first because "&gt;=" also starts with "&gt;"; in the other order,
        ''' "&gt;=10" would give operator "&gt;" and text "=10". With no known prefix, the whole
        ''' text is kept and the operator defaults to "=", so "ABC" gives "ABC" and "=", and ""
        ''' takes the same branch.
        ''' </summary>
        Public Shared Sub DecryptReference(ref As String, ByRef newref As String, ByRef operateur As String)
            Dim morceau As String
            If ref.StartsWith(">=") OrElse ref.StartsWith("<=") OrElse ref.StartsWith("<>") Then
                morceau = ref.Substring(2)
                newref = morceau
                morceau = ref.Substring(0, 2)
                operateur = morceau
            ElseIf ref.StartsWith(">") OrElse ref.StartsWith("<") OrElse ref.StartsWith("=") Then
                morceau = ref.Substring(1)
                newref = morceau
                morceau = ref.Substring(0, 1)
                operateur = morceau
            Else
                newref = ref
                operateur = "="
            End If
        End Sub

    End Class

End Namespace
