Option Compare Text

Imports System.IO
Imports System.IO.Compression
Imports System.DirectoryServices

Imports ZendaTro.Welvovo.Core


Partial Public Class DorvoTor
#Region "Méthodes Publiques"


    ''' <summary>
    ''' Brings the client database up to the latest schema by running every numbered step newer than
    ''' the stored version, in ascending order. Each step is an If block that sends its SQL through
    ''' ObjGestionBDClient.ExecuteRequete and then calls MiseAJourVersionBase with that step's
    ''' number. Returns True once every applicable block has run, and False if any uncaught
    ''' exception stops the sequence. Some blocks also change shared state outside the database:
    ''' ObjParametresClient, ObjFichierConfig, PathUserData, PathApplicationData and files on disk.
    ''' </summary>
    Public Shared Function MiseAJourBaseClient() As Boolean
        ' A single outer Try covers every block. An exception from any statement skips the rest of
        ' its block, including that block's MiseAJourVersionBase call, and skips all later blocks.
        ' The MiseAJourVersionBase calls of blocks that already finished have been made by then,
        ' so their steps stay recorded.
        Try


            Dim strRequete As String
            ' The version is read once, before any step runs. Every later test compares against
            ' this starting value, not against the numbers that MiseAJourVersionBase passes along
            ' the way. A base that starts at "1.8" therefore enters every block in this method,
            ' one after another, in a single call.
            Dim strVersionActuelleBase As String = RetourneNumeroVersionBase()

            ' Versions are compared as strings, not as numbers, and Option Compare Text makes the
            ' comparison text-based and case-insensitive. It proceeds character by character, so
            ' "1.8" < "1.9" is True because '8' sorts before '9'. A base already at "1.9" skips
            ' this block because the strings are equal. The blocks are written in ascending order
            ' so that a newer step always runs after the steps it builds on.
            If strVersionActuelleBase < "1.9" Then
                strRequete = "ALTER TABLE parametresClient ADD pc_cheminReseau VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' Records the step just completed. A later test in this same call still uses the
                ' starting value read into strVersionActuelleBase, so this call does not affect
                ' which blocks run now.
                MiseAJourVersionBase("1.9")
            End If

            ' Adds the licence, login and reminder columns to the parameters table one statement
            ' at a time. Every column is NULL-able, so existing rows accept the new columns
            ' without needing a value.
            If strVersionActuelleBase < "2.0" Then
                strRequete = "ALTER TABLE parametresClient ADD pc_codeClient VARCHAR(20) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_nom VARCHAR(50) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_mdp VARCHAR(20) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_type INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_nbUtilisateurs INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_dateExpirationLicence DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_numLicenceActuelle VARCHAR(100) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_dateDerniereConnectionOK DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_dateDernierRappel DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_ValiditeMAJ INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_dureeRappel INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_licences VARCHAR(100) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("2.0")
            End If

            If strVersionActuelleBase < "2.1" Then
                ' The 2.1 step adds the install-type and URL columns to the parameters table, and
                ' a per-user licence column to Utilisateurs.
                strRequete = "ALTER TABLE ParametresClient ADD pc_typeInstall INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_urlWeb VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_licences VARCHAR(100) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("2.1")
            End If

            If strVersionActuelleBase < "2.2" Then
                ' The 2.2 step adds an active flag and a free-text comments column. TEXT is used
                ' here rather than VARCHAR, unlike the other text columns added so far.
                strRequete = "ALTER TABLE ParametresClient ADD pc_actif BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_commentaires TEXT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("2.2")
            End If

            If strVersionActuelleBase < "2.3" Then
                ' The 2.3 step adds primary keys to tables that did not have one. Each ADD
                ' CONSTRAINT fails if the key columns already hold duplicate values or NULLs,
                ' which ends the method through the outer Catch before 2.3 is recorded.
                strRequete = "ALTER TABLE Clients ADD CONSTRAINT PK_Clients PRIMARY KEY (cl_code)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD CONSTRAINT PK_ParametresClient PRIMARY KEY (pc_code)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresEdition ADD CONSTRAINT PK_ParametresEdition PRIMARY KEY (pe_code)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresXpeo ADD CONSTRAINT PK_ParametresXpeo PRIMARY KEY (px_code)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' PointsCdV is keyed on four columns together. A row is unique only by its study
                ' number, client code, curve number and point number combined.
                strRequete = "ALTER TABLE PointsCdV ADD CONSTRAINT PK_PointsCdV PRIMARY KEY (pt_numeroEtude,pt_codeClient,pt_numCourbe,pt_numPoint)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD CONSTRAINT PK_Utilisateurs PRIMARY KEY (ut_login)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE EtudeScenarii ADD CONSTRAINT PK_EtudeScenarii PRIMARY KEY (es_codeScenario, es_codeClient, es_numeroEtude)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Reponses ADD CONSTRAINT PK_Reponses PRIMARY KEY (rp_codeQuestion, rp_codeClient, rp_numeroEtude)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' Etudes must receive its composite key (et_codeClient, et_numero) before the
                ' three foreign keys below. A foreign key can only reference columns that form a
                ' primary key or a unique constraint.
                strRequete = "ALTER TABLE Etudes ADD CONSTRAINT PK_Etudes PRIMARY KEY (et_codeClient, et_numero)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Actions ADD CONSTRAINT PK_Actions PRIMARY KEY (ac_codeScenario, ac_codeClient, ac_numeroEtude,ac_codeFiche,ac_typeFiche,ac_codeScenarioPere,ac_codeScenarioOrigine)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' Actions, EtudeScenarii and Reponses each link to Etudes on the client code plus
                ' the study number, listed in the same order as the Etudes key. After this point,
                ' a row in these tables cannot name a study that does not exist in Etudes.
                strRequete = "ALTER TABLE Actions ADD CONSTRAINT FK_Etudes_Actions FOREIGN KEY (ac_codeClient,ac_numeroEtude) REFERENCES Etudes(et_codeClient,et_numero)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE EtudeScenarii ADD CONSTRAINT FK_Etudes_EtudeScenarii FOREIGN KEY (es_codeClient,es_numeroEtude) REFERENCES Etudes(et_codeClient,et_numero)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Reponses ADD CONSTRAINT FK_Reponses_Etudes FOREIGN KEY (rp_codeClient,rp_numeroEtude) REFERENCES Etudes(et_codeClient,et_numero)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("2.3")
            End If

            If strVersionActuelleBase < "2.4" Then
                strRequete = "ALTER TABLE Actions ADD ac_planifiable BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("2.4")
            End If

            If strVersionActuelleBase < "2.5" Then
                strRequete = "ALTER TABLE ParametresClient ADD pc_versionWelvovo VARCHAR(150) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("2.5")
            End If

            If strVersionActuelleBase < "2.6" Then
                strRequete = "ALTER TABLE ParametresClient ADD pc_premiereInstallation BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("2.6")
            End If

            If strVersionActuelleBase < "2.7" Then
                ' The 2.7 step drops pc_versionWelvovo, the column added in 2.5, for every
                ' database type.
                strRequete = "ALTER TABLE ParametresClient DROP pc_versionWelvovo"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ' The two parameter tables are dropped only when the database type is ACCESS. For
                ' any other type they are left in place, including the primary keys that 2.3 gave
                ' them.
                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "DROP TABLE parametresXpeo"
                    ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                    strRequete = "DROP TABLE parametresEdition"
                    ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                End If

                MiseAJourVersionBase("2.7")
            End If

            If strVersionActuelleBase < "2.8" Then
                ' The 2.8 step adds the internet-type column and then sets it to 0 on every
                ' existing row, so existing rows hold 0 instead of NULL. The UPDATE has no WHERE
                ' clause, so it applies to all rows of ParametresClient.
                strRequete = "ALTER TABLE ParametresClient ADD pc_typeInternet INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE ParametresClient SET pc_typeInternet = 0"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("2.8")
            End If

            If strVersionActuelleBase < "2.9" Then
                ' pc_typeInstallDordabex starts here as a BIT. The 3.5 step widens it to INT and
                ' refills it from pc_typeInstall.
                strRequete = "ALTER TABLE ParametresClient ADD pc_typeInstallDordabex BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_cheminDordabex VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_majLocales BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("2.9")
            End If

            If strVersionActuelleBase < "3.0" Then
                ' Only the 3.0 step wraps its statement in its own Try. A failure of this ALTER is
                ' logged and does not reach the outer Catch.
                Try
                    strRequete = "ALTER TABLE ParametresClient ADD pc_licencesw VARCHAR(100) NULL"
                    ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                Catch ex As Exception
                    LoggingManager.LogException(ex, "DorvoTor.MiseAJourBaseClient : ExecuteRequete('ALTER TABLE ParametresClient ADD pc_licencesw VARCHAR(100) NULL')", LoggingManager.eTypeLogApplication.Log_Seul)
                End Try
                ' Reached whether or not the ALTER above succeeded, because its exception was
                ' caught and logged. A base can therefore be recorded as 3.0 without the
                ' pc_licencesw column.
                MiseAJourVersionBase("3.0")
            End If

            If strVersionActuelleBase < "3.1" Then
                ' The 3.1 step adds et_typeEtude and sets it to 1 on every existing study. It also
                ' adds ut_licenceGenerateur and sets it to an empty string for every user.
                ' Existing rows therefore hold values rather than NULL in both new columns.
                strRequete = "ALTER TABLE Etudes ADD et_typeEtude INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Etudes SET et_typeEtude=1"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_licenceGenerateur VARCHAR(100) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_licenceGenerateur=''"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("3.1")
            End If

            ' Nothing is sent to the database in the 3.2 step. A base below 3.2 is simply recorded
            ' as 3.2.
            If strVersionActuelleBase < "3.2" Then

                MiseAJourVersionBase("3.2") 'La base ne changeait pas
            End If

            If strVersionActuelleBase < "3.3" Then
                ' The 3.3 step builds the CREATE TABLE statement in three pieces: the columns, the
                ' four-column primary key, and the foreign key. The foreign key lists
                ' (ER_codeClient, ER_numEtude) in the same order as the Etudes key (et_codeClient,
                ' et_numero). That order is required for the referenced columns to match.
                strRequete = "CREATE TABLE EtudeRapport ("
                strRequete &= "ER_numEtude INT NOT NULL, ER_codeClient varchar(20) NOT NULL, ER_codeFiche VARCHAR(10) NOT NULL, ER_typeFiche INT NOT NULL, ER_rapport VARCHAR(200) NOT NULL,"
                strRequete &= "CONSTRAINT PK_EtudeRapport PRIMARY KEY (ER_numEtude, ER_codeClient, ER_codeFiche, ER_typeFiche),"
                strRequete &= "CONSTRAINT FK_EtudeRapport FOREIGN KEY (ER_codeClient, ER_numEtude) REFERENCES Etudes(et_codeClient,et_numero))"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("3.3")
            End If

            ' The 3.4 block contains no statement and no MiseAJourVersionBase call. A base
            ' recorded as 3.3 next gets a version number from the 3.5 block.
            If strVersionActuelleBase < "3.4" Then
                'La base ne changeait pas
            End If

            If strVersionActuelleBase < "3.5" Then
                ' The 3.5 step adds three parameter columns. It then widens pc_typeInstallDordabex
                ' from BIT to INT before copying pc_typeInstall into it. The ALTER comes first so
                ' that the INT column can hold the integer values being copied. The copy touches
                ' only the row whose pc_code is 1.
                strRequete = "ALTER TABLE ParametresClient ADD pc_serveur BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_cheminMAJ VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_typeInstallPossible INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ALTER COLUMN pc_typeInstallDordabex INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE ParametresClient SET pc_typeInstallDordabex = pc_typeInstall WHERE pc_code=1"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("3.5")
            End If

            If strVersionActuelleBase < "3.6" Then
                ' The 3.6 step drops pc_serveur, which 3.5 added, and adds pc_referentMajLocales.
                ' A base starting below 3.5 runs both steps in order within this one call.
                strRequete = "ALTER TABLE ParametresClient DROP pc_serveur"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_referentMajLocales BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("3.6")
            End If

            If strVersionActuelleBase < "3.7" Then
                ' The 3.7 step rewrites stored questionnaire answers. Every Reponses row whose
                ' rp_reponse equals the first literal gets the second literal instead, whatever
                ' the question or client.
                strRequete = "UPDATE Reponses SET rp_reponse = 'Installation Professionnelle' WHERE rp_reponse='Install Professionnelle'"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("3.7")
            End If

            If strVersionActuelleBase < "3.8" Then
                ' The 3.8 step sizes the column to exactly the default that is written next. Seven
                ' '0' characters plus six '-' separators make 13 characters, which fills
                ' VARCHAR(13). The default is written only to the row with pc_code 1.
                strRequete = "ALTER TABLE ParametresClient ADD pc_importDonneesDordabex VARCHAR(13)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE ParametresClient SET pc_importDonneesDordabex= '0-0-0-0-0-0-0' WHERE pc_code=1"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("3.8")
            End If

            If strVersionActuelleBase < "3.9" Then
                strRequete = "ALTER TABLE Utilisateurs ADD ut_droitModifRapports BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' The 3.9 step uses RenvoiBoolean rather than a literal 0 or 1, so the false value
                ' in the SQL comes from the ObjGestionBDClient instance in use. The same helper is
                ' used for every boolean value written in the blocks below.
                strRequete = "UPDATE Utilisateurs SET ut_droitModifRapports = " & ObjGestionBDClient.RenvoiBoolean(False)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("3.9")
            End If

            If strVersionActuelleBase < "4.0" Then
                ' The 4.0 step follows one pattern for twenty numbered columns: ADD a nullable
                ' DATETIME, then UPDATE every user to Date.MinValue formatted by FormatDate with
                ' LES_DEUX. Existing users therefore start with Date.MinValue in each column
                ' instead of NULL. The ADD must precede its UPDATE, and each pair depends only on
                ' its own column.
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel01 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel01 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel02 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel02 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel03 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel03 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel04 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel04 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel05 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel05 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel06 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel06 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel07 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel07 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel08 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel08 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel09 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel09 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel10 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel10 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel11 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel11 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel12 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel12 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel13 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel13 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel14 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel14 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel15 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel15 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel16 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel16 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel17 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel17 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel18 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel18 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel19 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel19 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel20 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel20 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)


                ' The workstation name and Windows login columns are left NULL for existing users.
                ' Only ut_dateEspace gets the same Date.MinValue fill as the numbered date columns
                ' above.
                strRequete = "ALTER TABLE Utilisateurs ADD ut_nomPoste VARCHAR(50) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_loginWindows  VARCHAR(50) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateEspace DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateEspace = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("4.0")
            End If

            If strVersionActuelleBase < "4.1" Then
                ' The 4.1 step widens pc_importDonneesDordabex from the 13 characters set in 3.8 to
                ' 40. Existing values such as the seven-zero default still fit.
                strRequete = "ALTER TABLE ParametresClient ALTER COLUMN pc_importDonneesDordabex VARCHAR(40)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("4.1")
            End If

            If strVersionActuelleBase < "4.2" Then
                ' The 4.2 step drops the primary key and then adds it back with ER_rapport as a
                ' fifth column, so one study and fiche can hold several report rows. The DROP must
                ' come first because a table can have only one primary key constraint, and both
                ' constraints use the name PK_EtudeRapport.
                strRequete = "ALTER TABLE EtudeRapport DROP CONSTRAINT PK_EtudeRapport"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE EtudeRapport ADD CONSTRAINT PK_EtudeRapport PRIMARY KEY (ER_numEtude, ER_codeClient, ER_codeFiche, ER_typeFiche, ER_rapport)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' Replaces one stored answer value with another in every Reponses row that holds
                ' exactly the old value, for all questions and clients.
                strRequete = "update Reponses set rp_reponse ='CARCDSF' where rp_reponse = 'CARCD'"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("4.2")
            End If

            If strVersionActuelleBase < "4.3" Then
                ' The 4.3 step adds a nullable client-code-sized column to Clients. It uses the
                ' same VARCHAR(20) as cl_code.
                strRequete = "ALTER TABLE Clients ADD cl_conjoint varchar(20) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("4.3")
            End If

            If strVersionActuelleBase < "4.5" Then
                strRequete = "ALTER TABLE CarrieresPeriodes ADD cp_TrimCotises int, cp_TrimAssimiles int, cp_TrimEquivalents int"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("4.5")
            End If

            If strVersionActuelleBase < "4.6" Then ' CREATION DES TABLES CARRIERES 8.1
                ' The 4.6 step creates the yearly record table. It is keyed on year, regime and
                ' client together, so a client can hold one row per year and regime. The 8.3 step
                ' later rebuilds this key to include the study number.
                strRequete = "CREATE TABLE CarrieresReleves (cr_Annee Int NOT NULL, cr_Regime VARCHAR(10) NOT NULL, "
                strRequete &= "cr_ClientID VARCHAR(20) NOT NULL, cr_Salaire float, cr_SalaireReval float, cr_TrimCotises Int, "
                strRequete &= "cr_TrimAssimiles Int, cr_TrimEquivalents Int, cr_TrimTotaux Int, "
                strRequete &= "CONSTRAINT PK_CarrieresReleves PRIMARY KEY (cr_Annee, cr_Regime, cr_ClientID))"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' The period table is keyed on client, regime and the start and end dates. Two
                ' periods of the same client and regime may share a start date only if their end
                ' dates differ. Each period carries three label, type and answer triples for
                ' options.
                strRequete = "CREATE TABLE CarrieresPeriodes (cp_ClientID VARCHAR(20) NOT NULL, cp_Regime VARCHAR(10) NOT NULL, "
                strRequete &= "cp_DateDebut DateTime NOT NULL, cp_DateFin DateTime NOT NULL, cp_Revenus float, cp_NbTrimestres Integer, "
                strRequete &= "cp_LibelleOption1 Varchar(100),cp_TypeOption1 Int,cp_ReponseOption1 Varchar(100), "
                strRequete &= "cp_LibelleOption2 Varchar(100),cp_TypeOption2 Int,cp_ReponseOption2 Varchar(100), "
                strRequete &= "cp_LibelleOption3 Varchar(100),cp_TypeOption3 Int,cp_ReponseOption3 Varchar(100), "
                strRequete &= "CONSTRAINT PK_CarrieresPeriodes PRIMARY KEY (cp_ClientID, cp_Regime, cp_DateDebut, cp_DateFin))"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("4.6")
            End If
            If strVersionActuelleBase < "4.7" Then ' CARRIERES 91 : Ajout de données trimestrielles
                ' The 4.7 step adds the three quarter-count columns in one ALTER statement by
                ' listing them separated by commas.
                strRequete = "ALTER TABLE CarrieresPeriodes ADD cp_TrimCotises int, cp_TrimAssimiles int, cp_TrimEquivalents int"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("4.7")
            End If
            If strVersionActuelleBase < "4.8" Then
                ' The 4.8 step creates the client-to-user link table. Its two foreign keys point
                ' at Utilisateurs(ut_login) and Clients(cl_code), which became primary keys in
                ' 2.3. cu_role is left without a reference here; 5.1 adds the foreign key to
                ' Profils once that table exists.
                strRequete = "CREATE TABLE ClientsUtilisateurs (cu_codeClient VARCHAR(20) NOT NULL, cu_loginUtilisateur VARCHAR(20) NOT NULL, cu_role INT,"
                strRequete &= "CONSTRAINT PK_ClientsUtilisateurs PRIMARY KEY (cu_codeClient, cu_loginUtilisateur),"
                strRequete &= "CONSTRAINT FK_ClientsUtilisateurs_Utilisateurs FOREIGN KEY (cu_loginUtilisateur) REFERENCES Utilisateurs(ut_login),"
                strRequete &= "CONSTRAINT FK_ClientsUtilisateurs_Clients FOREIGN KEY (cu_codeClient) REFERENCES Clients(cl_code))"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("4.8")
            End If
            If strVersionActuelleBase < "4.9" Then
                ' The 4.9 step adds the display flag and five user rights columns as NULL-able
                ' BITs. They stay NULL until the 5.0 block fills them.
                strRequete = "ALTER TABLE ParametresClient ADD pc_visibiliteFicheClient BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_droitModifProjets BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_droitGestionClientsCollabo BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_droitSupprProjets BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_droitSupprRapports BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_droitAdmin BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("4.9")
            End If
            If strVersionActuelleBase < "5.0" Then
                ' The 5.0 step turns the client-sheet visibility off on every parameters row. It
                ' then adds ut_droitVoirTousLesClients and sets it to true for every user, so all
                ' existing users can see all clients.
                strRequete = "UPDATE ParametresClient SET pc_visibiliteFicheClient = " & ObjGestionBDClient.RenvoiBoolean(False)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_droitVoirTousLesClients BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_droitVoirTousLesClients = " & ObjGestionBDClient.RenvoiBoolean(True)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' Existing report rows are marked as not being projects by writing false into the
                ' new ER_projet column.
                strRequete = "ALTER TABLE EtudeRapport ADD ER_projet BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE EtudeRapport SET ER_projet = " & ObjGestionBDClient.RenvoiBoolean(False)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' Three of the new rights are copied from ut_droitModifRapports, so a user who
                ' could modify reports can now also modify and delete projects and delete reports.
                ' A user with false or NULL in that column gets the same value in all three.
                ' Client collaboration management is granted to everyone.
                strRequete = "UPDATE Utilisateurs SET ut_droitModifProjets = ut_droitModifRapports"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_droitGestionClientsCollabo = " & ObjGestionBDClient.RenvoiBoolean(True)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_droitSupprProjets = ut_droitModifRapports"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_droitSupprRapports = ut_droitModifRapports"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("5.0")
            End If
            If strVersionActuelleBase < "5.1" Then
                ' The 5.1 step drops all seven per-user rights columns, including the values
                ' written by 5.0. Rights move to the Profils table created below, and each user is
                ' linked to a role through ut_roleParDefaut.
                strRequete = "ALTER TABLE Utilisateurs DROP COLUMN ut_droitVoirTousLesClients"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs DROP COLUMN ut_droitModifProjets"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs DROP COLUMN ut_droitGestionClientsCollabo"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs DROP COLUMN ut_droitSupprProjets "
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs DROP COLUMN ut_droitSupprRapports"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs DROP COLUMN ut_droitModifRapports"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs DROP COLUMN ut_droitAdmin"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                strRequete = "ALTER TABLE Utilisateurs ADD ut_roleParDefaut INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' Every existing user gets default role 2. Through the rows inserted below, that
                ' role carries every right except client collaboration management and
                ' administration.
                strRequete = "UPDATE Utilisateurs SET ut_roleParDefaut = 2"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ' Profils holds one row per role number, with seven rights flags and creation,
                ' modification and cancellation columns. The creation and modification columns are
                ' not filled by the inserts below.
                strRequete = "CREATE TABLE Profils (pr_role INT NOT NULL, pr_droitModifRapports BIT NULL, pr_droitSupprRapports BIT NULL, pr_droitModifProjets BIT NULL, pr_droitSupprProjets BIT NULL, pr_droitGestionClientsCollabo BIT NULL, pr_droitVoirTousLesClients BIT NULL, pr_droitAdmin BIT NULL,"
                strRequete &= " pr_dateCreation DATETIME NULL, pr_utilisateurCreation VARCHAR(50) NULL, pr_dateModification DATETIME NULL, pr_utilisateurModification VARCHAR(50) NULL, pr_annulation BIT NULL,"
                strRequete &= " CONSTRAINT PK_Profils PRIMARY KEY (pr_role))"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ' The foreign key from ClientsUtilisateurs.cu_role to Profils.pr_role can only be
                ' added after Profils exists. It fails if ClientsUtilisateurs already holds a
                ' non-NULL role that has no Profils row, because the Profils table is still empty
                ' at this point.
                strRequete = "ALTER TABLE ClientsUtilisateurs ADD CONSTRAINT FK_ClientsUtilisateurs_Profils FOREIGN KEY(cu_role) REFERENCES Profils(pr_role)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ' Each INSERT is built by appending seven RenvoiBoolean values in the order of the
                ' column list. Role 1 gets true for all seven rights, including administration.
                strRequete = "INSERT INTO Profils (pr_role, pr_droitModifRapports, pr_droitSupprRapports, pr_droitModifProjets, pr_droitSupprProjets, pr_droitGestionClientsCollabo, pr_droitVoirTousLesClients, pr_droitAdmin) VALUES (1"
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ")"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' For role 2 the fifth value, collaboration management, and the seventh,
                ' administration, are false. The other five are true.
                strRequete = "INSERT INTO Profils (pr_role, pr_droitModifRapports, pr_droitSupprRapports, pr_droitModifProjets, pr_droitSupprProjets, pr_droitGestionClientsCollabo, pr_droitVoirTousLesClients, pr_droitAdmin) VALUES (2"
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(False)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(False)
                strRequete &= ")"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' Role 3 is inserted with exactly the same seven values as role 2.
                strRequete = "INSERT INTO Profils (pr_role, pr_droitModifRapports, pr_droitSupprRapports, pr_droitModifProjets, pr_droitSupprProjets, pr_droitGestionClientsCollabo, pr_droitVoirTousLesClients, pr_droitAdmin) VALUES (3"
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(False)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(True)
                strRequete &= ", " & ObjGestionBDClient.RenvoiBoolean(False)
                strRequete &= ")"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("5.1")
            End If
            If strVersionActuelleBase < "5.2" Then
                ' The 5.2 step adds a report type and sets it to 1 on every existing EtudeRapport
                ' row.
                strRequete = "ALTER TABLE EtudeRapport ADD ER_TypeRapport INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE EtudeRapport SET ER_TypeRapport=1"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("5.2")
            End If
            If strVersionActuelleBase < "5.3" Then
                ' The 5.3 step writes false into the collaboration-management right for roles 2
                ' and 3, each with its own UPDATE. Role 1 keeps whatever value it holds.
                strRequete = "UPDATE Profils SET pr_droitGestionClientsCollabo=" & ObjGestionBDClient.RenvoiBoolean(False) & " WHERE pr_role=2"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Profils SET pr_droitGestionClientsCollabo=" & ObjGestionBDClient.RenvoiBoolean(False) & " WHERE pr_role=3"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("5.3")
            End If
            If strVersionActuelleBase < "5.4" Then
                ' The 5.4 step adds a nullable client column. This statement ends with a
                ' semicolon, as several later statements do, and is sent in a single
                ' ExecuteRequete call like the others.
                strRequete = "ALTER TABLE Clients ADD cl_numeroSecu VARCHAR(20) NULL;"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("5.4")
            End If
            If strVersionActuelleBase < "5.5" Then

                ' The 5.5 step applies the same add-then-fill pattern as 4.0 to numbered date
                ' columns 21 to 30. Every existing user gets Date.MinValue in each of them.
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel21 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel21 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel22 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel22 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel23 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel23 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel24 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel24 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel25 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel25 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel26 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel26 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel27 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel27 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel28 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel28 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel29 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel29 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_dateLogiciel30 DATETIME NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "UPDATE Utilisateurs SET ut_dateLogiciel30 = " & ObjGestionBDClient.FormatDate(Date.MinValue, GestionBD.eFormatageDate.LES_DEUX)
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("5.5")
            End If
            If strVersionActuelleBase < "5.6" Then
                ' The 5.6 step adds the LDAP switch, server and domain to the parameters table,
                ' and an LDAP group name to each role in Profils.
                strRequete = "ALTER TABLE parametresClient ADD pc_authentificationLDAP BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_serveurLDAP VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_domaineLDAP VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Profils ADD pr_groupeLDAP VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_typeConnexion INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' Every existing user gets connection type 1. New users get whatever value the
                ' code that creates them writes.
                strRequete = "UPDATE Utilisateurs SET ut_typeConnexion=1"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("5.6")

            End If

            If strVersionActuelleBase < "5.7" Then
                ' The 5.7 step adds image paths and four font styles to the parameters table: two
                ' title styles and two text styles. Each style has a font name, size, colour and
                ' bold, underline and italic flags. The same set is then added to Utilisateurs.
                strRequete = "ALTER TABLE ParametresClient ADD pc_ImageLogo VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_ImageBandeau VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_ImageFond VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Titre1Police VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Titre1Taille INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' Every colour column is INT when the database type is ACCESS and BIGINT
                ' otherwise. The same test is repeated for each of the eight colour columns in
                ' this block.
                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Titre1Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Titre1Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Titre1Gras BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Titre1Souligne BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Titre1Italique BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Titre2Police VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Titre2Taille INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Titre2Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Titre2Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Titre2Gras BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Titre2Souligne BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Titre2Italique BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Texte1Police VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Texte1Taille INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Texte1Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Texte1Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Texte1Gras BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Texte1Souligne BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Texte1Italique BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Texte2Police VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Texte2Taille INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Texte2Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Texte2Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Texte2Gras BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Texte2Souligne BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_Texte2Italique BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)


                ' The Utilisateurs columns mirror the parameters columns above one for one, with
                ' the ut_ prefix in place of pc_.
                strRequete = "ALTER TABLE Utilisateurs ADD ut_ImageLogo VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_ImageBandeau VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_ImageFond VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre1Police VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre1Taille INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre1Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre1Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre1Gras BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre1Souligne BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre1Italique BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre2Police VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre2Taille INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre2Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre2Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre2Gras BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre2Souligne BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre2Italique BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte1Police VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte1Taille INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte1Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte1Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte1Gras BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte1Souligne BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte1Italique BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte2Police VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte2Taille INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte2Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte2Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte2Gras BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte2Souligne BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte2Italique BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)


                MiseAJourVersionBase("5.7")

            End If

            If strVersionActuelleBase < "5.8" Then
                ' The 5.8 step adds report header and footer settings to the parameters table: an
                ' enable flag, header and footer text of up to 500 characters, and page-number
                ' flags. The same five columns are then added to Utilisateurs below.
                strRequete = "ALTER TABLE ParametresClient ADD pc_PersonnalisationRapportActive BIT NULL;"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_TexteEntete VARCHAR(500) NULL;"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_NumeroPageDansEntete BIT NULL;"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_TextePied VARCHAR(500) NULL;"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE ParametresClient ADD pc_NumeroPageDansPied BIT NULL;"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)


                strRequete = "ALTER TABLE Utilisateurs ADD ut_PersonnalisationRapportActive BIT NULL;"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_TexteEntete VARCHAR(500) NULL;"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_NumeroPageDansEntete BIT NULL;"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_TextePied VARCHAR(500) NULL;"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE Utilisateurs ADD ut_NumeroPageDansPied BIT NULL;"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("5.8")

            End If

            If strVersionActuelleBase < "5.9" Then
                ' The 5.9 step chooses the statement by database type. For types other than
                ' ACCESS, the header and footer text columns of ParametresClient are changed from
                ' VARCHAR(500) to TEXT.
                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE ParametresClient ADD pc_TextePied TEXT NULL;"
                Else
                    strRequete = "ALTER TABLE ParametresClient ALTER COLUMN pc_TextePied TEXT NULL;"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE ParametresClient ADD pc_TexteEntete TEXT NULL;"
                Else
                    strRequete = "ALTER TABLE ParametresClient ALTER COLUMN pc_TexteEntete TEXT NULL;"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte2Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte2Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte1Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Texte1Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre2Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre2Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre1Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_Titre1Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Texte2Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Texte2Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Texte1Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Texte1Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Titre2Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Titre2Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Titre1Couleur INT NULL"
                Else
                    strRequete = "ALTER TABLE ParametresClient ADD pc_Titre1Couleur BIGINT NULL"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("5.9")

            End If

            ' The 6.0 step applies the same type switch to Utilisateurs. For types other than
            ' ACCESS, the user header and footer columns added in 5.8 become TEXT.
            If strVersionActuelleBase < "6.0" Then
                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_TextePied TEXT NULL;"
                Else
                    strRequete = "ALTER TABLE Utilisateurs ALTER COLUMN ut_TextePied TEXT NULL;"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                If ObjGestionBDClient.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                    strRequete = "ALTER TABLE Utilisateurs ADD ut_TexteEntete TEXT NULL;"
                Else
                    strRequete = "ALTER TABLE Utilisateurs ALTER COLUMN ut_TexteEntete TEXT NULL;"
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("6.0")

            End If

            If strVersionActuelleBase < "6.1" Then
                ' The 6.1 step multiplies every salary of a year before the cut-off by the
                ' constant, once, for all clients. For example, a stored 1000 becomes 6559.57.
                ' Only the Version record of 6.1 keeps the multiplication from being applied a
                ' second time.
                strRequete = "UPDATE CarrieresReleves SET cr_Salaire=(cr_Salaire*6.55957) WHERE cr_Annee<2002;"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("6.1")
            End If

            If strVersionActuelleBase < "6.2" Then
                ' The 6.2 step loads every user through ListeUtilisateur on the client database
                ' connection. It copies Logiciel12 into both Logiciel13 and Logiciel17, then saves
                ' each user with Update, one user at a time.
                For Each objwinUser As Utilisateur In Utilisateur.ListeUtilisateur(Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, ObjGestionBDClient)
                    objwinUser.Logiciel13 = objwinUser.Logiciel12
                    objwinUser.Logiciel17 = objwinUser.Logiciel12
                    ' Users already saved keep their change if a later user's Update throws. The
                    ' exception then reaches the outer Catch and 6.2 is not recorded.
                    objwinUser.Update()
                Next

                MiseAJourVersionBase("6.2")
            End If

            If strVersionActuelleBase < "6.3" Then

                ' The 6.3 step reads the proxy settings from parametres.xml into the typed
                ' XMLSchemaParametres dataset. It uses only the first row of the first table. If
                ' the file has no row, Rows(0) throws and the method ends through the outer Catch.
                Dim objSchema As New XMLSchemaParametres

                objSchema.ReadXml(PathParametres & "Parametres.xml")

                Dim srtAdresseProxyOnyx As String
                Dim iPortProxyOnyx As Integer = 0
                Dim strLoginProxyOnyx As String
                Dim strMdpOnyx As String
                Dim strDomaineProxy As String

                ' Each field is tested with IsDBNull before it is read. A missing address, login,
                ' password or domain becomes an empty string, and a missing port becomes 0.
                If Not IsDBNull(objSchema.Tables(0).Rows(0)("AdresseProxy")) Then
                    srtAdresseProxyOnyx = objSchema.Tables(0).Rows(0)("AdresseProxy").ToString()
                Else
                    srtAdresseProxyOnyx = String.Empty
                End If

                If Not IsDBNull(objSchema.Tables(0).Rows(0)("PortProxy")) Then
                    ' CInt throws on a port value that cannot be converted to an integer, which
                    ' ends the method in the outer Catch without recording 6.3.
                    iPortProxyOnyx = CInt(objSchema.Tables(0).Rows(0)("PortProxy"))
                Else
                    iPortProxyOnyx = 0
                End If

                If Not IsDBNull(objSchema.Tables(0).Rows(0)("LoginProxy")) Then
                    strLoginProxyOnyx = objSchema.Tables(0).Rows(0)("LoginProxy").ToString()
                Else
                    strLoginProxyOnyx = String.Empty
                End If

                If Not IsDBNull(objSchema.Tables(0).Rows(0)("MdpProxy")) Then
                    strMdpOnyx = objSchema.Tables(0).Rows(0)("MdpProxy").ToString()
                Else
                    strMdpOnyx = String.Empty
                End If

                If Not IsDBNull(objSchema.Tables(0).Rows(0)("DomaineProxy")) Then
                    strDomaineProxy = objSchema.Tables(0).Rows(0)("DomaineProxy").ToString()
                Else
                    strDomaineProxy = String.Empty
                End If


                ' The settings are passed to MajParametresProxy only when a proxy login is
                ' present. A file with an address and port but an empty login is left as it is.
                If Not String.IsNullOrEmpty(strLoginProxyOnyx) Then
                    ObjFichierConfig.MajParametresProxy(srtAdresseProxyOnyx, iPortProxyOnyx, strLoginProxyOnyx, strMdpOnyx, strDomaineProxy)

                    ' The shared ObjFichierConfig is replaced by a new FichierConfigWelvovo
                    ' built on the same parametres.xml path. Code that runs after this step uses
                    ' the new instance.
                    ObjFichierConfig = New FichierConfigWelvovo(PathParametres & "Parametres.xml")
                End If

                MiseAJourVersionBase("6.3")
            End If


            If strVersionActuelleBase < "6.4" Then
                ' The 6.4 step removes all data of cancelled clients, meaning clients whose
                ' cl_annulation is true. Each DELETE selects its rows through the same subquery on
                ' Clients, so the Clients rows must remain until the last statement.
                strRequete = String.Format(" DELETE FROM Reponses WHERE rp_codeClient in (select cl_code from Clients where cl_annulation ={0})", ObjGestionBDClient.RenvoiBoolean(True))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                strRequete = String.Format(" DELETE FROM CarrieresPeriodes WHERE cp_ClientID in (select cl_code from Clients where cl_annulation ={0})", ObjGestionBDClient.RenvoiBoolean(True))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                strRequete = String.Format(" DELETE FROM CarrieresReleves WHERE cr_ClientID in (select cl_code from Clients where cl_annulation ={0})", ObjGestionBDClient.RenvoiBoolean(True))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                strRequete = String.Format(" DELETE FROM Actions WHERE ac_codeClient in (select cl_code from Clients where cl_annulation ={0})", ObjGestionBDClient.RenvoiBoolean(True))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                strRequete = String.Format(" DELETE FROM ClientsUtilisateurs WHERE cu_codeClient in (select cl_code from Clients where cl_annulation ={0})", ObjGestionBDClient.RenvoiBoolean(True))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                strRequete = String.Format(" DELETE FROM EtudeRapport WHERE ER_codeClient in (select cl_code from Clients where cl_annulation ={0})", ObjGestionBDClient.RenvoiBoolean(True))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                strRequete = String.Format(" DELETE FROM EtudeScenarii WHERE es_codeClient in (select cl_code from Clients where cl_annulation ={0})", ObjGestionBDClient.RenvoiBoolean(True))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ' Etudes is emptied only after Reponses, Actions, EtudeRapport and EtudeScenarii.
                ' Each of those tables has a foreign key to Etudes, and deleting a referenced
                ' study first would be rejected.
                strRequete = String.Format(" DELETE FROM etudes WHERE et_codeClient in (select cl_code from Clients where cl_annulation ={0})", ObjGestionBDClient.RenvoiBoolean(True))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                strRequete = String.Format(" DELETE FROM PointsCdV WHERE pt_codeClient in (select cl_code from Clients where cl_annulation ={0})", ObjGestionBDClient.RenvoiBoolean(True))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ' Clients go last. ClientsUtilisateurs references Clients, and every earlier
                ' subquery needs the cancelled rows to still be present.
                strRequete = String.Format(" DELETE FROM Clients WHERE cl_annulation ={0}", ObjGestionBDClient.RenvoiBoolean(True))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("6.4")
            End If


            If strVersionActuelleBase < "6.5" Then
                strRequete = "ALTER TABLE parametresClient ADD pc_sauvegardeChemin VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' The 6.5 step adds the two backup flags as NOT NULL with DEFAULT 0. The existing
                ' row receives 0 as it gains each column, so no follow-up UPDATE is needed.
                strRequete = "ALTER TABLE parametresClient ADD pc_sauvegardeDemarrage BIT NOT NULL DEFAULT 0"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_sauvegardeFermeture BIT NOT NULL DEFAULT 0"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ADD pc_sauvegardeMotDePasse VARCHAR(255) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("6.5")
            End If


            If strVersionActuelleBase < "6.6" Then
                Try

                    ' The 6.6 step reloads the shared ObjParametresClient from the database. Its
                    ' install type decides where reports and images live.
                    ObjParametresClient = ParametresClient.ListeParametresClient()
                    ' For a network install, both shared paths are pointed at CheminReseau and
                    ' nothing is moved. The path change stays in effect for the rest of the
                    ' process, and the file copies below then target CheminReseau.
                    If ObjParametresClient.TypeInstallDordabex = ParametresClient.eTypeInstallDordabex.Reseau Then
                        PathUserData = ObjParametresClient.CheminReseau
                        PathApplicationData = ObjParametresClient.CheminReseau
                    Else
                        ' For a local install, the report folder is moved out of the common data
                        ' area into the user data area. Directory.Move throws if the destination
                        ' already exists, and that exception goes to the outer Catch of this step.
                        If Directory.Exists(PathApplicationData & "Communs\Rapports\Dordabex\") Then
                            Directory.Move(PathApplicationData & "Communs\Rapports\Dordabex\", PathUserData & "Rapports\")
                        End If

                        ' Images are moved only if Communs is not already the user data folder.
                        ' Under Option Compare Text, the <> test ignores letter case, so paths
                        ' that differ only in case count as equal. The Exists test names "images"
                        ' while the Move names "Images".
                        If Directory.Exists(PathApplicationData & "Communs\images\") AndAlso (PathApplicationData & "Communs\") <> PathUserData Then
                            Directory.Move(PathApplicationData & "Communs\Images\", PathUserData & "Images\")
                        End If
                    End If

                    ' The spreadsheet copies have their own Try, so a missing source file is
                    ' logged without stopping the step. The True argument overwrites any file
                    ' already at the destination. If a move above throws, control jumps past this
                    ' whole Try and no file is copied.
                    Try

                        System.IO.File.Copy(ObjParametresClient.CheminDordabex & "conjoint\Cab_Cjt.xls", PathApplicationData & "Outils\conjoint\Cab_Cjt.xls", True)
                        System.IO.File.Copy(ObjParametresClient.CheminDordabex & "conjoint\CLCJT.xls", PathApplicationData & "Outils\conjoint\CLCJT.xls", True)
                        System.IO.File.Copy(ObjParametresClient.CheminDordabex & "RetraiteExpress\Cab_Ret.xls", PathApplicationData & "Outils\RetraiteExpress\Cab_Ret.xls", True)
                        System.IO.File.Copy(ObjParametresClient.CheminDordabex & "RetraiteExpress\Retcl.xls", PathApplicationData & "Outils\RetraiteExpress\Retcl.xls", True)
                        System.IO.File.Copy(ObjParametresClient.CheminDordabex & "AuditPrevoyance\bd.xls", PathApplicationData & "Outils\AuditPrevoyance\bd.xls", True)
                        System.IO.File.Copy(ObjParametresClient.CheminDordabex & "seretraite\Cab_SER.xls", PathApplicationData & "Outils\seretraite\Cab_SER.xls", True)
                        System.IO.File.Copy(ObjParametresClient.CheminDordabex & "seretraite\SER_Clients.xls", PathApplicationData & "Outils\seretraite\SER_Clients.xls", True)
                    Catch ex As Exception
                        LoggingManager.LogException(ex, "DorvoTor.MiseAJourBase 6.6 : Erreur lors du déplacement des bases des logiciels Excel.", LoggingManager.eTypeLogApplication.Log_Seul)
                    End Try
                Catch ex As Exception
                    ' Failures while moving are logged and the method carries on. 6.6 is recorded
                    ' even when the move or the copies did not finish.
                    LoggingManager.LogException(ex, "DorvoTor.MiseAJourBase 6.6 : Erreur lors du déplacement des rapports et des images.", LoggingManager.eTypeLogApplication.Log_Seul)
                End Try


                MiseAJourVersionBase("6.6")

            End If


            If strVersionActuelleBase < "6.7" Then

                ' The 6.7 step starts the licence reset pattern that most later blocks repeat. It
                ' reloads ObjParametresClient to read ValiditeMAJ, then writes a fixed
                ' last-successful-connection date and a validity of either 180 or 365.
                ObjParametresClient = ParametresClient.ListeParametresClient()
                ' This test uses a strict <. A validity of exactly 180 goes to the Else branch and
                ' becomes 365, while 179 stays at 180.
                If ObjParametresClient.ValiditeMAJ < 180 Then
                    ' The UPDATE has no WHERE clause, so every ParametresClient row gets the same
                    ' date and validity. FormatDate formats the date for the SQL in the same way
                    ' as the other date values in this method.
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2014, 9, 1), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2014, 9, 1), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("6.7")

            End If


            If strVersionActuelleBase < "6.8" Then
                strRequete = "ALTER TABLE EtudeRapport ALTER COLUMN ER_codeFiche VARCHAR(20) NOT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)


                MiseAJourVersionBase("6.8")

            End If


            If strVersionActuelleBase < "6.9" Then

                ObjParametresClient = ParametresClient.ListeParametresClient()
                ' From 6.9 on the test is <=, so a validity of 180 stays 180. ObjParametresClient
                ' is reloaded first, so it sees what 6.7 wrote. For example, a base starting at 90
                ' becomes 180 in 6.7 and stays 180 here, while one starting at 200 becomes 365 and
                ' stays 365.
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2015, 2, 1), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2015, 2, 1), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("6.9")

            End If
            If strVersionActuelleBase < "7.0" Then

                ' The 7.0 step repeats the reset with its own fixed date. After any earlier reset,
                ' ValiditeMAJ can only be 180 or 365, so the branch keeps whichever value was
                ' written last.
                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2015, 7, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2015, 7, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)


                MiseAJourVersionBase("7.0")

            End If
            If strVersionActuelleBase < "7.1" Then

                ' The 7.1 step is the same reset again. It reloads ObjParametresClient each time
                ' rather than reusing the copy from 7.0, because the value is read from the
                ' database after the previous UPDATE.
                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2015, 9, 30), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2015, 9, 30), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)


                MiseAJourVersionBase("7.1")

            End If

            If strVersionActuelleBase < "7.2" Then
                ' The 7.2 step adds pc_idClient as NOT NULL with DEFAULT 0, so the existing row is
                ' filled with 0 as the column is created.
                strRequete = "ALTER TABLE ParametresClient ADD pc_idClient INT NOT NULL DEFAULT 0"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                ' A ParametresClient whose CodeClient equals this literal always takes the 365
                ' branch, whatever its current validity. Under Option Compare Text the comparison
                ' ignores letter case.
                If ObjParametresClient.CodeClient <> "OSI03A0525" AndAlso ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2016, 3, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2016, 3, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("7.2")

            End If

            If strVersionActuelleBase < "7.3" Then

                ObjParametresClient = ParametresClient.ListeParametresClient()
                ' The 7.3 step keeps the same client-code exception as 7.2. From 7.4 on the
                ' exception is gone, and the 180 or 365 choice depends only on ValiditeMAJ.
                If ObjParametresClient.CodeClient <> "OSI03A0525" AndAlso ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2016, 4, 30), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2016, 4, 30), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("7.3")

            End If

            If strVersionActuelleBase < "7.4" Then

                ' The 7.4 step resizes two licence columns: pc_licences becomes VARCHAR(120) and
                ' pc_numLicenceActuelle becomes VARCHAR(50). It then applies the licence reset.
                strRequete = "ALTER TABLE ParametresClient ALTER COLUMN pc_licences VARCHAR(120) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE parametresClient ALTER COLUMN pc_numLicenceActuelle VARCHAR(50) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)


                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2016, 7, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2016, 7, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("7.4")

            End If

            If strVersionActuelleBase < "7.5" Then

                ' The 7.5 step performs only the licence reset, with no schema change.
                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2016, 10, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2016, 10, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("7.5")

            End If

            ' The step number has two decimals, and the string comparison still orders it
            ' correctly. "7.5" < "7.61" because '5' sorts before '6' at the third character, and
            ' "7.61" < "7.7" because '6' sorts before '7'. Any recorded version from "7.5" up to
            ' "7.60…" enters this block.
            If strVersionActuelleBase < "7.61" Then

                ' Adds a cadre-status flag and four per-year point columns, all nullable, to the
                ' yearly record table.
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_StatutCadre BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_PointsArrcoTA FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_PointsArrcoT2 FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_PointsAgircTB FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_PointsAgircTC FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2017, 3, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2017, 3, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("7.61")

            End If

            If strVersionActuelleBase < "7.7" Then
                ' The 7.7 step adds one nullable text column to the parameters table, then applies
                ' the licence reset with the same date as 7.61.
                strRequete = "ALTER TABLE ParametresClient ADD pc_idClientRaldavia VARCHAR(100) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2017, 3, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2017, 3, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)


                MiseAJourVersionBase("7.7")
            End If

            If strVersionActuelleBase < "7.8" Then

                ' The 7.8 step creates the client comment table with an integer primary key and a
                ' TEXT body. The key and the foreign key to Clients(cl_code) are declared inline
                ' on their columns rather than as named constraints.
                strRequete = "CREATE TABLE CommentaireClient ("
                strRequete &= "cc_num integer PRIMARY KEY, cc_commentaire TEXT,"
                strRequete &= "cc_codeClient VARCHAR(20) REFERENCES Clients(cl_code));"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("7.8")
            End If


            If strVersionActuelleBase < "7.9" Then
                ' The 7.9 step adds the study number to both career tables as nullable, so
                ' existing rows accept it. The 8.3 step fills these columns, then makes them NOT
                ' NULL and adds them to the keys.
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_numEtude INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresPeriodes ADD cp_numEtude INT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("7.9")

            End If


            If strVersionActuelleBase < "8.0" Then
                ' The 8.0 step adds four point columns to the period table, matching the ones
                ' added to the yearly records in 7.61. It then applies the licence reset.
                strRequete = "ALTER TABLE CarrieresPeriodes ADD cp_PointsArrcoTA FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresPeriodes ADD cp_PointsArrcoT2 FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresPeriodes ADD cp_PointsAgircTB FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresPeriodes ADD cp_PointsAgircTC FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2017, 4, 30), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2017, 4, 30), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("8.0")
            End If


            If strVersionActuelleBase < "8.1" Then

                ' The 8.1 step adds a nullable study title of up to 150 characters.
                strRequete = "ALTER TABLE Etudes ADD et_libelle VARCHAR(150) NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                MiseAJourVersionBase("8.1")
            End If


            If strVersionActuelleBase < "8.2" Then
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_StatutCadre BIT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_PointsArrcoTA FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_PointsArrcoT2 FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_PointsAgircTB FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_PointsAgircTC FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ' The 8.2 step applies the licence reset after its ALTER statements, with its own
                ' fixed date.
                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2017, 5, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2017, 5, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("8.2")
            End If

            If strVersionActuelleBase < "8.3" Then
                ' The 8.3 step lists clients through ListeClient, then for each client asks
                ' Etude.ObtenirNumeroDerniereEtudeDordabex for its latest study number on the
                ' client database.
                Dim objClients As ArrayList = Client.ListeClient(Nothing, Client.eChampsRecherche.Aucun, Nothing, Nothing, Nothing, Nothing, True, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True)
                For Each objClient As Client In objClients
                    Dim numDerniereEtude As Integer? = Etude.ObtenirNumeroDerniereEtudeDordabex(objClient.Code, ObjGestionBDClient)
                    ' A client without a study number gets no UPDATE, so its career rows keep 0 or
                    ' NULL in the study column.
                    If numDerniereEtude.HasValue Then
                        ' Rows of the client whose study number is 0, or matches the REQ_NULL
                        ' condition, get the latest study number. Rows that already hold another
                        ' number are left alone. For example, with a latest study of 4, a record
                        ' holding 0 becomes 4 and a record holding 2 stays 2. The client code goes
                        ' through DoubleLesQuotes before it is placed in the WHERE clause.
                        strRequete = String.Format("UPDATE CarrieresReleves SET cr_numEtude = {0} WHERE cr_ClientID = {1} AND ( cr_numEtude =0 OR cr_numEtude {2} )", numDerniereEtude, ObjGestionBDClient.DoubleLesQuotes(objClient.Code), ObjGestionBDClient.REQ_NULL)
                        ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                        strRequete = String.Format("UPDATE CarrieresPeriodes SET cp_numEtude = {0} WHERE cp_ClientID = {1} AND ( cp_numEtude =0 OR cp_numEtude {2} )", numDerniereEtude, ObjGestionBDClient.DoubleLesQuotes(objClient.Code), ObjGestionBDClient.REQ_NULL)
                        ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                    End If
                Next

                ' Making the study columns NOT NULL requires that the loop above gave every row a
                ' value. A row still holding NULL makes the ALTER fail, which ends the method
                ' through the outer Catch before 8.3 is recorded.
                strRequete = "ALTER TABLE CarrieresReleves ALTER COLUMN cr_numEtude INT NOT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresPeriodes ALTER COLUMN cp_numEtude INT NOT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ' Each key is dropped before being re-added under the same name with the study
                ' number inserted as a new column. The same periods or years can then exist once
                ' per study of a client. The drop must come first because a table can have only
                ' one primary key.
                strRequete = "ALTER TABLE CarrieresPeriodes DROP CONSTRAINT PK_CarrieresPeriodes"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresPeriodes ADD CONSTRAINT PK_CarrieresPeriodes PRIMARY KEY CLUSTERED (cp_ClientID, cp_numEtude, cp_Regime, cp_DateDebut, cp_DateFin)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                strRequete = "ALTER TABLE CarrieresReleves DROP CONSTRAINT PK_CarrieresReleves"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                ' On the yearly table, the study number sits second in the new clustered key,
                ' after the year and before the regime and client.
                strRequete = "ALTER TABLE CarrieresReleves ADD CONSTRAINT PK_CarrieresReleves PRIMARY KEY CLUSTERED (cr_Annee, cr_numEtude, cr_Regime, cr_ClientID)"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2017, 7, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2017, 7, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("8.3")
            End If

            If strVersionActuelleBase < "8.4" Then
                ' The 8.4 step adds total Arrco and Agirc point columns to both career tables. It
                ' then applies the licence reset.
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_TotalPointsArrco FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresReleves ADD cr_TotalPointsAgirc FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresPeriodes ADD cp_TotalPointsArrco FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = "ALTER TABLE CarrieresPeriodes ADD cp_TotalPointsAgirc FLOAT NULL"
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2018, 9, 30), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2018, 9, 30), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("8.4")
            End If

            ' No 8.5 block exists. A base recorded as 8.4 enters this block next and is recorded
            ' as 8.6.
            If strVersionActuelleBase < "8.6" Then

                ' Every stored answer to the given question code is deleted, for all clients and
                ' studies. The code is written as a string through DoubleLesQuotes, the same
                ' helper used for client codes in the 8.3 block.
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("1442"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2019, 9, 30), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2019, 9, 30), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("8.6")
            End If

            If strVersionActuelleBase < "8.7" Then

                'Suppresssion des reponses à la 4eme indic :
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("1407"))
                ' The 8.7 step deletes the answers to three question codes, each with its own
                ' DELETE, then applies the licence reset.
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("585"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("626"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2020, 10, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2020, 10, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("8.7")
            End If

            If strVersionActuelleBase < "8.8" Then

                'Suppresssion des reponses à la 4eme indic :
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("576"))
                ' The 8.8 step deletes the answers to one question code before its licence reset.
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2020, 12, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2020, 12, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("8.8")
            End If

            If strVersionActuelleBase < "8.9" Then

                'Suppresssion des reponses à la 4eme indic :
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("573"))
                ' The 8.9 step deletes the answers to a long list of question codes, one DELETE
                ' per code. A code with no stored answers simply deletes nothing. If any DELETE
                ' throws, the remaining codes and the reset are skipped and 8.9 is not recorded.
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("883"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("1542"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("527"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("594"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("604"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("605"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("608"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("611"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("539"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("540"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("541"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("542"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("543"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("544"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("545"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("546"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("547"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("548"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("549"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("550"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("551"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("552"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("553"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("554"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("555"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("556"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("557"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("558"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("559"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("613"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("614"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("615"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("616"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("617"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("618"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("619"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("620"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("621"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("622"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("623"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("624"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ' Only after all the 8.9 deletions does the step reload the parameters and apply
                ' its licence reset.
                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2022, 12, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2022, 12, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("8.9")
            End If


            If strVersionActuelleBase < "9.0" Then

                'Suppresssion des reponses à la 4eme indic :
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("1178"))
                ' The 9.0 step deletes the answers to one question code, then applies the licence
                ' reset.
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2023, 1, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2023, 1, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("9.0")
            End If

            If strVersionActuelleBase < "9.1" Then

                'Suppresssion des reponses à la 4eme indic :
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("575"))
                ' The 9.1 step deletes the answers to three question codes, then applies the
                ' licence reset.
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("842"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("965"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2024, 1, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2024, 1, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("9.1")
            End If

            If strVersionActuelleBase < "9.2" Then

                'Suppresssion des reponses à la 4eme indic :
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("456"))
                ' The 9.2 step deletes the answers to nine question codes. They are not in numeric
                ' order, which does not matter because each DELETE is independent of the others.
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("457"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("459"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("434"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("430"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("455"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("688"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("689"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("690"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2024, 12, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2024, 12, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("9.2")
            End If

            If strVersionActuelleBase < "9.3" Then

                'Suppresssion des reponses à la 4eme indic :
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("435"))
                ' The 9.3 step deletes the answers to eight more question codes. Its licence reset
                ' writes the same date as 9.2, so a base that runs both ends with that date either
                ' way.
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("436"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("659"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("669"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("670"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("671"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("694"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("700"))
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2024, 12, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2024, 12, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("9.3")
            End If

            If strVersionActuelleBase < "9.4" Then

                'Suppresssion des reponses à la 4eme indic :
                strRequete = String.Format("DELETE FROM Reponses WHERE (rp_codeQuestion = {0})", ObjGestionBDClient.DoubleLesQuotes("1400"))
                ' The 9.4 step deletes the answers to one question code. It reuses the same reset
                ' date as 9.2 and 9.3.
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                ObjParametresClient = ParametresClient.ListeParametresClient()
                If ObjParametresClient.ValiditeMAJ <= 180 Then
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 180 ", ObjGestionBDClient.FormatDate(New Date(2024, 12, 31), GestionBD.eFormatageDate.LES_DEUX))
                Else
                    strRequete = String.Format("UPDATE ParametresClient SET pc_dateDerniereConnectionOK = {0}, pc_ValiditeMAJ = 365 ", ObjGestionBDClient.FormatDate(New Date(2024, 12, 31), GestionBD.eFormatageDate.LES_DEUX))
                End If
                ObjGestionBDClient.ExecuteRequete(strRequete, "", 30, True)

                MiseAJourVersionBase("9.4")
            End If

            ' Reached only when no block threw to the outer Catch. That includes the 3.0 and 6.6
            ' steps, whose own Try blocks catch and log their failures.
            Return True

        Catch ex As Exception
            ' Any uncaught failure is logged, and False tells the caller that the upgrade stopped
            ' partway. Blocks that finished before the failure have already called
            ' MiseAJourVersionBase, and the failing block has not.
            LoggingManager.LogException(ex, "DorvoTor.MiseAJourBase", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

#End Region 'Méthodes Publiques


End Class
