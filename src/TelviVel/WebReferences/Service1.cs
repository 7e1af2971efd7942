/*
 * SOAP client for a web service with one operation. That operation returns its result as a
 * DataSet.
 */
using System.ComponentModel;
using System.Data;
using System.Web.Services;
using System.Web.Services.Protocols;

namespace TelviVel.sitewelvovo
{
    /// <summary>
    /// Proxy du service web des alertes d'actualité (Service1.asmx); l'adresse est donnée par Url.
    /// </summary>
    [WebServiceBinding(Name = "Service1Soap", Namespace = "http://tempuri.org/")]
    [DesignerCategory("code")]
    public class Service1 : SoapHttpClientProtocol
    {
        /// <summary>
        /// This sets the default endpoint. A caller can point the client at another server by
        /// assigning Url after construction.
        /// </summary>
        public Service1()
        {
            Url = "http://www.welvovo.example/Alertes/WSAlertes/Service1.asmx";
        }

        [SoapDocumentMethod("http://tempuri.org/BDDSelectAL", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/",
            Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public DataSet BDDSelectAL()
        {
            // The operation takes no arguments. The first element of the SOAP response is cast to
            // DataSet.
            object[] results = Invoke("BDDSelectAL", new object[0]);
            return (DataSet)results[0];
        }
    }
}
