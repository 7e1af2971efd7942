using System.IO;
using System.Linq;
using System.Windows;
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.ViewModels;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf
{
    /// <summary>
    /// Démarrage : mise à jour de la base, Locator, DemarrageViewModel sur la fenêtre principale, page de connexion (ConnexionViewModel) ;
    /// après la connexion la fenêtre passe à ViewModelLocator.MainWindowVM.
    /// </summary>
    public partial class App
    {
        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);
            SQLitePCL.raw.SetProvider(new SQLitePCL.SQLite3Provider_e_sqlite3());
            Directory.CreateDirectory(PathRapports);
            using (var contexte = new BaseWelvovoContext(DbPath, PWord))
                DataBaseHelper.UpdateDataBase(contexte);
            using (var unitOfWork = new UnitOfWork())
                InsightHelper = new ApplicationInsightHelper(unitOfWork.Parametres.GetAll().FirstOrDefault()?.CodeClientWelvovo);
            Resources.Add("Locator", new ViewModelLocator());
            var fenetre = new MainWindow { DataContext = ViewModelLocator.DemarrageVM };
            MainWindow = fenetre;
            fenetre.Show();
            NavigationService.Instance.Navigate(typeof(TortaTix.Wpf.Views.Pages.Connexion), null, false);
        }
    }
}
