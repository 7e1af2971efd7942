namespace TortaTix.Wpf.ServiceWelvovoClients {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CompositeType", Namespace="http://schemas.datacontract.org/2004/07/WcfServiceWelvovoClients")]
    [System.SerializableAttribute()]
    public partial class CompositeType : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool BoolValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string StringValueField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool BoolValue {
            get {
                return this.BoolValueField;
            }
            set {
                if ((this.BoolValueField.Equals(value) != true)) {
                    this.BoolValueField = value;
                    this.RaisePropertyChanged("BoolValue");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string StringValue {
            get {
                return this.StringValueField;
            }
            set {
                if ((object.ReferenceEquals(this.StringValueField, value) != true)) {
                    this.StringValueField = value;
                    this.RaisePropertyChanged("StringValue");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="Install", Namespace="http://schemas.datacontract.org/2004/07/WcfServiceWelvovoClients")]
    [System.SerializableAttribute()]
    public partial class Install : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int IdClientField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int IdInstallationField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NomUtilisateurField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NomUtilisateurWindowsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NomposteField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int IdClient {
            get {
                return this.IdClientField;
            }
            set {
                if ((this.IdClientField.Equals(value) != true)) {
                    this.IdClientField = value;
                    this.RaisePropertyChanged("IdClient");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int IdInstallation {
            get {
                return this.IdInstallationField;
            }
            set {
                if ((this.IdInstallationField.Equals(value) != true)) {
                    this.IdInstallationField = value;
                    this.RaisePropertyChanged("IdInstallation");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string NomUtilisateur {
            get {
                return this.NomUtilisateurField;
            }
            set {
                if ((object.ReferenceEquals(this.NomUtilisateurField, value) != true)) {
                    this.NomUtilisateurField = value;
                    this.RaisePropertyChanged("NomUtilisateur");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string NomUtilisateurWindows {
            get {
                return this.NomUtilisateurWindowsField;
            }
            set {
                if ((object.ReferenceEquals(this.NomUtilisateurWindowsField, value) != true)) {
                    this.NomUtilisateurWindowsField = value;
                    this.RaisePropertyChanged("NomUtilisateurWindows");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Nomposte {
            get {
                return this.NomposteField;
            }
            set {
                if ((object.ReferenceEquals(this.NomposteField, value) != true)) {
                    this.NomposteField = value;
                    this.RaisePropertyChanged("Nomposte");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="InstallRetour", Namespace="http://schemas.datacontract.org/2004/07/WcfServiceWelvovoClients")]
    [System.SerializableAttribute()]
    public partial class InstallRetour : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int IDCLIENTField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int IDINSTALLATIONField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime INSTALLDATEField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string INSTALLERPRENOMNOMField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NOMPOSTEField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NOMUTILISATEURField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NOMUTILISATEURWINDOWSField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int IDCLIENT {
            get {
                return this.IDCLIENTField;
            }
            set {
                if ((this.IDCLIENTField.Equals(value) != true)) {
                    this.IDCLIENTField = value;
                    this.RaisePropertyChanged("IDCLIENT");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int IDINSTALLATION {
            get {
                return this.IDINSTALLATIONField;
            }
            set {
                if ((this.IDINSTALLATIONField.Equals(value) != true)) {
                    this.IDINSTALLATIONField = value;
                    this.RaisePropertyChanged("IDINSTALLATION");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime INSTALLDATE {
            get {
                return this.INSTALLDATEField;
            }
            set {
                if ((this.INSTALLDATEField.Equals(value) != true)) {
                    this.INSTALLDATEField = value;
                    this.RaisePropertyChanged("INSTALLDATE");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string INSTALLERPRENOMNOM {
            get {
                return this.INSTALLERPRENOMNOMField;
            }
            set {
                if ((object.ReferenceEquals(this.INSTALLERPRENOMNOMField, value) != true)) {
                    this.INSTALLERPRENOMNOMField = value;
                    this.RaisePropertyChanged("INSTALLERPRENOMNOM");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string NOMPOSTE {
            get {
                return this.NOMPOSTEField;
            }
            set {
                if ((object.ReferenceEquals(this.NOMPOSTEField, value) != true)) {
                    this.NOMPOSTEField = value;
                    this.RaisePropertyChanged("NOMPOSTE");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string NOMUTILISATEUR {
            get {
                return this.NOMUTILISATEURField;
            }
            set {
                if ((object.ReferenceEquals(this.NOMUTILISATEURField, value) != true)) {
                    this.NOMUTILISATEURField = value;
                    this.RaisePropertyChanged("NOMUTILISATEUR");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string NOMUTILISATEURWINDOWS {
            get {
                return this.NOMUTILISATEURWINDOWSField;
            }
            set {
                if ((object.ReferenceEquals(this.NOMUTILISATEURWINDOWSField, value) != true)) {
                    this.NOMUTILISATEURWINDOWSField = value;
                    this.RaisePropertyChanged("NOMUTILISATEURWINDOWS");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="ServiceWelvovoClients.IServiceWelvovoClients")]
    public interface IServiceWelvovoClients {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/GetData", ReplyAction="http://tempuri.org/IServiceWelvovoClients/GetDataResponse")]
        string GetData(int value);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/GetData", ReplyAction="http://tempuri.org/IServiceWelvovoClients/GetDataResponse")]
        System.Threading.Tasks.Task<string> GetDataAsync(int value);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/GetDataUsingDataContract", ReplyAction="http://tempuri.org/IServiceWelvovoClients/GetDataUsingDataContractResponse")]
        CompositeType GetDataUsingDataContract(CompositeType composite);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/GetDataUsingDataContract", ReplyAction="http://tempuri.org/IServiceWelvovoClients/GetDataUsingDataContractResponse")]
        System.Threading.Tasks.Task<CompositeType> GetDataUsingDataContractAsync(CompositeType composite);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/ObtenirInfosCompteClient", ReplyAction="http://tempuri.org/IServiceWelvovoClients/ObtenirInfosCompteClientResponse")]
        string ObtenirInfosCompteClient(string codeClient, string mdp);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/ObtenirInfosCompteClient", ReplyAction="http://tempuri.org/IServiceWelvovoClients/ObtenirInfosCompteClientResponse")]
        System.Threading.Tasks.Task<string> ObtenirInfosCompteClientAsync(string codeClient, string mdp);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/ObtenirIdClient", ReplyAction="http://tempuri.org/IServiceWelvovoClients/ObtenirIdClientResponse")]
        int ObtenirIdClient(string codeClient);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/ObtenirIdClient", ReplyAction="http://tempuri.org/IServiceWelvovoClients/ObtenirIdClientResponse")]
        System.Threading.Tasks.Task<int> ObtenirIdClientAsync(string codeClient);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/MajInfosInstallClient", ReplyAction="http://tempuri.org/IServiceWelvovoClients/MajInfosInstallClientResponse")]
        string MajInfosInstallClient(Install infosInstall);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/MajInfosInstallClient", ReplyAction="http://tempuri.org/IServiceWelvovoClients/MajInfosInstallClientResponse")]
        System.Threading.Tasks.Task<string> MajInfosInstallClientAsync(Install infosInstall);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/SupprimerPosteClientInstall", ReplyAction="http://tempuri.org/IServiceWelvovoClients/SupprimerPosteClientInstallResponse")]
        bool SupprimerPosteClientInstall(int idClient, string posteClient, string nomUtilisateurWindows);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/SupprimerPosteClientInstall", ReplyAction="http://tempuri.org/IServiceWelvovoClients/SupprimerPosteClientInstallResponse")]
        System.Threading.Tasks.Task<bool> SupprimerPosteClientInstallAsync(int idClient, string posteClient, string nomUtilisateurWindows);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionMajDispo", ReplyAction="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionMajDispoResponse")]
        System.Version ObtenirVersionMajDispo(string codeClient, string mdp);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionMajDispo", ReplyAction="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionMajDispoResponse")]
        System.Threading.Tasks.Task<System.Version> ObtenirVersionMajDispoAsync(string codeClient, string mdp);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionMajDisponible", ReplyAction="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionMajDisponibleResponse")]
        System.Version ObtenirVersionMajDisponible(string codeClient, string mdp, bool versionEnTest);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionMajDisponible", ReplyAction="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionMajDisponibleResponse")]
        System.Threading.Tasks.Task<System.Version> ObtenirVersionMajDisponibleAsync(string codeClient, string mdp, bool versionEnTest);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionVNextMajDispo", ReplyAction="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionVNextMajDispoResponse")]
        System.Version ObtenirVersionVNextMajDispo(string codeClient, string mdp);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionVNextMajDispo", ReplyAction="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionVNextMajDispoResponse")]
        System.Threading.Tasks.Task<System.Version> ObtenirVersionVNextMajDispoAsync(string codeClient, string mdp);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionVNextMajDisponible", ReplyAction="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionVNextMajDisponibleResponse")]
        System.Version ObtenirVersionVNextMajDisponible(string codeClient, string mdp, bool versionEnTest);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionVNextMajDisponible", ReplyAction="http://tempuri.org/IServiceWelvovoClients/ObtenirVersionVNextMajDisponibleResponse")]
        System.Threading.Tasks.Task<System.Version> ObtenirVersionVNextMajDisponibleAsync(string codeClient, string mdp, bool versionEnTest);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/BasculerMajEnProd", ReplyAction="http://tempuri.org/IServiceWelvovoClients/BasculerMajEnProdResponse")]
        string BasculerMajEnProd();

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/BasculerMajEnProd", ReplyAction="http://tempuri.org/IServiceWelvovoClients/BasculerMajEnProdResponse")]
        System.Threading.Tasks.Task<string> BasculerMajEnProdAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/MettreMajEnTest", ReplyAction="http://tempuri.org/IServiceWelvovoClients/MettreMajEnTestResponse")]
        string MettreMajEnTest(System.Version nouvelleVersion);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IServiceWelvovoClients/MettreMajEnTest", ReplyAction="http://tempuri.org/IServiceWelvovoClients/MettreMajEnTestResponse")]
        System.Threading.Tasks.Task<string> MettreMajEnTestAsync(System.Version nouvelleVersion);
    }
}
