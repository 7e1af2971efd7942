/*
 * Contract for the data service that view models receive through their constructors. It covers the
 * current user, web-service setup and access, information lists, a connection check, and two
 * asynchronous calls returning a string and a bool.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using TelviVel.Model;
using TelviVel.sitewelvovo;
using TortaTix.Wpf.Model;

namespace TelviVel.Services
{
    public interface IDataService
    {
        UtilisateurModel GetUtilisateur();
        bool InitWS();
        Service1 GetWebService();
        IEnumerable<string> GetInfos();
        IEnumerable<ClubItem> GetClubItems();
        IEnumerable<MajInfo> GetMajInfos(Version versionMaj);
        bool CheckConnection();
        Task<string> RecupererInfoCompteClientAsync(string Test);
        Task<bool> MAJInfoInstallClient();
    }
}
