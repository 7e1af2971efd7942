using System.ComponentModel;
using System.Web.Services;
using System.Web.Services.Protocols;

namespace TortaTix.Wpf.siteWelvovo
{
    /// <summary>
    /// Proxy du service web Service1.asmx ; l'adresse vient du réglage TortaTix_siteWelvovo_Service1.
    /// </summary>
    [WebServiceBinding(Name = "Service1Soap", Namespace = "http://tempuri.org/")]
    [DesignerCategory("code")]
    public class Service1 : SoapHttpClientProtocol
    {
        public Service1()
        {
            Url = TortaTix.Wpf.Properties.Settings.Default.TortaTix_siteWelvovo_Service1;
        }
    }
}
