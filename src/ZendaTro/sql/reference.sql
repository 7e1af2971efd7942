-- Reference database (catalogue Dordabex): the tools' screens, questions, formulas and lookup tables,
-- with the definition of one tool, Dordabex5 (the generic calculator).

CREATE TABLE DonneesRubriques (
    dru_code INT NOT NULL PRIMARY KEY,
    dru_codeWelvovo VARCHAR(100) NULL,
    dru_typeRubrique INT NULL,
    dru_codeChp1 VARCHAR(20) NULL,
    dru_typeChp1 INT NULL,
    dru_codeChp2 VARCHAR(20) NULL,
    dru_typeChp2 INT NULL,
    dru_libelle VARCHAR(255) NULL,
    dru_valeurbrute FLOAT NULL,
    dru_datemodif DATETIME NULL,
    dru_codearbo INT NULL,
    dru_operateur INT NULL,
    dru_typeresultat INT NULL,
    dru_commentaire VARCHAR(500) NULL,
    dru_visio BIT NULL,
    dru_codeParent INT NULL,
    dru_dateRappel DATETIME NULL,
    dru_natureresultat INT NULL
)
GO
CREATE TABLE DonneesRubriqueListe (
    drl_codedruenfant INT NOT NULL,
    drl_codedruparent INT NOT NULL,
    drl_codeFormule INT NOT NULL,
    drl_ordre INT NULL,
    drl_visio VARCHAR(50) NULL
)
GO
CREATE TABLE DonneesReference (
    dr_code INT NOT NULL PRIMARY KEY,
    dr_codewelvovo VARCHAR(100) NULL,
    dr_libelle VARCHAR(255) NULL,
    dr_valText VARCHAR(500) NULL,
    dr_valNum FLOAT NULL,
    dr_nature INT NULL,
    dr_commentaire VARCHAR(500) NULL,
    dr_datemodif DATETIME NULL,
    dr_codearbo INT NULL,
    dr_dateRappel DATETIME NULL
)
GO
CREATE TABLE DonneesArborescence (
    da_code INT NOT NULL PRIMARY KEY,
    da_parent INT NULL,
    da_codewelvovo VARCHAR(100) NULL,
    da_libelle VARCHAR(255) NULL,
    da_fichier VARCHAR(255) NULL,
    da_numeroarbo INT NULL
)
GO
CREATE TABLE Questions (
    qu_code VARCHAR(20) NOT NULL PRIMARY KEY,
    qu_libelle VARCHAR(500) NULL,
    qu_aide VARCHAR(1000) NULL,
    qu_annulation BIT NULL,
    qu_typeReponse INT NULL,
    qu_reponseObligatoire BIT NULL,
    qu_codeListe INT NULL,
    qu_dateCreation DATETIME NULL,
    qu_utilCreation VARCHAR(20) NULL,
    qu_dateModif DATETIME NULL,
    qu_utilModif VARCHAR(20) NULL,
    qu_operande1 VARCHAR(50) NULL,
    qu_operande2 VARCHAR(50) NULL,
    qu_signe VARCHAR(10) NULL,
    qu_visible BIT NULL,
    qu_famille VARCHAR(1) NULL,
    qu_codeWelvovo VARCHAR(100) NULL,
    qu_noteInterne VARCHAR(500) NULL
)
GO
CREATE TABLE TypeReponseListes (
    rl_codeListe INT NOT NULL,
    rl_code INT NOT NULL,
    rl_libelleListe VARCHAR(255) NULL,
    rl_libelle VARCHAR(255) NULL,
    rl_ordre INT NULL,
    rl_annulation BIT NULL
)
GO
CREATE TABLE ObjGraphiques (
    og_codeScenario VARCHAR(20) NOT NULL,
    og_code VARCHAR(20) NOT NULL,
    og_codeQuestion VARCHAR(20) NULL,
    og_texte VARCHAR(1000) NULL,
    og_type VARCHAR(50) NULL,
    og_objetPrecedent VARCHAR(20) NULL,
    og_objetSuivant VARCHAR(20) NULL,
    og_typeInfo BIT NULL,
    og_resume VARCHAR(1000) NULL,
    og_codeFiches VARCHAR(20) NULL,
    og_condition VARCHAR(255) NULL,
    og_visibiliteFicheDordabexn BIT NULL,
    og_noteInterne VARCHAR(500) NULL,
    og_codeSousScenario VARCHAR(20) NULL,
    og_poshorizontal INT NULL,
    og_posvertical INT NULL,
    og_sizeheight INT NULL,
    og_sizewidth INT NULL,
    og_couleur INT NULL,
    og_conditionAffichage VARCHAR(20) NULL,
    og_conditionValidation VARCHAR(20) NULL,
    og_reponseParDefaut VARCHAR(20) NULL,
    og_TypeReponseDefaut INT NULL,
    og_ReponseDefautPrioritaire BIT NULL
)
GO
CREATE TABLE ObjGraphiqueFiches (
    of_codeObjetGraphique VARCHAR(20) NOT NULL,
    of_codeFiche VARCHAR(20) NOT NULL,
    of_typeFiche INT NOT NULL,
    of_codeScenario VARCHAR(20) NOT NULL,
    of_typeIcone INT NULL
)
GO
CREATE TABLE ObjGraphiquesReponseListes (
    orl_codeObjGraphique VARCHAR(20) NOT NULL,
    orl_codeScenario VARCHAR(20) NOT NULL,
    orl_codeListe INT NULL,
    orl_codeReponseListe INT NULL,
    orl_conditionAffichage VARCHAR(20) NULL
)
GO
CREATE TABLE ObjGraphiquesScenario (
    ogs_codeOnglet VARCHAR(20) NOT NULL,
    ogs_codeOngletScenario VARCHAR(20) NOT NULL,
    ogs_codeEcran VARCHAR(20) NOT NULL,
    ogs_ordre INT NULL
)
GO
CREATE TABLE Scenarii (
    sc_code VARCHAR(20) NOT NULL PRIMARY KEY,
    sc_fichierVisio VARCHAR(255) NULL,
    sc_actif BIT NULL,
    sc_libelleCourt VARCHAR(100) NULL,
    sc_dateCreation DATETIME NULL,
    sc_utilCreation VARCHAR(20) NULL,
    sc_dateModif DATETIME NULL,
    sc_utilModif VARCHAR(20) NULL,
    sc_typescenario INT NULL,
    sc_estDynamique BIT NULL
)
GO
CREATE TABLE ScenarioSousTranches (
    ss_codeScenario VARCHAR(20) NOT NULL,
    ss_codeSousTranche INT NOT NULL
)
GO
CREATE TABLE Fiches (
    fi_code VARCHAR(10) NOT NULL,
    fi_type INT NOT NULL,
    fi_codeScenario VARCHAR(20) NULL,
    fi_nom VARCHAR(255) NULL,
    fi_description VARCHAR(1000) NULL,
    fi_fichierWord VARCHAR(255) NULL,
    fi_fichierWordResume VARCHAR(255) NULL,
    fi_dateCreation DATETIME NULL,
    fi_utilCreation VARCHAR(20) NULL,
    fi_dateModif DATETIME NULL,
    fi_utilModif VARCHAR(20) NULL,
    fi_annulation BIT NULL,
    fi_planifiable BIT NULL,
    fi_contenu NTEXT NULL,
    fi_contenuHTML NTEXT NULL
)
GO
CREATE TABLE Regimes (
    reg_codeRegime VARCHAR(10) NOT NULL PRIMARY KEY,
    reg_Libelle VARCHAR(255) NULL,
    reg_Description VARCHAR(500) NULL,
    reg_GroupeID VARCHAR(10) NULL,
    reg_Ordre INT NULL,
    reg_LibelleRAM VARCHAR(255) NULL,
    reg_DonneeSalaireMoyen VARCHAR(20) NULL,
    reg_DonneeTrimestresValides VARCHAR(20) NULL,
    reg_DonneeAutresTrim VARCHAR(20) NULL,
    reg_Couleur VARCHAR(20) NULL,
    reg_QuestionFuture VARCHAR(20) NULL,
    reg_QTrimAcquisSynthese VARCHAR(20) NULL,
    reg_QTrimAAcquerirSynthese VARCHAR(20) NULL,
    reg_QTrimEquivalents VARCHAR(20) NULL,
    reg_QSAMSynthese VARCHAR(20) NULL,
    reg_QRegimeLiquide VARCHAR(20) NULL,
    reg_QRegimeComplLiquide1 VARCHAR(20) NULL,
    reg_QRegimeComplLiquide2 VARCHAR(20) NULL,
    reg_QRegimeMemeEmployeur VARCHAR(20) NULL,
    reg_QRegimeAutreEmployeur VARCHAR(20) NULL,
    reg_RubAffichage VARCHAR(20) NULL,
    reg_RubPreconisation VARCHAR(20) NULL,
    reg_RubLimite VARCHAR(20) NULL,
    reg_RubAffichageQMemeEmployeur VARCHAR(20) NULL,
    reg_RubAffichageQAutreEmployeur VARCHAR(20) NULL,
    reg_DonneeSalaireMoyenNRCO VARCHAR(20) NULL,
    reg_DonneeTrimestresValidesNRCO VARCHAR(20) NULL,
    reg_DonneeAutresTrimNRCO VARCHAR(20) NULL,
    reg_donneeAffichageReleveCarriere VARCHAR(20) NULL,
    reg_donneeAnneeFuture VARCHAR(20) NULL,
    reg_donneeProrataAnnees VARCHAR(20) NULL,
    reg_Question VARCHAR(20) NULL,
    Reg_PL BIT NULL,
    Reg_MSA BIT NULL
)
GO
CREATE TABLE RegimesCaisses (
    rc_code VARCHAR(10) NOT NULL PRIMARY KEY,
    rc_regime VARCHAR(10) NULL,
    rc_nom VARCHAR(255) NULL,
    rc_adresse1 VARCHAR(255) NULL,
    rc_adresse2 VARCHAR(255) NULL,
    rc_adresse3 VARCHAR(255) NULL,
    rc_codepostal VARCHAR(10) NULL,
    rc_ville VARCHAR(50) NULL,
    rc_telephone VARCHAR(20) NULL,
    rc_fax VARCHAR(20) NULL,
    rc_codeFamille VARCHAR(10) NULL
)
GO
CREATE TABLE RegimesFamillesCaisses (
    rf_code VARCHAR(10) NOT NULL PRIMARY KEY,
    rf_libelle VARCHAR(255) NULL,
    rf_Regime VARCHAR(10) NULL
)
GO
CREATE TABLE RegimesGroupes (
    rg_code VARCHAR(10) NOT NULL PRIMARY KEY,
    rg_libelle VARCHAR(255) NULL,
    rg_description VARCHAR(500) NULL,
    rg_QTrimAcquisSynthese VARCHAR(20) NULL,
    rg_QTrimAAcquerirSynthese VARCHAR(20) NULL,
    rg_QTrimEquivalents VARCHAR(20) NULL
)
GO
CREATE TABLE RechercheEntete (
    RE_code VARCHAR(10) NOT NULL PRIMARY KEY,
    RE_libelle VARCHAR(255) NULL,
    RE_typeValeur INT NULL,
    RE_typeref INT NULL,
    RE_ref VARCHAR(20) NULL,
    RE_typeref1 INT NULL, RE_ref1 VARCHAR(20) NULL,
    RE_typeref2 INT NULL, RE_ref2 VARCHAR(20) NULL,
    RE_typeref3 INT NULL, RE_ref3 VARCHAR(20) NULL,
    RE_typeref4 INT NULL, RE_ref4 VARCHAR(20) NULL,
    RE_typeref5 INT NULL, RE_ref5 VARCHAR(20) NULL,
    RE_typeref6 INT NULL, RE_ref6 VARCHAR(20) NULL,
    RE_typeref7 INT NULL, RE_ref7 VARCHAR(20) NULL,
    RE_typeref8 INT NULL, RE_ref8 VARCHAR(20) NULL,
    RE_typeref9 INT NULL, RE_ref9 VARCHAR(20) NULL,
    RE_typeref10 INT NULL, RE_ref10 VARCHAR(20) NULL
)
GO
CREATE TABLE RechercheValeurs (
    RV_code VARCHAR(10) NOT NULL,
    RV_Libelle VARCHAR(255) NULL,
    RV_Valeur VARCHAR(100) NULL,
    RV_Valeur1 VARCHAR(100) NULL, RV_Valeur2 VARCHAR(100) NULL, RV_Valeur3 VARCHAR(100) NULL,
    RV_Valeur4 VARCHAR(100) NULL, RV_Valeur5 VARCHAR(100) NULL, RV_Valeur6 VARCHAR(100) NULL,
    RV_Valeur7 VARCHAR(100) NULL, RV_Valeur8 VARCHAR(100) NULL, RV_Valeur9 VARCHAR(100) NULL,
    RV_Valeur10 VARCHAR(100) NULL
)
GO
CREATE TABLE TableMortalite (
    tm_annee INT NOT NULL,
    tm_age INT NOT NULL,
    tm_valeur FLOAT NULL
)
GO
CREATE TABLE SaisieTableau (
    sat_identifiant INT NOT NULL PRIMARY KEY,
    sat_libelle VARCHAR(255) NULL,
    sat_NbLignes INT NULL,
    sat_NbColonnes INT NULL,
    sat_LargeurLignesEntete INT NULL,
    sat_HauteurColonnesEntete INT NULL
)
GO
CREATE TABLE SaisieCellule (
    sac_IDTableau INT NOT NULL,
    sac_NoLigne INT NOT NULL,
    sac_NoColonne INT NOT NULL,
    sac_TitreX VARCHAR(255) NULL,
    sac_Titrey VARCHAR(255) NULL,
    sac_TitreXVisible BIT NULL,
    sac_TitreYVisible BIT NULL,
    sac_TailleX INT NULL,
    sac_TailleY INT NULL,
    sac_Type INT NULL,
    sac_IDDonnee VARCHAR(20) NULL,
    sac_IDQuestion VARCHAR(20) NULL,
    sac_AfficheLibelle BIT NULL,
    sac_AfficheAide BIT NULL,
    sac_estGroupe BIT NULL,
    sac_conditionAffichage VARCHAR(20) NULL
)
GO
CREATE TABLE Parametres (
    p_code INT NOT NULL PRIMARY KEY,
    p_cheminPrincipal VARCHAR(255) NULL,
    p_cheminFichesTechniques VARCHAR(255) NULL,
    p_cheminFichesActions VARCHAR(255) NULL,
    p_cheminFichesResumes VARCHAR(255) NULL,
    p_repertoireMAJ VARCHAR(255) NULL,
    p_versionBase VARCHAR(20) NULL,
    p_cheminDocs VARCHAR(255) NULL,
    p_majEnCours BIT NULL
)
GO
CREATE TABLE ParametresDordabex (
    ps_code INT NOT NULL PRIMARY KEY,
    ps_versionWelvovo VARCHAR(50) NULL
)
GO
CREATE TABLE ParametresEdition (
    pe_code INT NOT NULL PRIMARY KEY,
    pe_option1 VARCHAR(255) NULL,
    pe_option2 VARCHAR(255) NULL,
    pe_option3 VARCHAR(255) NULL,
    pe_option4 VARCHAR(255) NULL
)
GO
CREATE TABLE ParametresOutilsDocs (
    pod_code INT NOT NULL PRIMARY KEY,
    pod_versionWelvovo VARCHAR(50) NULL
)
GO
CREATE TABLE ParametresXpeo (
    px_code INT NOT NULL PRIMARY KEY,
    px_esperanceH INT NULL,
    px_esperanceF INT NULL,
    px_installation INT NULL,
    px_plenitude INT NULL,
    px_finCarriere INT NULL,
    px_retraite INT NULL,
    px_t1_st1 INT NULL, px_t1_st2 INT NULL,
    px_t2_st1 INT NULL, px_t2_st2 INT NULL, px_t2_st3 INT NULL,
    px_t3_st1 INT NULL, px_t3_st2 INT NULL,
    px_t4_st1 INT NULL, px_t4_st2 INT NULL, px_t4_st3 INT NULL,
    px_versionWelvovo VARCHAR(50) NULL
)
GO

