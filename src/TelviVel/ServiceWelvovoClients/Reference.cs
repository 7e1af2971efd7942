/*
 * Defines the WCF service contract for the clients service, a data contract for the version it
 * returns, and a ClientBase proxy that forwards each operation over its channel.
 * DataService.MAJInfoInstallClient creates the proxy, sends one Install record per user through
 * MajInfosInstallClient, then closes it or aborts it if faulted.
 */
using System.Runtime.Serialization;
using System.ServiceModel;
using TortaTix.Wpf.ServiceWelvovoClients;

namespace TelviVel.ServiceWelvovoClients
{
    /// <summary>
    /// Numéro de version tel que le service le transmet (champs de System.Version)
    /// </summary>
    [DataContract(Name = "Version", Namespace = "http://schemas.datacontract.org/2004/07/System")]
    public class Version
    {
        /// <summary>
        /// IsRequired on each field makes deserialisation fail when a reply lacks any of the four
        /// values.
        /// </summary>
        [DataMember(IsRequired = true)]
        public int _Major { get; set; }
        [DataMember(IsRequired = true)]
        public int _Minor { get; set; }
        [DataMember(IsRequired = true)]
        public int _Build { get; set; }
        [DataMember(IsRequired = true)]
        public int _Revision { get; set; }
    }

    [ServiceContract(ConfigurationName = "ServiceWelvovoClients.IServiceWelvovoClients")]
    public interface IServiceWelvovoClients
    {
        /// <summary>
        /// The Action and ReplyAction strings must match the service's, or the request is not
        /// dispatched.
        /// </summary>
        [OperationContract(Action = "http://tempuri.org/IServiceWelvovoClients/ObtenirVersionMajDisponible", ReplyAction = "http://tempuri.org/IServiceWelvovoClients/ObtenirVersionMajDisponibleResponse")]
        Version ObtenirVersionMajDisponible(string codeClient, string mdp, bool versionEnTest);

        [OperationContract(Action = "http://tempuri.org/IServiceWelvovoClients/MajInfosInstallClient", ReplyAction = "http://tempuri.org/IServiceWelvovoClients/MajInfosInstallClientResponse")]
        string MajInfosInstallClient(Install infosInstall);
    }

    /// <summary>
    /// Each method calls Channel directly; opening, closing and aborting are left to the caller.
    /// </summary>
    public class ServiceWelvovoClientsClient : ClientBase<IServiceWelvovoClients>, IServiceWelvovoClients
    {
        public Version ObtenirVersionMajDisponible(string codeClient, string mdp, bool versionEnTest)
        {
            return Channel.ObtenirVersionMajDisponible(codeClient, mdp, versionEnTest);
        }

        public string MajInfosInstallClient(Install infosInstall)
        {
            return Channel.MajInfosInstallClient(infosInstall);
        }
    }
}
