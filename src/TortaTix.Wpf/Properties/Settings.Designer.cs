namespace TortaTix.Wpf.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.13.0.0")]
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://recette-webapi.example/")]
        public string ApiTest {
            get {
                return ((string)(this["ApiTest"]));
            }
            set {
                this["ApiTest"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://webapi.example/")]
        public string ApiPreProd {
            get {
                return ((string)(this["ApiPreProd"]));
            }
            set {
                this["ApiPreProd"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://webapi.example/")]
        public string ApiProd {
            get {
                return ((string)(this["ApiProd"]));
            }
            set {
                this["ApiProd"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/CalculRetraite")]
        public string StrategieRetraiteCalcul {
            get {
                return ((string)(this["StrategieRetraiteCalcul"]));
            }
            set {
                this["StrategieRetraiteCalcul"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("{\r\n   \"lesReponses\": [\r\n      {\r\n         \"code\": 145,\r\n         \"valeur\": 2\r\n      }" +
            ",\r\n      {\r\n         \"code\": 146,\r\n         \"valeur\": 2\r\n      },\r\n      {\r\n         " +
            "\"code\": 336,\r\n         \"valeur\": 1\r\n      },\r\n      {\r\n         \"code\": 34,\r\n   " +
            "      \"valeur\": 2\r\n      },\r\n      {\r\n         \"code\": 711,\r\n         \"valeur\":" +
            " 1957\r\n      },\r\n      {\r\n         \"code\": 710,\r\n         \"valeur\": 2\r\n      }," +
            "\r\n      {\r\n         \"code\": 987,\r\n         \"valeur\": \"2019-03-01\"\r\n      },\r\n   " +
            "   {\r\n         \"code\": 803,\r\n         \"valeur\": 4\r\n      },\r\n      {\r\n         " +
            "\"code\": 805,\r\n         \"valeur\": 2\r\n      },\r\n      {\r\n         \"code\": 1144,\r\n" +
            "         \"valeur\": \"MADELIN\"\r\n      },\r\n      {\r\n         \"code\": 1141,\r\n         " +
            "\"valeur\": \"10000\"\r\n      },\r\n      {\r\n         \"code\": 768,\r\n         \"valeur\":" +
            " 55000\r\n      },\r\n      {\r\n         \"code\": 988,\r\n         \"valeur\": 55000\r\n     " +
            " },\r\n      {\r\n         \"code\": 968,\r\n         \"valeur\": 55000\r\n      }\r\n   ],\r\n   \"" +
            "listRegime\": [\r\n      {\r\n         \"name\": \"RG\",\r\n         \"eType\": {},\r\n         \"" +
            "samSynthese\": 0,\r\n         \"carrierePassee\": {\r\n            \"periodes\": [\r\n            " +
            "   {\r\n                  \"periodeDebut\": 1980,\r\n                  \"periodeFin\": 2010,\r" +
            "\n                  \"trimestresCotises\": 124\r\n               }\r\n            ]\r\n         " +
            "},\r\n         \"specCarrierePassee\": {\r\n            \"rg\": {\r\n               \"regimeIRCA" +
            "NTEC\": false,\r\n               \"ARRCOAvt2012\": 5000,\r\n               \"AGIRC_TBAvt2012\"" +
            ": 10000\r\n            }\r\n         }\r\n      },\r\n      {\r\n         \"name\": \"ORGANIC\",\r\n" +
            "         \"eType\": {},\r\n         \"samSynthese\": 0,\r\n         \"carrierePassee\": {\r\n     " +
            "       \"periodes\": [\r\n               {\r\n                  \"periodeDebut\": 2011,\r\n     " +
            "             \"periodeFin\": 2017,\r\n                  \"trimestresCotises\": 28\r\n         " +
            "      }\r\n            ]\r\n         },\r\n         \"carriereFuture\": {\r\n            \"perio" +
            "des\": [\r\n               {\r\n                  \"periodeDebut\": 2018,\r\n                " +
            "  \"periodeFin\": 2019,\r\n                  \"trimestresCotises\": 5\r\n               }\r\n " +
            "           ]\r\n         },\r\n         \"specCarrierePassee\": {\r\n            \"RSI\": {\r\n  " +
            "             \"RCI\": 2100\r\n            }\r\n         }\r\n      }\r\n   ]\r\n}")]
        public string FakeStategieRetraiteJSON {
            get {
                return ((string)(this["FakeStategieRetraiteJSON"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("api/StrategieRetraite/CalculerRubriques")]
        public string StrategieRetraiteCalculRubriques {
            get {
                return ((string)(this["StrategieRetraiteCalculRubriques"]));
            }
            set {
                this["StrategieRetraiteCalculRubriques"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Thumbprint")]
        public string ApiKeyFiled {
            get {
                return ((string)(this["ApiKeyFiled"]));
            }
            set {
                this["ApiKeyFiled"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("YOUR_API_KEY")]
        public string ApiKeyValue {
            get {
                return ((string)(this["ApiKeyValue"]));
            }
            set {
                this["ApiKeyValue"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("{\r\n  \"revenuAnnuelGlobal\": 40000,\r\n  \"cotisationsSimultanees\": false,\r\n  \"situ" +
            "ationMatrimoniale\": 2,\r\n  \"liquidationInaptitude\": false,\r\n  \"departCarrierePenible\": f" +
            "alse,\r\n  \"handicapAidantFamilial\": false,\r\n  \"enfantsEleves\": 3,\r\n  \"enfantsACharge" +
            "\": 0,\r\n  \"enfantsHandicapes\": false,\r\n  \"parentPlusTroisEnfantsSansActivites\": false,\r\n " +
            " \"dateDepartRetraite\": \"2019-05-01T15:28:15.139Z\",\r\n  \"trimValides_16ans\": false,\r\n  \"tri" +
            "mValides_17ans\": false,\r\n  \"trimValides_20ans\": false,\r\n  \"listRegime\": [\r\n    {\r\n      \"n" +
            "ame\": \"CAVEC\",\r\n      \"eType\": {},\r\n      \"samSynthese\": 0,\r\n      \"carrierePassee\": {\r" +
            "\n        \"periodes\": [\r\n          {\r\n            \"periodeDebut\": 1980,\r\n            \"perio" +
            "deFin\": 2015,\r\n            \"trimestresCotises\": 144,\r\n            \"trimestresAssimiles\": 0" +
            ",\r\n            \"trimestresEquivalents\": 0,\r\n            \"totalPeriodes\": 144,\r\n            \"" +
            "revenuAnnuel\": 0\r\n          }\r\n        ]\r\n      },\r\n      \"carriereFuture\": {\r\n        \"pe" +
            "riodes\": [\r\n          {\r\n            \"periodeDebut\": 2018,\r\n            \"periodeFin\": 2019,\r" +
            "\n            \"trimestresCotises\": 5,\r\n            \"trimestresAssimiles\": 0,\r\n            \"trim" +
            "estresEquivalents\": 0,\r\n            \"totalPeriodes\": 5,\r\n            \"revenuAnnuel\": 35000\r\n " +
            "         }\r\n        ]\r\n      },\r\n      \"specCarrierePassee\": {\r\n        \"pl\": {\r\n          \r\n" +
            "          \"cavec\": {\r\n            \"cnavplAquis\": 0,\r\n            \"pointsComplAcquis\": 0,\r\n " +
            "           \"isReversion\": false\r\n          }\r\n        }\r\n      },\r\n      \"specCarriereFutur" +
            "e\": {\r\n       \r\n        \"pl\": {\r\n          \r\n          \"cavec\": {\r\n            \"isReversion\"" +
            ": false,\r\n            \"sautDeClasse\": false\r\n          }\r\n        }\r\n      }\r\n    },\r\n    {" +
            "\r\n      \"name\": \"Autres\",\r\n      \"eType\": {},\r\n      \"samSynthese\": 0,\r\n      \"carrierePa" +
            "ssee\": {\r\n        \"periodes\": [\r\n          {\r\n            \"periodeDebut\": 2016,\r\n          " +
            "  \"periodeFin\": 2016,\r\n            \"trimestresCotises\": 4,\r\n            \"trimestresAssimiles\"" +
            ": 0,\r\n            \"trimestresEquivalents\": 0,\r\n            \"totalPeriodes\": 4,\r\n            \"r" +
            "evenuAnnuel\": 0\r\n          }\r\n        ]\r\n      },\r\n      \"carriereFuture\": {\r\n        \"peri" +
            "odes\": [\r\n          {\r\n            \"periodeDebut\": 2018,\r\n            \"periodeFin\": 2019,\r\n" +
            "            \"trimestresCotises\": 5,\r\n            \"trimestresAssimiles\": 0,\r\n            \"trimes" +
            "tresEquivalents\": 0,\r\n            \"totalPeriodes\": 5,\r\n            \"revenuAnnuel\": 15000\r\n   " +
            "       }\r\n        ]\r\n      },\r\n      \"specCarrierePassee\": {\r\n        \"regimeSpeciaux\": {\r\n " +
            "         \"nameReg1\": \"\",\r\n          \"montantDroitsReg1\": 0,\r\n          \"nameReg2\": \"\",\r\n  " +
            "        \"montantDroitsReg2\": 0\r\n        }\r\n        },\r\n      \"specCarriereFuture\": {\r\n " +
            "       \"regimeSpeciaux\": {\r\n          \"nameReg1\": \"\",\r\n          \"montantDroitsReg1\": 0\r\n" +
            "        }\r\n      }\r\n    }],\r\n  \"majorationPourNaissance\": 12,\r\n  \"majorationPourEducati" +
            "on\": 0,\r\n  \"majorationPourHandicap\": 0,\r\n  \"regimePourMajoration\": 5,\r\n  \"trimestresSurco" +
            "te\": 170,\r\n  \"regimeAffiliationActuel\": 0,\r\n  \"regimeRetraiteTNSActuel\": 0,\r\n  \"codeDon" +
            "neesClientes\": 12,\r\n  \"dateDeNaissance\": \"1954-09-15T15:28:15.141Z\",\r\n  \"sexeDirigeant\": " +
            "0\r\n}")]
        public string FakeStrategieRetraitePreProdJSON {
            get {
                return ((string)(this["FakeStrategieRetraitePreProdJSON"]));
            }
            set {
                this["FakeStrategieRetraitePreProdJSON"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string Paramètre {
            get {
                return ((string)(this["Paramètre"]));
            }
            set {
                this["Paramètre"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StrategieRetraite/CalculerStrategieRetraite")]
        public string StrategieRetraiteCalculTest {
            get {
                return ((string)(this["StrategieRetraiteCalculTest"]));
            }
            set {
                this["StrategieRetraiteCalculTest"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StrategieRetraite/RechercherValeur")]
        public string StrategieRetraiteRechercherValeur {
            get {
                return ((string)(this["StrategieRetraiteRechercherValeur"]));
            }
            set {
                this["StrategieRetraiteRechercherValeur"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StrategieRetraite/ObtenirListeDesPASS")]
        public string StrategieRetraiteObtenirListeDesPass {
            get {
                return ((string)(this["StrategieRetraiteObtenirListeDesPass"]));
            }
            set {
                this["StrategieRetraiteObtenirListeDesPass"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StrategieRetraite/RechercherListeValeurs")]
        public string StrategieRetraiteRechercherListeValeurs {
            get {
                return ((string)(this["StrategieRetraiteRechercherListeValeurs"]));
            }
            set {
                this["StrategieRetraiteRechercherListeValeurs"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/Ready")]
        public string GetWebApiReady {
            get {
                return ((string)(this["GetWebApiReady"]));
            }
            set {
                this["GetWebApiReady"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://portal.example/Actualites/Infos_vNext.xml")]
        public string DocActualitePath {
            get {
                return ((string)(this["DocActualitePath"]));
            }
            set {
                this["DocActualitePath"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("C:\\ProgramData\\Welvovo\\Communs\\Donnees")]
        public string PathOldDB {
            get {
                return ((string)(this["PathOldDB"]));
            }
            set {
                this["PathOldDB"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("api/StrategieRetraite/CalculerRubrique")]
        public string StrategieRetraiteCalculRubrique {
            get {
                return ((string)(this["StrategieRetraiteCalculRubrique"]));
            }
            set {
                this["StrategieRetraiteCalculRubrique"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://www.previssima.fr/chiffres-cles.html")]
        public string ChiffreClef {
            get {
                return ((string)(this["ChiffreClef"]));
            }
            set {
                this["ChiffreClef"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://www.previssima.fr")]
        public string Previssima {
            get {
                return ((string)(this["Previssima"]));
            }
            set {
                this["Previssima"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://www.microsoft.com/store/apps/9nblggh5xbrt")]
        public string MadelinW10 {
            get {
                return ((string)(this["MadelinW10"]));
            }
            set {
                this["MadelinW10"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://apps.microsoft.com/windows/app/36007866-5a6c-4c00-9c8c-77314df83d66")]
        public string MadelinW8 {
            get {
                return ((string)(this["MadelinW8"]));
            }
            set {
                this["MadelinW8"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://apps.microsoft.com/windows/app/36007866-5a6c-4c00-9c8c-77314df83d66")]
        public string MadelinW0 {
            get {
                return ((string)(this["MadelinW0"]));
            }
            set {
                this["MadelinW0"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://www.microsoft.com/fr-fr/store/p/optimiseur-rachat/9msqcfbphqz6")]
        public string RachatW8or10 {
            get {
                return ((string)(this["RachatW8or10"]));
            }
            set {
                this["RachatW8or10"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://www.microsoft.com/fr-fr/store/p/optimiseur-rachat/9msqcfbphqz6")]
        public string RachatW0 {
            get {
                return ((string)(this["RachatW0"]));
            }
            set {
                this["RachatW0"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://www.microsoft.com/fr-fr/store/p/optimiseur-perp/9nblggh4vnsz")]
        public string PerpW8or10 {
            get {
                return ((string)(this["PerpW8or10"]));
            }
            set {
                this["PerpW8or10"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://www.microsoft.com/fr-fr/store/p/optimiseur-perp/9nblggh4vnsz")]
        public string PerpW0 {
            get {
                return ((string)(this["PerpW0"]));
            }
            set {
                this["PerpW0"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("C:\\ProgramData\\Welvovo\\ParametresV2.xml")]
        public string Parametres {
            get {
                return ((string)(this["Parametres"]));
            }
            set {
                this["Parametres"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Configuration.DefaultSettingValueAttribute("https://portal.example/Alertes/WSAlertes/Service1.asmx")]
        public string TortaTix_siteWelvovo_Service1 {
            get {
                return ((string)(this["TortaTix_siteWelvovo_Service1"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://www.portal-info.example")]
        public string SiteWelvovo {
            get {
                return ((string)(this["SiteWelvovo"]));
            }
            set {
                this["SiteWelvovo"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("api/StrategieRetraite/CalculerRenteViagereParCapitalisation")]
        public string StrategieRetraiteCalculerRenteViagere {
            get {
                return ((string)(this["StrategieRetraiteCalculerRenteViagere"]));
            }
            set {
                this["StrategieRetraiteCalculerRenteViagere"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StrategieRetraite/CalculerDepartAnticipe")]
        public string StrategieRetraiteCalculDepartAnticipe {
            get {
                return ((string)(this["StrategieRetraiteCalculDepartAnticipe"]));
            }
            set {
                this["StrategieRetraiteCalculDepartAnticipe"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StrategieRetraite/CalculerPointsArrcoAgirc")]
        public string StrategieRetraiteCalculPointsAgircArcco {
            get {
                return ((string)(this["StrategieRetraiteCalculPointsAgircArcco"]));
            }
            set {
                this["StrategieRetraiteCalculPointsAgircArcco"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool EnableSaveEtudeJSON {
            get {
                return ((bool)(this["EnableSaveEtudeJSON"]));
            }
            set {
                this["EnableSaveEtudeJSON"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StrategieRetraite/CalculerTauxPlein")]
        public string StrategieRetraiteCalculTauxPlein {
            get {
                return ((string)(this["StrategieRetraiteCalculTauxPlein"]));
            }
            set {
                this["StrategieRetraiteCalculTauxPlein"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://portal.example/Actualites/MajInfos.xml")]
        public string FileInfosPath {
            get {
                return ((string)(this["FileInfosPath"]));
            }
            set {
                this["FileInfosPath"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://localhost:53683/")]
        public string ApiTestLocal {
            get {
                return ((string)(this["ApiTestLocal"]));
            }
            set {
                this["ApiTestLocal"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("api/AuditPrevoyance/CalculerAuditPrevoyance")]
        public string AuditPrevoyanceCalcul {
            get {
                return ((string)(this["AuditPrevoyanceCalcul"]));
            }
            set {
                this["AuditPrevoyanceCalcul"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://portal.example/Actualites/Focus_VNext.xml")]
        public string DocFocusPath {
            get {
                return ((string)(this["DocFocusPath"]));
            }
            set {
                this["DocFocusPath"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://community-workspace.example/team")]
        public string PathPlateformeClubExpert {
            get {
                return ((string)(this["PathPlateformeClubExpert"]));
            }
            set {
                this["PathPlateformeClubExpert"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StrategieRetraite/ObtenirUneDonnee")]
        public string StrategieRetraiteObtenirUneDonnee {
            get {
                return ((string)(this["StrategieRetraiteObtenirUneDonnee"]));
            }
            set {
                this["StrategieRetraiteObtenirUneDonnee"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StrategieRetraite/CalculerDateDepartLegale")]
        public string StrategieRetraiteCalculDateDepartLegale {
            get {
                return ((string)(this["StrategieRetraiteCalculDateDepartLegale"]));
            }
            set {
                this["StrategieRetraiteCalculDateDepartLegale"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StatutSocialDirigeant/CalculerRemunerationTNS")]
        public string StatutRemuCalculerRemunerationTNS {
            get {
                return ((string)(this["StatutRemuCalculerRemunerationTNS"]));
            }
            set {
                this["StatutRemuCalculerRemunerationTNS"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StatutSocialDirigeant/CalculerSalaire")]
        public string StatutRemuCalculerSalaire {
            get {
                return ((string)(this["StatutRemuCalculerSalaire"]));
            }
            set {
                this["StatutRemuCalculerSalaire"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("api/StatutRem/CalculerStatutRemAvecTableau")]
        public string StatutRemCalcul {
            get {
                return ((string)(this["StatutRemCalcul"]));
            }
            set {
                this["StatutRemCalcul"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StatutSocialDirigeant/CalculerSalaireEIIR")]
        public string StatutRemuCalculerSalaireEIIR {
            get {
                return ((string)(this["StatutRemuCalculerSalaireEIIR"]));
            }
            set {
                this["StatutRemuCalculerSalaireEIIR"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("api/StatutRem/CalculerRubriques")]
        public string StatutRemCalculRubriques {
            get {
                return ((string)(this["StatutRemCalculRubriques"]));
            }
            set {
                this["StatutRemCalculRubriques"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("api/StatutSocialDirigeant/CalculerSalaireSELARL")]
        public string StatutRemCalculerSalaireSELARL {
            get {
                return ((string)(this["StatutRemCalculerSalaireSELARL"]));
            }
            set {
                this["StatutRemCalculerSalaireSELARL"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("C:\\ProgramData\\Welvovo\\Outils\\Kits\\index.html")]
        public string Kits {
            get {
                return ((string)(this["Kits"]));
            }
            set {
                this["Kits"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("https://box-liquidation.example")]
        public string PathPlateformeBoxLiquidation {
            get {
                return ((string)(this["PathPlateformeBoxLiquidation"]));
            }
            set {
                this["PathPlateformeBoxLiquidation"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("C:\\Program Files (x86)\\VNextWelvovo\\Dordabex\\Dordabex.exe")]
        public string Dordabex {
            get {
                return ((string)(this["Dordabex"]));
            }
            set {
                this["Dordabex"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("/api/StrategieRetraite/CalculerHypotheses")]
        public string StrategieRetraiteCalculerHypotheses {
            get {
                return ((string)(this["StrategieRetraiteCalculerHypotheses"]));
            }
            set {
                this["StrategieRetraiteCalculerHypotheses"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("api/StrategieRetraite/ValiderRubriquesAdoptePremiere")]
        public string ValiderRubriquesAdoptePremiere {
            get {
                return ((string)(this["ValiderRubriquesAdoptePremiere"]));
            }
            set {
                this["ValiderRubriquesAdoptePremiere"] = value;
            }
        }
    }
}
