namespace TelviVel.ViewModels
{
    /// <summary>
    /// Colonnes du fichier d'import des clients (Modele_Import_Clients.xlsx) : la valeur est l'index de la colonne
    /// </summary>
    public enum eColonneImport
    {
        Civilité = 0,
        Sexe = 1,
        Nom = 2,
        Prénom = 3,
        DateNaissance = 4,
        LieuNaissance = 5,
        Adresse1 = 6,
        Adresse2 = 7,
        CodePostal = 8,
        Ville = 9,
        TéléphoneFixe = 10,
        TéléphonePortable = 11,
        TéléphoneFax = 12,
        EMail = 13,
        SiteWEB = 14,
        Société = 15,
        DateCreationSociété = 16
    }
}
