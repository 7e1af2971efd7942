namespace TortaTix.Wpf.ServiceWelvovoClients {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="Install", Namespace="http://schemas.datacontract.org/2004/07/WelvovoClients.DomainModel")]
    public partial class Install : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateCreationField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateDerniereConnexionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateEnvoiMailField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationEspaceField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel01Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel02Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel03Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel04Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel05Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel06Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel07Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel08Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel09Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel10Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel11Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel12Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel13Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel14Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel15Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel16Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel17Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel18Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel19Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel20Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel21Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel22Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel23Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel24Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel25Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel26Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel27Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel28Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel29Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.DateTime> in_dateUtilisationLogiciel30Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int in_idClientField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string in_idClientRaldaviaField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string in_identPosteField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel01Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel02Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel03Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel04Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel05Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel06Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel07Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel08Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel09Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel10Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel11Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel12Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel13Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel14Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel15Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel16Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel17Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel18Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel19Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel20Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel21Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel22Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel23Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel24Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel25Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel26Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel27Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel28Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel29Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> in_logiciel30Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string in_nomUtilisateurWindowsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool in_posteBloqueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string in_utilisateurLoginField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string in_utilisateurNomField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string in_utilisateurPrenomField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string in_versionFRMWKField;
        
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
        public System.Nullable<System.DateTime> in_dateCreation {
            get {
                return this.in_dateCreationField;
            }
            set {
                if ((this.in_dateCreationField.Equals(value) != true)) {
                    this.in_dateCreationField = value;
                    this.RaisePropertyChanged("in_dateCreation");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateDerniereConnexion {
            get {
                return this.in_dateDerniereConnexionField;
            }
            set {
                if ((this.in_dateDerniereConnexionField.Equals(value) != true)) {
                    this.in_dateDerniereConnexionField = value;
                    this.RaisePropertyChanged("in_dateDerniereConnexion");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateEnvoiMail {
            get {
                return this.in_dateEnvoiMailField;
            }
            set {
                if ((this.in_dateEnvoiMailField.Equals(value) != true)) {
                    this.in_dateEnvoiMailField = value;
                    this.RaisePropertyChanged("in_dateEnvoiMail");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationEspace {
            get {
                return this.in_dateUtilisationEspaceField;
            }
            set {
                if ((this.in_dateUtilisationEspaceField.Equals(value) != true)) {
                    this.in_dateUtilisationEspaceField = value;
                    this.RaisePropertyChanged("in_dateUtilisationEspace");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel01 {
            get {
                return this.in_dateUtilisationLogiciel01Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel01Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel01Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel01");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel02 {
            get {
                return this.in_dateUtilisationLogiciel02Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel02Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel02Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel02");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel03 {
            get {
                return this.in_dateUtilisationLogiciel03Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel03Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel03Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel03");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel04 {
            get {
                return this.in_dateUtilisationLogiciel04Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel04Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel04Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel04");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel05 {
            get {
                return this.in_dateUtilisationLogiciel05Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel05Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel05Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel05");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel06 {
            get {
                return this.in_dateUtilisationLogiciel06Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel06Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel06Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel06");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel07 {
            get {
                return this.in_dateUtilisationLogiciel07Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel07Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel07Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel07");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel08 {
            get {
                return this.in_dateUtilisationLogiciel08Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel08Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel08Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel08");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel09 {
            get {
                return this.in_dateUtilisationLogiciel09Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel09Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel09Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel09");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel10 {
            get {
                return this.in_dateUtilisationLogiciel10Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel10Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel10Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel10");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel11 {
            get {
                return this.in_dateUtilisationLogiciel11Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel11Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel11Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel11");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel12 {
            get {
                return this.in_dateUtilisationLogiciel12Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel12Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel12Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel12");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel13 {
            get {
                return this.in_dateUtilisationLogiciel13Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel13Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel13Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel13");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel14 {
            get {
                return this.in_dateUtilisationLogiciel14Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel14Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel14Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel14");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel15 {
            get {
                return this.in_dateUtilisationLogiciel15Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel15Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel15Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel15");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel16 {
            get {
                return this.in_dateUtilisationLogiciel16Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel16Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel16Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel16");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel17 {
            get {
                return this.in_dateUtilisationLogiciel17Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel17Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel17Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel17");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel18 {
            get {
                return this.in_dateUtilisationLogiciel18Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel18Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel18Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel18");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel19 {
            get {
                return this.in_dateUtilisationLogiciel19Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel19Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel19Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel19");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel20 {
            get {
                return this.in_dateUtilisationLogiciel20Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel20Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel20Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel20");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel21 {
            get {
                return this.in_dateUtilisationLogiciel21Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel21Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel21Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel21");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel22 {
            get {
                return this.in_dateUtilisationLogiciel22Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel22Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel22Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel22");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel23 {
            get {
                return this.in_dateUtilisationLogiciel23Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel23Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel23Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel23");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel24 {
            get {
                return this.in_dateUtilisationLogiciel24Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel24Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel24Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel24");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel25 {
            get {
                return this.in_dateUtilisationLogiciel25Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel25Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel25Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel25");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel26 {
            get {
                return this.in_dateUtilisationLogiciel26Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel26Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel26Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel26");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel27 {
            get {
                return this.in_dateUtilisationLogiciel27Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel27Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel27Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel27");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel28 {
            get {
                return this.in_dateUtilisationLogiciel28Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel28Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel28Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel28");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel29 {
            get {
                return this.in_dateUtilisationLogiciel29Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel29Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel29Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel29");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.DateTime> in_dateUtilisationLogiciel30 {
            get {
                return this.in_dateUtilisationLogiciel30Field;
            }
            set {
                if ((this.in_dateUtilisationLogiciel30Field.Equals(value) != true)) {
                    this.in_dateUtilisationLogiciel30Field = value;
                    this.RaisePropertyChanged("in_dateUtilisationLogiciel30");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int in_idClient {
            get {
                return this.in_idClientField;
            }
            set {
                if ((this.in_idClientField.Equals(value) != true)) {
                    this.in_idClientField = value;
                    this.RaisePropertyChanged("in_idClient");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string in_idClientRaldavia {
            get {
                return this.in_idClientRaldaviaField;
            }
            set {
                if ((object.ReferenceEquals(this.in_idClientRaldaviaField, value) != true)) {
                    this.in_idClientRaldaviaField = value;
                    this.RaisePropertyChanged("in_idClientRaldavia");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string in_identPoste {
            get {
                return this.in_identPosteField;
            }
            set {
                if ((object.ReferenceEquals(this.in_identPosteField, value) != true)) {
                    this.in_identPosteField = value;
                    this.RaisePropertyChanged("in_identPoste");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel01 {
            get {
                return this.in_logiciel01Field;
            }
            set {
                if ((this.in_logiciel01Field.Equals(value) != true)) {
                    this.in_logiciel01Field = value;
                    this.RaisePropertyChanged("in_logiciel01");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel02 {
            get {
                return this.in_logiciel02Field;
            }
            set {
                if ((this.in_logiciel02Field.Equals(value) != true)) {
                    this.in_logiciel02Field = value;
                    this.RaisePropertyChanged("in_logiciel02");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel03 {
            get {
                return this.in_logiciel03Field;
            }
            set {
                if ((this.in_logiciel03Field.Equals(value) != true)) {
                    this.in_logiciel03Field = value;
                    this.RaisePropertyChanged("in_logiciel03");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel04 {
            get {
                return this.in_logiciel04Field;
            }
            set {
                if ((this.in_logiciel04Field.Equals(value) != true)) {
                    this.in_logiciel04Field = value;
                    this.RaisePropertyChanged("in_logiciel04");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel05 {
            get {
                return this.in_logiciel05Field;
            }
            set {
                if ((this.in_logiciel05Field.Equals(value) != true)) {
                    this.in_logiciel05Field = value;
                    this.RaisePropertyChanged("in_logiciel05");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel06 {
            get {
                return this.in_logiciel06Field;
            }
            set {
                if ((this.in_logiciel06Field.Equals(value) != true)) {
                    this.in_logiciel06Field = value;
                    this.RaisePropertyChanged("in_logiciel06");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel07 {
            get {
                return this.in_logiciel07Field;
            }
            set {
                if ((this.in_logiciel07Field.Equals(value) != true)) {
                    this.in_logiciel07Field = value;
                    this.RaisePropertyChanged("in_logiciel07");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel08 {
            get {
                return this.in_logiciel08Field;
            }
            set {
                if ((this.in_logiciel08Field.Equals(value) != true)) {
                    this.in_logiciel08Field = value;
                    this.RaisePropertyChanged("in_logiciel08");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel09 {
            get {
                return this.in_logiciel09Field;
            }
            set {
                if ((this.in_logiciel09Field.Equals(value) != true)) {
                    this.in_logiciel09Field = value;
                    this.RaisePropertyChanged("in_logiciel09");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel10 {
            get {
                return this.in_logiciel10Field;
            }
            set {
                if ((this.in_logiciel10Field.Equals(value) != true)) {
                    this.in_logiciel10Field = value;
                    this.RaisePropertyChanged("in_logiciel10");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel11 {
            get {
                return this.in_logiciel11Field;
            }
            set {
                if ((this.in_logiciel11Field.Equals(value) != true)) {
                    this.in_logiciel11Field = value;
                    this.RaisePropertyChanged("in_logiciel11");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel12 {
            get {
                return this.in_logiciel12Field;
            }
            set {
                if ((this.in_logiciel12Field.Equals(value) != true)) {
                    this.in_logiciel12Field = value;
                    this.RaisePropertyChanged("in_logiciel12");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel13 {
            get {
                return this.in_logiciel13Field;
            }
            set {
                if ((this.in_logiciel13Field.Equals(value) != true)) {
                    this.in_logiciel13Field = value;
                    this.RaisePropertyChanged("in_logiciel13");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel14 {
            get {
                return this.in_logiciel14Field;
            }
            set {
                if ((this.in_logiciel14Field.Equals(value) != true)) {
                    this.in_logiciel14Field = value;
                    this.RaisePropertyChanged("in_logiciel14");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel15 {
            get {
                return this.in_logiciel15Field;
            }
            set {
                if ((this.in_logiciel15Field.Equals(value) != true)) {
                    this.in_logiciel15Field = value;
                    this.RaisePropertyChanged("in_logiciel15");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel16 {
            get {
                return this.in_logiciel16Field;
            }
            set {
                if ((this.in_logiciel16Field.Equals(value) != true)) {
                    this.in_logiciel16Field = value;
                    this.RaisePropertyChanged("in_logiciel16");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel17 {
            get {
                return this.in_logiciel17Field;
            }
            set {
                if ((this.in_logiciel17Field.Equals(value) != true)) {
                    this.in_logiciel17Field = value;
                    this.RaisePropertyChanged("in_logiciel17");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel18 {
            get {
                return this.in_logiciel18Field;
            }
            set {
                if ((this.in_logiciel18Field.Equals(value) != true)) {
                    this.in_logiciel18Field = value;
                    this.RaisePropertyChanged("in_logiciel18");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel19 {
            get {
                return this.in_logiciel19Field;
            }
            set {
                if ((this.in_logiciel19Field.Equals(value) != true)) {
                    this.in_logiciel19Field = value;
                    this.RaisePropertyChanged("in_logiciel19");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel20 {
            get {
                return this.in_logiciel20Field;
            }
            set {
                if ((this.in_logiciel20Field.Equals(value) != true)) {
                    this.in_logiciel20Field = value;
                    this.RaisePropertyChanged("in_logiciel20");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel21 {
            get {
                return this.in_logiciel21Field;
            }
            set {
                if ((this.in_logiciel21Field.Equals(value) != true)) {
                    this.in_logiciel21Field = value;
                    this.RaisePropertyChanged("in_logiciel21");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel22 {
            get {
                return this.in_logiciel22Field;
            }
            set {
                if ((this.in_logiciel22Field.Equals(value) != true)) {
                    this.in_logiciel22Field = value;
                    this.RaisePropertyChanged("in_logiciel22");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel23 {
            get {
                return this.in_logiciel23Field;
            }
            set {
                if ((this.in_logiciel23Field.Equals(value) != true)) {
                    this.in_logiciel23Field = value;
                    this.RaisePropertyChanged("in_logiciel23");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel24 {
            get {
                return this.in_logiciel24Field;
            }
            set {
                if ((this.in_logiciel24Field.Equals(value) != true)) {
                    this.in_logiciel24Field = value;
                    this.RaisePropertyChanged("in_logiciel24");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel25 {
            get {
                return this.in_logiciel25Field;
            }
            set {
                if ((this.in_logiciel25Field.Equals(value) != true)) {
                    this.in_logiciel25Field = value;
                    this.RaisePropertyChanged("in_logiciel25");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel26 {
            get {
                return this.in_logiciel26Field;
            }
            set {
                if ((this.in_logiciel26Field.Equals(value) != true)) {
                    this.in_logiciel26Field = value;
                    this.RaisePropertyChanged("in_logiciel26");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel27 {
            get {
                return this.in_logiciel27Field;
            }
            set {
                if ((this.in_logiciel27Field.Equals(value) != true)) {
                    this.in_logiciel27Field = value;
                    this.RaisePropertyChanged("in_logiciel27");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel28 {
            get {
                return this.in_logiciel28Field;
            }
            set {
                if ((this.in_logiciel28Field.Equals(value) != true)) {
                    this.in_logiciel28Field = value;
                    this.RaisePropertyChanged("in_logiciel28");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel29 {
            get {
                return this.in_logiciel29Field;
            }
            set {
                if ((this.in_logiciel29Field.Equals(value) != true)) {
                    this.in_logiciel29Field = value;
                    this.RaisePropertyChanged("in_logiciel29");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> in_logiciel30 {
            get {
                return this.in_logiciel30Field;
            }
            set {
                if ((this.in_logiciel30Field.Equals(value) != true)) {
                    this.in_logiciel30Field = value;
                    this.RaisePropertyChanged("in_logiciel30");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string in_nomUtilisateurWindows {
            get {
                return this.in_nomUtilisateurWindowsField;
            }
            set {
                if ((object.ReferenceEquals(this.in_nomUtilisateurWindowsField, value) != true)) {
                    this.in_nomUtilisateurWindowsField = value;
                    this.RaisePropertyChanged("in_nomUtilisateurWindows");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool in_posteBloque {
            get {
                return this.in_posteBloqueField;
            }
            set {
                if ((this.in_posteBloqueField.Equals(value) != true)) {
                    this.in_posteBloqueField = value;
                    this.RaisePropertyChanged("in_posteBloque");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string in_utilisateurLogin {
            get {
                return this.in_utilisateurLoginField;
            }
            set {
                if ((object.ReferenceEquals(this.in_utilisateurLoginField, value) != true)) {
                    this.in_utilisateurLoginField = value;
                    this.RaisePropertyChanged("in_utilisateurLogin");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string in_utilisateurNom {
            get {
                return this.in_utilisateurNomField;
            }
            set {
                if ((object.ReferenceEquals(this.in_utilisateurNomField, value) != true)) {
                    this.in_utilisateurNomField = value;
                    this.RaisePropertyChanged("in_utilisateurNom");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string in_utilisateurPrenom {
            get {
                return this.in_utilisateurPrenomField;
            }
            set {
                if ((object.ReferenceEquals(this.in_utilisateurPrenomField, value) != true)) {
                    this.in_utilisateurPrenomField = value;
                    this.RaisePropertyChanged("in_utilisateurPrenom");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string in_versionFRMWK {
            get {
                return this.in_versionFRMWKField;
            }
            set {
                if ((object.ReferenceEquals(this.in_versionFRMWKField, value) != true)) {
                    this.in_versionFRMWKField = value;
                    this.RaisePropertyChanged("in_versionFRMWK");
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
}
