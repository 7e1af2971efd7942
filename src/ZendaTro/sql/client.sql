-- Client database (catalogue WelvovoClient) at version 1.8, the version from which
-- DorvoTor.MiseAJourBaseClient brings it up to date (its first step is 1.9).
-- Tables and columns the code reads and writes, less those the migrations add.

CREATE TABLE ParametresClient (
    pc_code INT NOT NULL,
    pc_versionBase VARCHAR(10) NULL,
    pc_cheminPrincipal VARCHAR(255) NULL,
    pc_cheminFichesActions VARCHAR(255) NULL
)
GO
CREATE TABLE Utilisateurs (
    ut_login VARCHAR(20) NOT NULL,
    ut_nom VARCHAR(50) NULL,
    ut_prenom VARCHAR(50) NULL,
    ut_prenomNom VARCHAR(100) NULL,
    ut_annulation BIT NULL,
    ut_mdp VARCHAR(20) NULL,
    ut_cabinet VARCHAR(100) NULL,
    ut_logo VARCHAR(255) NULL,
    ut_signature VARCHAR(255) NULL,
    ut_dateCreation DATETIME NULL,
    ut_utilCreation VARCHAR(20) NULL,
    ut_dateModif DATETIME NULL,
    ut_utilModif VARCHAR(20) NULL
)
GO
CREATE TABLE Clients (
    cl_code VARCHAR(20) NOT NULL,
    cl_annulation BIT NULL,
    cl_nom VARCHAR(50) NULL,
    cl_prenom VARCHAR(50) NULL,
    cl_civilite VARCHAR(20) NULL,
    cl_adresse VARCHAR(255) NULL,
    cl_adresse2 VARCHAR(255) NULL,
    cl_ville VARCHAR(50) NULL,
    cl_codePostal VARCHAR(10) NULL,
    cl_dateNaissance DATETIME NULL,
    cl_lieuNaissance VARCHAR(50) NULL,
    cl_telephone VARCHAR(20) NULL,
    cl_portable VARCHAR(20) NULL,
    cl_fax VARCHAR(20) NULL,
    cl_pays VARCHAR(50) NULL,
    cl_email VARCHAR(100) NULL,
    cl_web VARCHAR(100) NULL,
    cl_dateCreation DATETIME NULL,
    cl_utilCreation VARCHAR(20) NULL,
    cl_dateModif DATETIME NULL,
    cl_utilModif VARCHAR(20) NULL,
    cl_dateDerniereEtude DATETIME NULL,
    cl_societe VARCHAR(100) NULL,
    cl_dateCreationSociete DATETIME NULL,
    cl_sexe BIT NULL
)
GO
CREATE TABLE Etudes (
    et_codeClient VARCHAR(20) NOT NULL,
    et_numero INT NOT NULL,
    et_date DATETIME NULL,
    et_commentaire VARCHAR(255) NULL,
    et_utilisateur VARCHAR(20) NULL,
    et_fichierRapport VARCHAR(255) NULL,
    et_enCours BIT NULL,
    et_demarree BIT NULL,
    et_numeroTranche INT NULL,
    et_numeroSousTranche INT NULL,
    et_codeSousTranche VARCHAR(20) NULL
)
GO
CREATE TABLE EtudeScenarii (
    es_codeScenario VARCHAR(20) NOT NULL,
    es_codeClient VARCHAR(20) NOT NULL,
    es_numeroEtude INT NOT NULL
)
GO
CREATE TABLE Reponses (
    rp_codeQuestion VARCHAR(20) NOT NULL,
    rp_codeClient VARCHAR(20) NOT NULL,
    rp_numeroEtude INT NOT NULL,
    rp_reponse VARCHAR(255) NULL,
    rp_commentaire VARCHAR(255) NULL,
    rp_dateCreation DATETIME NULL,
    rp_utilCreation VARCHAR(20) NULL,
    rp_imprimeCommentaire BIT NULL
)
GO
CREATE TABLE Actions (
    ac_codeScenario VARCHAR(20) NOT NULL,
    ac_codeClient VARCHAR(20) NOT NULL,
    ac_numeroEtude INT NOT NULL,
    ac_codeFiche VARCHAR(10) NOT NULL,
    ac_typeFiche INT NOT NULL,
    ac_codeScenarioPere VARCHAR(20) NOT NULL,
    ac_codeScenarioOrigine VARCHAR(20) NOT NULL,
    ac_commentaire VARCHAR(255) NULL,
    ac_dateCreation DATETIME NULL,
    ac_utilCreation VARCHAR(20) NULL,
    ac_planification INT NULL,
    ac_imprimeCommentaire BIT NULL
)
GO
CREATE TABLE PointsCDV (
    pt_numeroEtude INT NOT NULL,
    pt_codeClient VARCHAR(20) NOT NULL,
    pt_numCourbe INT NOT NULL,
    pt_numPoint INT NOT NULL,
    pt_x FLOAT NULL,
    pt_y FLOAT NULL
)
GO
CREATE TABLE ParametresEdition (
    pe_code INT NOT NULL,
    pe_option1 VARCHAR(255) NULL,
    pe_option2 VARCHAR(255) NULL,
    pe_option3 VARCHAR(255) NULL,
    pe_option4 VARCHAR(255) NULL
)
GO
CREATE TABLE ParametresXpeo (
    px_code INT NOT NULL,
    px_esperanceH INT NULL,
    px_esperanceF INT NULL,
    px_installation INT NULL,
    px_plenitude INT NULL,
    px_finCarriere INT NULL,
    px_retraite INT NULL
)
GO

-- The data: the settings row and one adviser. The migrations add the three profiles.
INSERT INTO ParametresClient (pc_code, pc_versionBase, pc_cheminPrincipal, pc_cheminFichesActions)
VALUES (1, '1.8', '', '')
GO
INSERT INTO Utilisateurs (ut_login, ut_nom, ut_prenom, ut_prenomNom, ut_annulation, ut_mdp, ut_cabinet, ut_dateCreation, ut_utilCreation)
VALUES ('conseil', 'Martin', 'Claire', 'Claire Martin', 0, 'secret', 'Cabinet Martin', '20240105 09:00:00', 'admin')
GO
