using TortaTix.Wpf.Views.UserControls.ucStatutRem.ucRemunerationDir;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Effects;
using System.Windows.Media.Media3D;
using System.Windows.Media.TextFormatting;
using System.Windows.Shell;


namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucRemunerationDir {
    public partial class ucSituationActuelle : System.Windows.Controls.UserControl {
        
        public ucSituationActuelle() {
            this.InitializeComponent();
        }
    }
}

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucRemunerationDir {
    
    
    public partial class ucSituationComparee : System.Windows.Controls.UserControl {
        
        public ucSituationComparee() {
            this.InitializeComponent();
        }
    }
}

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucFiscaliteDirigeant {
    
    
    public partial class ucParamCalculImpot : System.Windows.Controls.UserControl {
        
        public static readonly System.Windows.DependencyProperty QuestionsProperty = System.Windows.DependencyProperty.Register(QuestionsPropertyName, 
            typeof(System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>), typeof(ucParamCalculImpot), 
                new System.Windows.UIPropertyMetadata(null));
        
        public const string QuestionsPropertyName = "Questions";
        
        public ucParamCalculImpot() {
            this.InitializeComponent();
        }
        
        public System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> Questions {
            get {
                return ((System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>)(this.GetValue(QuestionsProperty)));
            }
            set {
                this.SetValue(QuestionsProperty, value);
            }
        }
    }
}

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucFiscaliteDirigeant {
    
    
    public partial class ucParamFiscDirigeant : System.Windows.Controls.UserControl {
        
        public static readonly System.Windows.DependencyProperty QuestionsProperty = System.Windows.DependencyProperty.Register(QuestionsPropertyName, 
            typeof(System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>), typeof(ucParamFiscDirigeant), 
                new System.Windows.UIPropertyMetadata(null));
        
        public const string QuestionsPropertyName = "Questions";
        
        public ucParamFiscDirigeant() {
            this.InitializeComponent();
        }
        
        public System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> Questions {
            get {
                return ((System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>)(this.GetValue(QuestionsProperty)));
            }
            set {
                this.SetValue(QuestionsProperty, value);
            }
        }
    }
}

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucFiscaliteDirigeant {
    
    
    public partial class ucRevenuNonProFoyer : System.Windows.Controls.UserControl {
        
        public static readonly System.Windows.DependencyProperty QuestionsProperty = System.Windows.DependencyProperty.Register(QuestionsPropertyName, 
            typeof(System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>), typeof(ucRevenuNonProFoyer), 
                new System.Windows.UIPropertyMetadata(null));
        
        public const string QuestionsPropertyName = "Questions";
        
        public ucRevenuNonProFoyer() {
            this.InitializeComponent();
        }
        
        public System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> Questions {
            get {
                return ((System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>)(this.GetValue(QuestionsProperty)));
            }
            set {
                this.SetValue(QuestionsProperty, value);
            }
        }
    }
}

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucFiscaliteDirigeant {
    
    
    public partial class ucRevenuProFoyer : System.Windows.Controls.UserControl {
        
        public static readonly System.Windows.DependencyProperty QuestionsProperty = System.Windows.DependencyProperty.Register(QuestionsPropertyName, 
            typeof(System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>), typeof(ucRevenuProFoyer), 
                new System.Windows.UIPropertyMetadata(null));
        
        public const string QuestionsPropertyName = "Questions";
        
        public ucRevenuProFoyer() {
            this.InitializeComponent();
        }
        
        public System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> Questions {
            get {
                return ((System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>)(this.GetValue(QuestionsProperty)));
            }
            set {
                this.SetValue(QuestionsProperty, value);
            }
        }
    }
}

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucFiscaliteDirigeant {
    
    
    public partial class ucRevenusExceptionnels : System.Windows.Controls.UserControl {
        
        public static readonly System.Windows.DependencyProperty QuestionsProperty = System.Windows.DependencyProperty.Register(QuestionsPropertyName, 
            typeof(System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>), typeof(ucRevenusExceptionnels), 
                new System.Windows.UIPropertyMetadata(null));
        
        public const string QuestionsPropertyName = "Questions";
        
        public ucRevenusExceptionnels() {
            this.InitializeComponent();
        }
        
        public System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> Questions {
            get {
                return ((System.Collections.Generic.Dictionary<int, Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>)(this.GetValue(QuestionsProperty)));
            }
            set {
                this.SetValue(QuestionsProperty, value);
            }
        }
    }
}

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucCotisationsDir {
    
    
    public partial class ucCotisationsFacultatives : System.Windows.Controls.UserControl {
        
        private GalaSoft.MvvmLight.CommandWpf.RelayCommand _openPrestationsSocialesCommand;
        
        public ucCotisationsFacultatives() {
            this.InitializeComponent();
            foreach(System.Windows.UIElement Element in stackCartouches.Children) {
                Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM.ucCartoucheStatutAComparer Cartouche = (Element as Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM.ucCartoucheStatutAComparer);
                if ((Cartouche != null)) {
                    if ((Cartouche.Name == "cartoucheStatutActuel")) {
                        Cartouche.IsActive = true;
                    }
                    else {
                        Cartouche.IsActive = false;
                    }
                }
            }
        }
        
        public GalaSoft.MvvmLight.CommandWpf.RelayCommand OpenPrestationsSocialesCommand {
            get {
                return this._openPrestationsSocialesCommand ?? (this._openPrestationsSocialesCommand = new GalaSoft.MvvmLight.CommandWpf.RelayCommand(this.OpenPrestationsSociales));
            }
        }
        
        private void OpenPrestationsSociales() {
            TortaTix.Wpf.ViewModels.ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            TortaTix.Wpf.Views.Windows.StatutRem.PrestationsSocialesWindow PresWind = new TortaTix.Wpf.Views.Windows.StatutRem.PrestationsSocialesWindow() {
                DataContext = this.DataContext
            };
            TortaTix.Wpf.ViewModels.STATUTREMVM.StatutRemCotisationDirViewModel CotDirVM = ((TortaTix.Wpf.ViewModels.STATUTREMVM.StatutRemCotisationDirViewModel)(PresWind.DataContext));
            foreach (System.Collections.Generic.KeyValuePair<Welvovo.Model.Entity.ResultatStatutRem.ETypesSituation, TortaTix.Wpf.Model.STATUTREM.Ecran3Cotisations.ModelEcran3CotDir> Val in CotDirVM.QuestionsBySituation) {
                Val.Value.EstPrestationsSociales = true;
            }
            PresWind.ShowDialog();
            foreach (System.Collections.Generic.KeyValuePair<Welvovo.Model.Entity.ResultatStatutRem.ETypesSituation, TortaTix.Wpf.Model.STATUTREM.Ecran3Cotisations.ModelEcran3CotDir> Val in CotDirVM.QuestionsBySituation) {
                Val.Value.EstPrestationsSociales = false;
            }
            TortaTix.Wpf.ViewModels.ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }
        
        private void cartouches_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM.ucCartoucheStatutAComparer Cartouche = ((Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM.ucCartoucheStatutAComparer)(sender));
            TortaTix.Wpf.ViewModels.STATUTREMVM.StatutRemCotisationDirViewModel CotDirVM = ((TortaTix.Wpf.ViewModels.STATUTREMVM.StatutRemCotisationDirViewModel)(this.DataContext));
            int ValNum = ((int)(Cartouche.TypesSituation));
            Welvovo.Model.Entity.ResultatStatutRem.ETypesSituation Val = default(Welvovo.Model.Entity.ResultatStatutRem.ETypesSituation);
            foreach (Welvovo.Model.Entity.ResultatStatutRem.ETypesSituation item in Enum.GetValues(typeof(Welvovo.Model.Entity.ResultatStatutRem.ETypesSituation))) {
                if (((int)(item) == ValNum)) {
                    Val = item;
                }
            }
            CotDirVM.QuestionBySituationChoisi = CotDirVM.QuestionsBySituation[Val];
            foreach(System.Windows.UIElement Element in stackCartouches.Children) {
                Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM.ucCartoucheStatutAComparer Cart = (Element as Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM.ucCartoucheStatutAComparer);
                if ((Cart != null)) {
                    Cart.IsActive = false;
                }
            }
            Cartouche.IsActive = true;
        }
    }
}

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucCotisationsDir {
    
    
    public partial class ucDividendesAExclureGerantMajo : System.Windows.Controls.UserControl {
        
        public ucDividendesAExclureGerantMajo() {
            this.InitializeComponent();
        }
    }
}

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucCotisationsDir {
    
    
    public partial class ucDividendesConjointEnfant : System.Windows.Controls.UserControl {
        
        public ucDividendesConjointEnfant() {
            this.InitializeComponent();
        }
    }
}

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucCotisationsDir {
    
    
    public partial class ucEpargneSalariale : System.Windows.Controls.UserControl {
        
        public ucEpargneSalariale() {
            this.InitializeComponent();
        }
        
        private void bt_Click(object sender, System.Windows.RoutedEventArgs e) {
            System.Windows.Controls.Button Bt = ((System.Windows.Controls.Button)(sender));
            borderERE.Opacity = 0.4;
            borderPEP.Opacity = 0.4;
            borderPrimes.Opacity = 0.4;
            stackPEP.Visibility = System.Windows.Visibility.Hidden;
            stackERE.Visibility = System.Windows.Visibility.Hidden;
            stackPrimes.Visibility = System.Windows.Visibility.Hidden;
            if ((Bt.Name == "btERE")) {
                stackERE.Visibility = System.Windows.Visibility.Visible;
                btERE.Opacity = 1;
                borderERE.Opacity = 1;
            }
            else if ((Bt.Name == "btPEP")) {
                stackPEP.Visibility = System.Windows.Visibility.Visible;
                btPEP.Opacity = 1;
                borderPEP.Opacity = 1;
            }
            else if ((Bt.Name == "btPrimes")) {
                stackPrimes.Visibility = System.Windows.Visibility.Visible;
                btPrimes.Opacity = 1;
                borderPrimes.Opacity = 1;
            }
        }
    }
}

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucCotisationsDir {
    
    
    public partial class ucParametresCalcul : System.Windows.Controls.UserControl {
        
        public static readonly System.Windows.DependencyProperty QuestionsProperty = System.Windows.DependencyProperty.Register(QuestionsPropertyName, 
            typeof(System.Collections.Generic.List<Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>), typeof(ucParametresCalcul), 
                new System.Windows.UIPropertyMetadata(null));
        
        public const string QuestionsPropertyName = "Questions";
        
        public System.Collections.Generic.List<Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> Questions {
            get {
                return ((System.Collections.Generic.List<Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>)(this.GetValue(QuestionsProperty)));
            }
            set {
                this.SetValue(QuestionsProperty, value);
            }
        }
        
        public ucParametresCalcul() {
            this.InitializeComponent();
        }
        
        private System.Collections.Generic.List<Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> GetAllQuestions() {
            return this.FindVisualChildren<Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>(this).ToList();
        }
        
        private System.Collections.Generic.IEnumerable<T> FindVisualChildren<T>(System.Windows.DependencyObject depObj) where T : System.Windows.DependencyObject {
            if ((depObj != null)) {
                for (int i = 0; (i < System.Windows.Media.VisualTreeHelper.GetChildrenCount(depObj)); i = (i + 1)) {
                    System.Windows.DependencyObject child = System.Windows.Media.VisualTreeHelper.GetChild(depObj, i);
                    if (((child != null) 
                                && (child is T))) {
                        yield return ((T)(child));
                    }
                    foreach (T childOfChild in this.FindVisualChildren<T>(child)) {
                        yield return childOfChild;
                    }
                }
            }
        }
        
        private void UserControl_Loaded(object sender, System.Windows.RoutedEventArgs e) {
            Questions = GetAllQuestions();
        }
    }
}