-- Settings rows.
INSERT INTO Parametres (p_code, p_cheminPrincipal, p_versionBase, p_majEnCours) VALUES (1, '', '1.0', 0)
GO
INSERT INTO ParametresDordabex (ps_code, ps_versionWelvovo) VALUES (1, '5.0')
GO

-- Tool Dordabex5: the tool object (scenario type 10, OBJET), its simulation (9, a tab set) and its question
-- screens (5, SolEcranPermanent, listed first in the study's menu; 6, SolEcranAnnuel, after them): each belongs to the simulation (og_codeSousScenario SIM5), where the program looks
-- for the screens of the chosen study, and the objects follow each other (og_objetSuivant) up to the results.
INSERT INTO Scenarii (sc_code, sc_libelleCourt, sc_actif, sc_typescenario, sc_estDynamique, sc_dateCreation, sc_utilCreation)
VALUES ('Dordabex5', 'Calculateur générique', 1, 10, 0, '20240105 09:00:00', 'admin')
GO
INSERT INTO Scenarii (sc_code, sc_libelleCourt, sc_actif, sc_typescenario, sc_estDynamique, sc_dateCreation, sc_utilCreation)
VALUES ('SIM5', 'Simulation', 1, 9, 0, '20240105 09:00:00', 'admin')
GO
INSERT INTO Scenarii (sc_code, sc_libelleCourt, sc_actif, sc_typescenario, sc_estDynamique, sc_dateCreation, sc_utilCreation)
VALUES ('ECR5', 'Situation du client', 1, 5, 0, '20240105 09:00:00', 'admin')
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_texte, og_type, og_objetPrecedent, og_objetSuivant, og_typeInfo, og_codeFiches, og_visibiliteFicheDordabexn, og_codeSousScenario, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('Dordabex5', '1', 'Calculateur générique', 'Logiciel', NULL, '2', 0, 'Dordabex5', 0, 'Dordabex5', 0, 0, 0, 0)
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_texte, og_type, og_objetPrecedent, og_objetSuivant, og_typeInfo, og_codeFiches, og_visibiliteFicheDordabexn, og_codeSousScenario, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('Dordabex5', '2', 'Simulation', 'Simulation', '1', '3', 0, 'SIM5', 0, 'Dordabex5', 0, 0, 0, 0)
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_texte, og_type, og_objetPrecedent, og_objetSuivant, og_typeInfo, og_codeFiches, og_visibiliteFicheDordabexn, og_codeSousScenario, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('Dordabex5', '3', 'Situation du client', 'Ecran', '2', '5', 0, 'ECR5', 0, 'SIM5', 0, 0, 0, 0)
GO
INSERT INTO ObjGraphiquesScenario (ogs_codeOnglet, ogs_codeOngletScenario, ogs_codeEcran, ogs_ordre) VALUES ('2', 'Dordabex5', 'ECR5', 1)
GO

-- The screen's controls: four questions of different answer types.
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_codeQuestion, og_texte, og_type, og_typeInfo, og_visibiliteFicheDordabexn, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('ECR5', '10', '101', 'Revenu annuel', 'QuestionValeur', 0, 0, 20, 20, 20, 300)
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_codeQuestion, og_texte, og_type, og_typeInfo, og_visibiliteFicheDordabexn, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('ECR5', '11', '102', 'Âge', 'QuestionValeur', 0, 0, 20, 50, 20, 300)
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_codeQuestion, og_texte, og_type, og_typeInfo, og_visibiliteFicheDordabexn, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('ECR5', '12', '103', 'Situation familiale', 'QuestionListe', 0, 0, 20, 80, 20, 300)
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_codeQuestion, og_texte, og_type, og_typeInfo, og_visibiliteFicheDordabexn, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('ECR5', '13', '104', 'Épargne annuelle', 'QuestionValeur', 0, 0, 20, 110, 20, 300)
GO
INSERT INTO ObjGraphiquesReponseListes (orl_codeObjGraphique, orl_codeScenario, orl_codeListe, orl_codeReponseListe) VALUES ('12', 'ECR5', 1, 1)
GO
INSERT INTO ObjGraphiquesReponseListes (orl_codeObjGraphique, orl_codeScenario, orl_codeListe, orl_codeReponseListe) VALUES ('12', 'ECR5', 1, 2)
GO

-- The tool's results screen (8, SolEcranRapports), reached from its "Editions" object, with two checkable editions:
-- the study report in Word and the study table in Excel (fiches of type 5, RapportDordabex; templates in Dordabex/Donnees/).
INSERT INTO Scenarii (sc_code, sc_libelleCourt, sc_actif, sc_typescenario, sc_estDynamique, sc_dateCreation, sc_utilCreation)
VALUES ('RES5', 'Résultats', 1, 8, 0, '20240105 09:00:00', 'admin')
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_texte, og_type, og_objetPrecedent, og_objetSuivant, og_typeInfo, og_codeFiches, og_visibiliteFicheDordabexn, og_noteInterne, og_codeSousScenario, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('Dordabex5', '4', 'Résultats', 'Editions', '6', NULL, 0, 'RES5', 0, 'EDITIONS', 'SIM5', 0, 0, 0, 0)
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_texte, og_type, og_typeInfo, og_visibiliteFicheDordabexn, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('RES5', '20', 'Rapport d''étude (Word)', 'Edition', 1, 0, 20, 40, 60, 400)
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_texte, og_type, og_typeInfo, og_visibiliteFicheDordabexn, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('RES5', '21', 'Tableau d''étude (Excel)', 'Edition', 1, 0, 20, 110, 60, 400)
GO
INSERT INTO Fiches (fi_code, fi_type, fi_codeScenario, fi_nom, fi_fichierWord, fi_dateCreation, fi_utilCreation, fi_annulation, fi_planifiable)
VALUES ('RAP5', 5, 'RES5', 'Rapport d''étude', 'Rapport_Dordabex5.docx', '20240105 09:00:00', 'admin', 0, 0)
GO
INSERT INTO Fiches (fi_code, fi_type, fi_codeScenario, fi_nom, fi_fichierWord, fi_dateCreation, fi_utilCreation, fi_annulation, fi_planifiable)
VALUES ('TAB5', 5, 'RES5', 'Tableau d''étude', 'Tableau_Dordabex5.xlsx', '20240105 09:00:00', 'admin', 0, 0)
GO
INSERT INTO ObjGraphiqueFiches (of_codeObjetGraphique, of_codeFiche, of_typeFiche, of_codeScenario) VALUES ('20', 'RAP5', 5, 'RES5')
GO
INSERT INTO ObjGraphiqueFiches (of_codeObjetGraphique, of_codeFiche, of_typeFiche, of_codeScenario) VALUES ('21', 'TAB5', 5, 'RES5')
GO

INSERT INTO Questions (qu_code, qu_libelle, qu_annulation, qu_typeReponse, qu_reponseObligatoire, qu_codeListe, qu_visible, qu_famille, qu_codeWelvovo, qu_dateCreation, qu_utilCreation)
VALUES ('101', 'Revenu annuel', 0, 4, 1, 0, 1, 'C', 'GEN_REVENU', '20240105 09:00:00', 'admin')
GO
INSERT INTO Questions (qu_code, qu_libelle, qu_annulation, qu_typeReponse, qu_reponseObligatoire, qu_codeListe, qu_visible, qu_famille, qu_codeWelvovo, qu_dateCreation, qu_utilCreation)
VALUES ('102', 'Âge', 0, 2, 1, 0, 1, 'C', '102', '20240105 09:00:00', 'admin')
GO
INSERT INTO Questions (qu_code, qu_libelle, qu_annulation, qu_typeReponse, qu_reponseObligatoire, qu_codeListe, qu_visible, qu_famille, qu_codeWelvovo, qu_dateCreation, qu_utilCreation)
VALUES ('103', 'Situation familiale', 0, 6, 0, 1, 1, 'C', 'GEN_SITUATION', '20240105 09:00:00', 'admin')
GO
INSERT INTO Questions (qu_code, qu_libelle, qu_annulation, qu_typeReponse, qu_reponseObligatoire, qu_codeListe, qu_visible, qu_famille, qu_codeWelvovo, qu_dateCreation, qu_utilCreation)
VALUES ('104', 'Épargne annuelle', 0, 4, 0, 0, 1, 'C', 'GEN_EPARGNE', '20240105 09:00:00', 'admin')
GO
INSERT INTO TypeReponseListes (rl_codeListe, rl_code, rl_libelleListe, rl_libelle, rl_ordre, rl_annulation) VALUES (1, 1, 'Situation familiale', 'Célibataire', 1, 0)
GO
INSERT INTO TypeReponseListes (rl_codeListe, rl_code, rl_libelleListe, rl_libelle, rl_ordre, rl_annulation) VALUES (1, 2, 'Situation familiale', 'Marié', 2, 0)
GO

-- A constant, a lookup table and the formulas that compute from the answers
-- (operands: 1 question, 2 rubrique, 3 value, 4 donnee, 5 lookup; operators: 1 +, 3 x, 5 >, 13 if, 14 result):
-- 1001 = revenu (101) + epargne (104);
-- 1002 = the result of its if 1008: if 1001 > the ceiling (donnee 1) then 1 (1005) else 0 (1006), through its condition 1004
-- (the calculator keeps the result of a result rubrique, not that of an if);
-- 1003 = the rate looked up by age (102) x 1.
INSERT INTO DonneesReference (dr_code, dr_codewelvovo, dr_libelle, dr_valNum, dr_nature, dr_datemodif)
VALUES (1, 'GEN_PLAFOND', 'Plafond annuel', 46368, 1, '20240105 09:00:00')
GO
INSERT INTO RechercheEntete (RE_code, RE_libelle, RE_typeValeur, RE_typeref1, RE_ref1) VALUES ('1', 'Taux selon l''âge', 3, 1, '<=102')
GO
INSERT INTO RechercheValeurs (RV_code, RV_Libelle, RV_Valeur, RV_Valeur1) VALUES ('1', 'jusqu''à 39 ans', '1.5', '0')
GO
INSERT INTO RechercheValeurs (RV_code, RV_Libelle, RV_Valeur, RV_Valeur1) VALUES ('1', 'de 40 à 59 ans', '2.5', '40')
GO
INSERT INTO RechercheValeurs (RV_code, RV_Libelle, RV_Valeur, RV_Valeur1) VALUES ('1', 'à partir de 60 ans', '3.5', '60')
GO
INSERT INTO DonneesRubriques (dru_code, dru_codeWelvovo, dru_typeRubrique, dru_codeChp1, dru_typeChp1, dru_codeChp2, dru_typeChp2, dru_libelle, dru_valeurbrute, dru_operateur, dru_typeresultat, dru_codeParent, dru_natureresultat, dru_visio, dru_datemodif)
VALUES (1001, 'GEN_TOTAL', 1, '101', 1, '104', 1, 'Revenu et épargne', 0, 1, 1, 0, 0, 0, '20240105 09:00:00')
GO
INSERT INTO DonneesRubriques (dru_code, dru_codeWelvovo, dru_typeRubrique, dru_codeChp1, dru_typeChp1, dru_codeChp2, dru_typeChp2, dru_libelle, dru_valeurbrute, dru_operateur, dru_typeresultat, dru_codeParent, dru_natureresultat, dru_visio, dru_datemodif)
VALUES (1002, 'GEN_DEPASSE_PLAFOND', 2, NULL, 7, NULL, 7, 'Total au-dessus du plafond', 0, 14, 3, 0, 0, 0, '20240105 09:00:00')
GO
INSERT INTO DonneesRubriques (dru_code, dru_codeWelvovo, dru_typeRubrique, dru_codeChp1, dru_typeChp1, dru_codeChp2, dru_typeChp2, dru_libelle, dru_valeurbrute, dru_operateur, dru_typeresultat, dru_codeParent, dru_natureresultat, dru_visio, dru_datemodif)
VALUES (1008, 'GEN_DEPASSE_TEST', 1, NULL, 7, NULL, 7, 'Si total > plafond', 0, 13, 3, 1002, 0, 0, '20240105 09:00:00')
GO
INSERT INTO DonneesRubriques (dru_code, dru_codeWelvovo, dru_typeRubrique, dru_codeChp1, dru_typeChp1, dru_codeChp2, dru_typeChp2, dru_libelle, dru_valeurbrute, dru_operateur, dru_typeresultat, dru_codeParent, dru_natureresultat, dru_visio, dru_datemodif)
VALUES (1003, 'GEN_TAUX', 1, '1', 5, NULL, 3, 'Taux selon l''âge', 1, 3, 4, 0, 0, 0, '20240105 09:00:00')
GO
INSERT INTO DonneesRubriques (dru_code, dru_codeWelvovo, dru_typeRubrique, dru_codeChp1, dru_typeChp1, dru_codeChp2, dru_typeChp2, dru_libelle, dru_valeurbrute, dru_operateur, dru_typeresultat, dru_codeParent, dru_natureresultat, dru_visio, dru_datemodif)
VALUES (1004, 'GEN_DEPASSE_SI', 1, '1001', 2, '1', 4, 'Total > plafond', 0, 5, 3, 1008, 0, 0, '20240105 09:00:00')
GO
INSERT INTO DonneesRubriques (dru_code, dru_codeWelvovo, dru_typeRubrique, dru_codeChp1, dru_typeChp1, dru_codeChp2, dru_typeChp2, dru_libelle, dru_valeurbrute, dru_operateur, dru_typeresultat, dru_codeParent, dru_natureresultat, dru_visio, dru_datemodif)
VALUES (1005, 'GEN_DEPASSE_OUI', 1, '1', 3, NULL, 3, 'Oui', 0, 1, 3, 1004, 0, 0, '20240105 09:00:00')
GO
INSERT INTO DonneesRubriques (dru_code, dru_codeWelvovo, dru_typeRubrique, dru_codeChp1, dru_typeChp1, dru_codeChp2, dru_typeChp2, dru_libelle, dru_valeurbrute, dru_operateur, dru_typeresultat, dru_codeParent, dru_natureresultat, dru_visio, dru_datemodif)
VALUES (1006, 'GEN_DEPASSE_SINON', 1, '0', 3, NULL, 3, 'Sinon', 0, 1, 3, 1008, 0, 0, '20240105 09:00:00')
GO
INSERT INTO DonneesRubriqueListe (drl_codedruenfant, drl_codedruparent, drl_codeFormule, drl_ordre) VALUES (1008, 1002, 1002, 1)
GO
INSERT INTO DonneesRubriqueListe (drl_codedruenfant, drl_codedruparent, drl_codeFormule, drl_ordre) VALUES (1004, 1008, 1002, 1)
GO
INSERT INTO DonneesRubriqueListe (drl_codedruenfant, drl_codedruparent, drl_codeFormule, drl_ordre) VALUES (1006, 1008, 1002, 2)
GO
INSERT INTO DonneesRubriqueListe (drl_codedruenfant, drl_codedruparent, drl_codeFormule, drl_ordre) VALUES (1005, 1004, 1002, 1)
GO

-- The input table of mode 4: two rows (the two amounts), one column of values; sizes are percentages of the table's size.
INSERT INTO SaisieTableau (sat_identifiant, sat_libelle, sat_NbLignes, sat_NbColonnes, sat_LargeurLignesEntete, sat_HauteurColonnesEntete)
VALUES (1, 'Revenus et épargne', 2, 1, 40, 10)
GO
INSERT INTO SaisieCellule (sac_IDTableau, sac_NoLigne, sac_NoColonne, sac_TitreX, sac_Titrey, sac_TitreXVisible, sac_TitreYVisible, sac_TailleX, sac_TailleY, sac_Type, sac_IDDonnee, sac_IDQuestion, sac_AfficheLibelle, sac_AfficheAide, sac_estGroupe)
VALUES (1, 1, 1, 'Revenu annuel', 'Montant', 1, 1, 30, 10, 1, NULL, '101', 0, 0, 0)
GO
INSERT INTO SaisieCellule (sac_IDTableau, sac_NoLigne, sac_NoColonne, sac_TitreX, sac_Titrey, sac_TitreXVisible, sac_TitreYVisible, sac_TailleX, sac_TailleY, sac_Type, sac_IDDonnee, sac_IDQuestion, sac_AfficheLibelle, sac_AfficheAide, sac_estGroupe)
VALUES (1, 2, 1, 'Épargne annuelle', 'Montant', 1, 1, 30, 10, 1, NULL, '104', 0, 0, 0)
GO

-- The schemes the code reads by key. LURA (the aligned schemes' single settlement): saving an answer compares its
-- question with LURA's SAM synthesis question (106, filled by the career statement, on no screen). RG (the general
-- scheme) heads the career statement and is the cumulating scheme of the cumul screen: its "same employer" question
-- (105), its recommendation rubrique (1007: the message of donnee 2) and its cap rubrique (1001, revenue + savings),
-- which the cumul keeps in donnee 1095; its career statement keeps its total of quarters in donnee 3.
INSERT INTO Questions (qu_code, qu_libelle, qu_annulation, qu_typeReponse, qu_reponseObligatoire, qu_codeListe, qu_visible, qu_famille, qu_codeWelvovo, qu_dateCreation, qu_utilCreation)
VALUES ('105', 'Reprise d''activité chez le même employeur', 0, 10, 0, 0, 1, 'C', 'CER_MEME_EMPLOYEUR', '20240105 09:00:00', 'admin')
GO
INSERT INTO Questions (qu_code, qu_libelle, qu_annulation, qu_typeReponse, qu_reponseObligatoire, qu_codeListe, qu_visible, qu_famille, qu_codeWelvovo, qu_dateCreation, qu_utilCreation)
VALUES ('106', 'Salaire annuel moyen', 0, 4, 0, 0, 1, 'C', 'LURA_SAM', '20240105 09:00:00', 'admin')
GO
INSERT INTO DonneesReference (dr_code, dr_codewelvovo, dr_libelle, dr_valText, dr_valNum, dr_nature, dr_datemodif)
VALUES (2, 'CER_MESSAGE', 'Message du cumul', 'Cumul intégral possible', 0, 5, '20240105 09:00:00')
GO
INSERT INTO DonneesReference (dr_code, dr_codewelvovo, dr_libelle, dr_valNum, dr_nature, dr_datemodif)
VALUES (1095, 'CER_PLAFOND', 'Plafond du cumul', 0, 1, '20240105 09:00:00')
GO
INSERT INTO DonneesReference (dr_code, dr_codewelvovo, dr_libelle, dr_valNum, dr_nature, dr_datemodif)
VALUES (3, 'RG_TRIMESTRES', 'Trimestres validés au régime général', 0, 3, '20240105 09:00:00')
GO
INSERT INTO DonneesRubriques (dru_code, dru_codeWelvovo, dru_typeRubrique, dru_codeChp1, dru_typeChp1, dru_codeChp2, dru_typeChp2, dru_libelle, dru_valeurbrute, dru_operateur, dru_typeresultat, dru_codeParent, dru_natureresultat, dru_visio, dru_datemodif)
VALUES (1007, 'CER_PRECONISATION', 1, '2', 4, '0', 3, 'Préconisation du cumul', 0, 1, 1, 0, 0, 0, '20240105 09:00:00')
GO
INSERT INTO Regimes (reg_codeRegime, reg_Libelle, reg_Ordre, reg_QRegimeMemeEmployeur, reg_RubPreconisation, reg_RubLimite, reg_DonneeTrimestresValides)
VALUES ('RG', 'Régime général', 1, '105', '1007', '1001', '3')
GO
INSERT INTO Regimes (reg_codeRegime, reg_Libelle, reg_Ordre, reg_QSAMSynthese)
VALUES ('LURA', 'Régimes alignés (LURA)', 2, '106')
GO

-- The yearly tables of the career statement (RV_Valeur1 the year, RV_Valeur the value, in the program's French number
-- format): the revaluation coefficient of a year's salary (15: 1, the salary as earned), the year's social security
-- ceiling (16) and the salary that validates one quarter (30: 150 hours at the minimum wage).
INSERT INTO RechercheEntete (RE_code, RE_libelle) VALUES ('15', 'Coefficient de revalorisation'), ('16', 'Plafond annuel de la sécurité sociale'), ('30', 'Salaire validant un trimestre')
GO
INSERT INTO RechercheValeurs (RV_code, RV_Valeur1, RV_Valeur) VALUES ('15', '2014', '1'), ('15', '2015', '1'), ('15', '2016', '1'), ('15', '2017', '1'),
('15', '2018', '1'), ('15', '2019', '1'), ('15', '2020', '1'), ('15', '2021', '1'), ('15', '2022', '1'), ('15', '2023', '1'), ('15', '2024', '1'), ('15', '2025', '1'),
('16', '2014', '37548'), ('16', '2015', '38040'), ('16', '2016', '38616'), ('16', '2017', '39228'), ('16', '2018', '39732'), ('16', '2019', '40524'),
('16', '2020', '41136'), ('16', '2021', '41136'), ('16', '2022', '41136'), ('16', '2023', '43992'), ('16', '2024', '46368'), ('16', '2025', '47100'),
('30', '2014', '1429,5'), ('30', '2015', '1441,5'), ('30', '2016', '1450,5'), ('30', '2017', '1464'), ('30', '2018', '1482'), ('30', '2019', '1504,5'),
('30', '2020', '1522,5'), ('30', '2021', '1537,5'), ('30', '2022', '1585,5'), ('30', '2023', '1690,5'), ('30', '2024', '1747,5'), ('30', '2025', '1782')
GO

-- The cumul screen (6, SolEcranAnnuel), listed after the study's permanent data (ECR5, the career tab set): the table
-- of the schemes, which lays each scheme's questions on its row (RG's "same employer" box); 436 high with its two rows.
-- The study's object 5 gives the menu entry's Tag its text, which Menu_Click splits on "-": that text holds no hyphen.
INSERT INTO Scenarii (sc_code, sc_libelleCourt, sc_actif, sc_typescenario, sc_estDynamique, sc_dateCreation, sc_utilCreation)
VALUES ('CER5', 'Cumul emploi-retraite', 1, 6, 0, '20240105 09:00:00', 'admin')
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_texte, og_type, og_objetPrecedent, og_objetSuivant, og_typeInfo, og_codeFiches, og_visibiliteFicheDordabexn, og_codeSousScenario, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('Dordabex5', '5', 'Cumul emploi retraite', 'Ecran', '3', '6', 0, 'CER5', 0, 'SIM5', 0, 0, 0, 0)
GO
INSERT INTO ObjGraphiquesScenario (ogs_codeOnglet, ogs_codeOngletScenario, ogs_codeEcran, ogs_ordre) VALUES ('2', 'Dordabex5', 'CER5', 2)
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_texte, og_type, og_typeInfo, og_visibiliteFicheDordabexn, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('CER5', '30', 'Cumul emploi-retraite', 'CumulEmploiRetraite', 0, 0, 20, 20, 436, 680)
GO

