using System.CodeDom.Compiler;
using System.Diagnostics;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Threading.Tasks;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.ServiceWelvovoClients
{
    [GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [DebuggerStepThrough()]
    public class ServiceWelvovoClientsClient : ClientBase<IServiceWelvovoClients>, IServiceWelvovoClients
    {
        public ServiceWelvovoClientsClient()
        {
        }

        public ServiceWelvovoClientsClient(string endpointConfigurationName) : base(endpointConfigurationName)
        {
        }

        public ServiceWelvovoClientsClient(string endpointConfigurationName, string remoteAddress) : base(endpointConfigurationName, remoteAddress)
        {
        }

        public ServiceWelvovoClientsClient(string endpointConfigurationName, EndpointAddress remoteAddress) : base(endpointConfigurationName, remoteAddress)
        {
        }

        public ServiceWelvovoClientsClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public System.Version ObtenirVersionMajDispo(string codeClient, string mdp)
        {
            return Channel.ObtenirVersionMajDispo(codeClient, mdp);
        }

        public System.Threading.Tasks.Task<System.Version> ObtenirVersionMajDispoAsync(string codeClient, string mdp)
        {
            return Channel.ObtenirVersionMajDispoAsync(codeClient, mdp);
        }

        public System.Version ObtenirVersionMajDisponible(string codeClient, string mdp, bool versionEnTest)
        {
            return Channel.ObtenirVersionMajDisponible(codeClient, mdp, versionEnTest);
        }

        public System.Threading.Tasks.Task<System.Version> ObtenirVersionMajDisponibleAsync(string codeClient, string mdp, bool versionEnTest)
        {
            return Channel.ObtenirVersionMajDisponibleAsync(codeClient, mdp, versionEnTest);
        }

        public System.Version ObtenirVersionVNextMajDispo(string codeClient, string mdp)
        {
            return Channel.ObtenirVersionVNextMajDispo(codeClient, mdp);
        }

        public System.Threading.Tasks.Task<System.Version> ObtenirVersionVNextMajDispoAsync(string codeClient, string mdp)
        {
            return Channel.ObtenirVersionVNextMajDispoAsync(codeClient, mdp);
        }

        public System.Version ObtenirVersionVNextMajDisponible(string codeClient, string mdp, bool versionEnTest)
        {
            return Channel.ObtenirVersionVNextMajDisponible(codeClient, mdp, versionEnTest);
        }

        public System.Threading.Tasks.Task<System.Version> ObtenirVersionVNextMajDisponibleAsync(string codeClient, string mdp, bool versionEnTest)
        {
            return Channel.ObtenirVersionVNextMajDisponibleAsync(codeClient, mdp, versionEnTest);
        }

        public string BasculerMajEnProd()
        {
            return Channel.BasculerMajEnProd();
        }

        public Task<string> BasculerMajEnProdAsync()
        {
            return Channel.BasculerMajEnProdAsync();
        }

        public string MettreMajEnTest(System.Version nouvelleVersion)
        {
            return Channel.MettreMajEnTest(nouvelleVersion);
        }

        public Task<string> MettreMajEnTestAsync(System.Version nouvelleVersion)
        {
            return Channel.MettreMajEnTestAsync(nouvelleVersion);
        }

        public string ObtenirInfosCompteClient(string codeClient, string mdp)
        {
            return Channel.ObtenirInfosCompteClient(codeClient, mdp);
        }

        public Task<string> ObtenirInfosCompteClientAsync(string codeClient, string mdp)
        {
            return Channel.ObtenirInfosCompteClientAsync(codeClient, mdp);
        }

        public int ObtenirIdClient(string codeClient)
        {
            return Channel.ObtenirIdClient(codeClient);
        }

        public System.Threading.Tasks.Task<int> ObtenirIdClientAsync(string codeClient)
        {
            return Channel.ObtenirIdClientAsync(codeClient);
        }

        public string MajInfosInstallClient(Install infosInstall)
        {
            return Channel.MajInfosInstallClient(infosInstall);
        }

        public System.Threading.Tasks.Task<string> MajInfosInstallClientAsync(Install infosInstall)
        {
            return Channel.MajInfosInstallClientAsync(infosInstall);
        }

        public bool SupprimerPosteClientInstall(int idClient, string posteClient, string nomUtilisateurWindows)
        {
            return Channel.SupprimerPosteClientInstall(idClient, posteClient, nomUtilisateurWindows);
        }

        public System.Threading.Tasks.Task<bool> SupprimerPosteClientInstallAsync(int idClient, string posteClient, string nomUtilisateurWindows)
        {
            return Channel.SupprimerPosteClientInstallAsync(idClient, posteClient, nomUtilisateurWindows);
        }

        public string GetData(int value)
        {
            return Channel.GetData(value);
        }

        public Task<string> GetDataAsync(int value)
        {
            return Channel.GetDataAsync(value);
        }

        public CompositeType GetDataUsingDataContract(CompositeType composite)
        {
            return Channel.GetDataUsingDataContract(composite);
        }

        public Task<CompositeType> GetDataUsingDataContractAsync(CompositeType composite)
        {
            return Channel.GetDataUsingDataContractAsync(composite);
        }
    }
}
