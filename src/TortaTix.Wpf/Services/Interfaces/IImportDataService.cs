/*
 * Declares a data import whose Extract methods return nothing. Their output can be read only
 * through the settable lists of clients, users, responses and career years. IsFirstImport reports
 * a bool about the software parameters, and OnContinue is a settable flag shared across the run.
 */
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Messages;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Messaging;
using System.Collections.Generic;
using System.Windows;
using CsvHelper;
using CsvHelper.Configuration;

namespace TortaTix.Wpf.Services.Interfaces
{
    public interface IImportDataService
    {
        bool OnContinue { get; set; }

        List<Client> ListClients { get; set; }
        List<User> ListUsers { get; set; }
        List<Reponse> ListReponses { get; set; }
        List<AnneeCarriere> ListAnneeCarriere { get; set; }

        void ExtractClients();

        void ExtractParametresClient();

        void ExtractReponses();
        void ExtractEtudes();

        /// <summary>
        /// Methode permettant de savoir si les parametres du logiciel sont ceux du premier import
        /// </summary>
        bool IsFirstImport();

        void ImportDatas();

    }
}