-- The full-rate date (question 1243, a date), asked on the study's first screen: the career statement runs up to its year.
INSERT INTO Questions (qu_code, qu_libelle, qu_annulation, qu_typeReponse, qu_reponseObligatoire, qu_codeListe, qu_visible, qu_famille, qu_codeWelvovo, qu_dateCreation, qu_utilCreation)
VALUES ('1243', 'Date de départ à taux plein', 0, 5, 0, 0, 1, 'C', 'DATE_TAUX_PLEIN', '20240105 09:00:00', 'admin')
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_codeQuestion, og_texte, og_type, og_typeInfo, og_visibiliteFicheDordabexn, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('ECR5', '14', '1243', 'Date de départ à taux plein', 'QuestionValeur', 0, 0, 20, 140, 20, 300)
GO

-- The career tab set (an Onglet, chained after the cumul screen; the menu lists it with the permanent data, after ECR5):
-- its one tab shows the screen REL5 (9, SolEcranOnglets), which holds the general scheme's career statement.
-- REL5 is also one of the tool's screens (object 7, off the chain), where the screen reader finds it by its code.
INSERT INTO Scenarii (sc_code, sc_libelleCourt, sc_actif, sc_typescenario, sc_estDynamique, sc_dateCreation, sc_utilCreation)
VALUES ('REL5', 'Relevé de carrière', 1, 9, 0, '20240105 09:00:00', 'admin')
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_texte, og_type, og_objetPrecedent, og_objetSuivant, og_typeInfo, og_visibiliteFicheDordabexn, og_codeSousScenario, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('Dordabex5', '6', 'Carrière', 'Onglet', '5', '4', 0, 0, 'SIM5', 0, 0, 0, 0)
GO
INSERT INTO ObjGraphiquesScenario (ogs_codeOnglet, ogs_codeOngletScenario, ogs_codeEcran, ogs_ordre) VALUES ('6', 'Dordabex5', 'REL5', 1)
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_texte, og_type, og_typeInfo, og_codeFiches, og_visibiliteFicheDordabexn, og_codeSousScenario, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('Dordabex5', '7', 'Relevé de carrière', 'Ecran', 0, 'REL5', 0, 'SIM5', 0, 0, 0, 0)
GO
INSERT INTO ObjGraphiques (og_codeScenario, og_code, og_texte, og_type, og_typeInfo, og_visibiliteFicheDordabexn, og_poshorizontal, og_posvertical, og_sizeheight, og_sizewidth)
VALUES ('REL5', '40', 'RG', 'ReleveCarrieres', 0, 0, 0, 0, 564, 818)
GO
