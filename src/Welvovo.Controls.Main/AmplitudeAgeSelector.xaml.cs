/*
 * Hosts a range selector bounded by MinimumDate and MaximumDate, with a label at each end that
 * shows the client's age at that bound, measured from DateOfBirth. Every public setting is a
 * dependency property so a view model can bind to it. The three date properties share one change
 * path: each sets its own loaded flag and calls InitialiseValues, which rebuilds CustomLabels only
 * after all three flags are set. User input flows the other way: moving the range start sets
 * IsStartDateChanged, and pressing Enter in the date picker's text box parses its text into
 * SelectedStartDate. The second namespace declares two nullability marker attributes used by the
 * [NotNull] annotation.
 */
namespace Welvovo.Controls.Main
{
    using Welvovo.Controls.Base.Converters;
    using Welvovo.Controls.Base.Extensions;
    using GalaSoft.MvvmLight.CommandWpf;
    using Syncfusion.Windows.Controls.Input;
    using System;
    using System.Collections.ObjectModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Controls.Primitives;
    using System.Windows.Input;
    using System.Windows.Media;

    /// <summary>
    /// Logique d'interaction pour AmplitudeAgeSelector.xaml
    /// </summary>
    public partial class AmplitudeAgeSelector : UserControl
    {
        #region Champs

        /// <summary>
        /// Each property's name lives in a public constant that its registration passes to
        /// Register, so code can name the property without repeating a string literal.
        /// </summary>
        public const string IsDarkModePropertyName = "IsDarkMode";

        public static readonly DependencyProperty IsDarkModeProperty = DependencyProperty.Register(
            IsDarkModePropertyName,
            typeof(bool),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata(false));

        public const string DepartAnticipeDateMinimaleVisibilityPropertyName = "DepartAnticipeDateMinimaleVisibility";

        public static readonly DependencyProperty DepartAnticipeDateMinimaleVisibilityProperty = DependencyProperty.Register(
            DepartAnticipeDateMinimaleVisibilityPropertyName,
            typeof(bool),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata(false));

        /// <summary>
        /// Holds the two endpoint labels; LoadCustomLabelsAges clears and refills this same
        /// instance, so a binding to it sees every rebuild, whereas replacing it through the setter
        /// raises no change notification.
        /// </summary>
        [NotNull]
        public ObservableCollection<Items> CustomLabels { get; set; } = new ObservableCollection<Items>();

        public const string MinimumDatePropertyName = "MinimumDate";
        /// <summary>
        /// The default DateTime.Now is evaluated once when the type is initialized, so every
        /// instance that never sets MinimumDate shares that same moment.
        /// </summary>
        public static readonly DependencyProperty MinimumDateProperty = DependencyProperty.Register(
            MinimumDatePropertyName,
            typeof(DateTime),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata(
                DateTime.Now,
                (depObj, depPropChangedArgs) =>
                    {
                        // WPF runs this only when the effective value actually changes, so setting
                        // a value equal to the current one, including the initial default, leaves
                        // the loaded flag unset.
                        if ((depObj is AmplitudeAgeSelector ctrl) && (depPropChangedArgs.NewValue is DateTime))
                        {
                            // Records that this bound has arrived before asking InitialiseValues
                            // to build labels, because that method waits for all three dates.
                            ctrl._isMinimumDateLoaded = true;
                            ctrl.InitialiseValues();
                        }
                    },
                (depObj, value) =>
                    {
                        // Coercion step: a string is parsed with DateTime.TryParse under the
                        // current culture and returned as a DateTime, and any non-string value is
                        // passed through unchanged.
                        if (value is string depPropChanged)
                        {
                            if (DateTime.TryParse(depPropChanged, out var date))
                            {
                                return date;
                            }
                            // Text that does not parse aborts the set with an exception instead of
                            // falling back to a default date.
                            throw new InvalidOperationException("Impossible de convertir la propriété MinimumDate en date");
                        }

                        return value;
                    }));

        public const string MaximumDatePropertyName = "MaximumDate";
        /// <summary>
        /// The default is DateTime.Now plus 25 years, also fixed at type initialization; unlike
        /// MinimumDate, this registration has no coercion step for strings.
        /// </summary>
        public static readonly DependencyProperty MaximumDateProperty = DependencyProperty.Register(
            MaximumDatePropertyName,
            typeof(DateTime),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata(
                DateTime.Now.AddYears(25),
                (depObj, depPropChangedArgs) =>
                    {
                        // Same pattern as MinimumDate: record that the upper bound has arrived,
                        // then try to build the labels.
                        if ((depObj is AmplitudeAgeSelector ctrl) && (depPropChangedArgs.NewValue is DateTime))
                        {
                            ctrl._isMaximumDateLoaded = true;
                            ctrl.InitialiseValues();
                        }
                    }));

        public const string DateOfBirthPropertyName = "DateOfBirth";
        /// <summary>
        /// Defaults to DateTime.MinValue; the labels measure ages from the Date part of this value,
        /// so any time of day is ignored.
        /// </summary>
        public static readonly DependencyProperty DateOfBirthProperty = DependencyProperty.Register(
            DateOfBirthPropertyName,
            typeof(DateTime),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata(
                DateTime.MinValue,
                (depObj, depPropChangedArgs) =>
                    {
                        // A binding that supplies DateTime.MinValue while the property still holds
                        // that default raises no callback, so the labels stay empty until a
                        // different birth date arrives.
                        if ((depObj is AmplitudeAgeSelector ctrl) && (depPropChangedArgs.NewValue is DateTime))
                        {
                            ctrl._isDateOfBirthLoaded = true;
                            ctrl.InitialiseValues();
                        }
                    },
                (depObj, value) =>
                    {
                        // Same string parsing as MinimumDate, with its own error message.
                        if (value is string depPropChanged)
                        {
                            if (DateTime.TryParse(depPropChanged, out var date))
                            {
                                return date;
                            }
                            throw new InvalidOperationException("Impossible de convertir la propriété DateOfBirth en date");
                        }

                        return value;
                    }));

        public const string IsStartDateChangedPropertyName = "IsStartDateChanged";
        /// <summary>
        /// Set by the range-start handler below; this class only ever sets it to true and never
        /// clears it.
        /// </summary>
        public static readonly DependencyProperty IsStartDateChangedProperty = DependencyProperty.Register(
            IsStartDateChangedPropertyName,
            typeof(bool),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata(false));

        public const string SelectedStartDatePropertyName = "SelectedStartDate";
        /// <summary>
        /// No change callback, so updating the selected start date never touches CustomLabels; the
        /// Enter-key handler writes it.
        /// </summary>
        public static readonly DependencyProperty SelectedStartDateProperty = DependencyProperty.Register(
            SelectedStartDatePropertyName,
            typeof(DateTime),
            typeof(AmplitudeAgeSelector),
            new FrameworkPropertyMetadata(DateTime.MinValue));

        public const string MaxIntervalPropertyName = "MaxInterval";
        public static readonly DependencyProperty MaxIntervalProperty = DependencyProperty.Register(
            MaxIntervalPropertyName,
            typeof(int),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata(5));

        public const string MinIntervalPropertyName = "MinInterval";
        public static readonly DependencyProperty MinIntervalProperty = DependencyProperty.Register(
            MinIntervalPropertyName,
            typeof(int),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata(1));

        public const string TauxPleinPropertyName = "TauxPlein";
        /// <summary>
        /// Empty metadata gives a default of default(DateTime) and no change callback; the same
        /// holds for DepartRetraiteDateLegale and DepartAnticipeDateMinimale.
        /// </summary>
        public static readonly DependencyProperty TauxPleinProperty = DependencyProperty.Register(
            TauxPleinPropertyName,
            typeof(DateTime),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata());

        public const string DepartRetraiteDateLegalePropertyName = "DepartRetraiteDateLegale";
        public static readonly DependencyProperty DepartRetraiteDateLegaleProperty = DependencyProperty.Register(DepartRetraiteDateLegalePropertyName, typeof(DateTime), typeof(AmplitudeAgeSelector), new UIPropertyMetadata());

        public const string TxtDateDepartPossiblePropertyName = "TxtDateDepartPossible";
        public static readonly DependencyProperty TxtDateDepartPossibleProperty = DependencyProperty.Register(
            TxtDateDepartPossiblePropertyName,
            typeof(string),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata(string.Empty));

        public const string DepartAnticipeDateMinimalePropertyName = "DepartAnticipeDateMinimale";
        public static readonly DependencyProperty DepartAnticipeDateMinimaleProperty = DependencyProperty.Register(
            DepartAnticipeDateMinimalePropertyName,
            typeof(DateTime),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata());

        public const string CanEditPropertyName = "CanEdit";
        public static readonly DependencyProperty CanEditProperty = DependencyProperty.Register(
            CanEditPropertyName,
            typeof(bool),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata(true));

        public const string MainColorPropertyName = "MainColor";

        public static readonly DependencyProperty MainColorProperty = DependencyProperty.Register(
            MainColorPropertyName,
            typeof(SolidColorBrush),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata());

        public const string AccentColorPropertyName = "AccentColor";

        public static readonly DependencyProperty AccentColorProperty = DependencyProperty.Register(
            AccentColorPropertyName,
            typeof(SolidColorBrush),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata());

        public const string ClickTauxPleinCommandPropertyName = "ClickTauxPleinCommand";

        /// <summary>
        /// This code-behind stores the command properties for the host to supply but never executes
        /// any of them itself.
        /// </summary>
        public static readonly DependencyProperty ClickTauxPleinCommandProperty = DependencyProperty.Register(
            ClickTauxPleinCommandPropertyName,
            typeof(ICommand),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata());

        public const string AgeDepartChangedCommandPropertyName = "AgeDepartChangedCommand";

        public static readonly DependencyProperty AgeDepartChangedCommandProperty = DependencyProperty.Register(
            AgeDepartChangedCommandPropertyName,
            typeof(ICommand),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata());

        public const string BokSaisieDateDepartErrorPropertyName = "BokSaisieDateDepartError";

        public static readonly DependencyProperty BokSaisieDateDepartErrorProperty = DependencyProperty.Register(
            BokSaisieDateDepartErrorPropertyName,
            typeof(bool),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata(false));

        public const string AddOneYearCommandPropertyName = "AddOneYearCommand";

        public static readonly DependencyProperty AddOneYearCommandProperty = DependencyProperty.Register(AddOneYearCommandPropertyName, typeof(ICommand), typeof(AmplitudeAgeSelector), new UIPropertyMetadata());

        public const string RemoveOneYearCommandPropertyName = "RemoveOneYearCommand";

        public static readonly DependencyProperty RemoveOneYearCommandProperty = DependencyProperty.Register(RemoveOneYearCommandPropertyName, typeof(ICommand), typeof(AmplitudeAgeSelector), new UIPropertyMetadata());

        public const string MessageErrorSaisieAgeDepartPropertyName = "MessageErrorSaisieAgeDepart";

        public static readonly DependencyProperty MessageErrorSaisieAgeDepartProperty = DependencyProperty.Register(
            MessageErrorSaisieAgeDepartPropertyName,
            typeof(string),
            typeof(AmplitudeAgeSelector),
            new UIPropertyMetadata(string.Empty));

        /// <summary>
        /// Each flag is set by its date's change callback and never reset; InitialiseValues
        /// requires all three.
        /// </summary>
        private bool _isMinimumDateLoaded;

        private bool _isDateOfBirthLoaded;

        private bool _isMaximumDateLoaded;

        /// <summary>
        /// One converter instance serves both label values; it is called directly rather than
        /// through a binding, with a null parameter and culture.
        /// </summary>
        private readonly DateToDaysConverter dateToDaysConverter = new DateToDaysConverter();
        /// <summary>
        /// Backing field for the lazily created DatePickerKeyDownCommand.
        /// </summary>
        private ICommand _DatePickerKeyDownCommand;

        #endregion

        #region Constructeurs

        public AmplitudeAgeSelector()
        {
            // InitializeComponent must run first so that the element named UCAmplitudeAgeSelector
            // exists; making this control its data context lets bindings inside it resolve to
            // these properties.
            this.InitializeComponent();
            this.UCAmplitudeAgeSelector.DataContext = this;

            this.DataContextChanged += this.AmplitudeAgeSelector_DataContextChanged;
        }

        #endregion

        #region Méthodes

        /// <summary>
        /// When the data context is cleared (new value null), the previous one is put back.
        /// Reassigning raises this event again with a non-null value, so it does not loop. Because
        /// the restored value is set locally, it stops inheriting later data context changes from
        /// the parent.
        /// </summary>
        private void AmplitudeAgeSelector_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (e.NewValue == null)
            {
                this.DataContext = e.OldValue;
            }
        }

        /// <summary>
        /// Rebuilds exactly two entries, one per bound. Each label is the age at that date relative
        /// to DateOfBirth.Date, and each value is the date converted to an int by
        /// DateToDaysConverter. Clearing first stops repeated rebuilds from piling up entries.
        /// </summary>
        private void LoadCustomLabelsAges()
        {
            this.CustomLabels.Clear();
            // The converter's object result is unboxed straight to int, so Convert must return a
            // boxed int for these dates or the cast throws.
            this.CustomLabels.Add(new Items
            {
                label = this.MinimumDate.ToAgeShortString(this.DateOfBirth.Date),
                value = (int)this.dateToDaysConverter.Convert(this.MinimumDate, typeof(int), null, null),
            });
            this.CustomLabels.Add(new Items
            {
                label = this.MaximumDate.ToAgeShortString(this.DateOfBirth.Date),
                value = (int)this.dateToDaysConverter.Convert(this.MaximumDate, typeof(int), null, null),
            });
        }
        #endregion

        #region Accesseurs

        public bool IsDarkMode
        {
            get => (bool)this.GetValue(IsDarkModeProperty);

            set => this.SetValue(IsDarkModeProperty, value);
        }

        public bool DepartAnticipeDateMinimaleVisibility
        {
            get => (bool)this.GetValue(DepartAnticipeDateMinimaleVisibilityProperty);

            set => this.SetValue(DepartAnticipeDateMinimaleVisibilityProperty, value);
        }

        public DateTime MinimumDate
        {
            get => (DateTime)this.GetValue(MinimumDateProperty);

            set => this.SetValue(MinimumDateProperty, value);
        }

        public DateTime MaximumDate
        {
            get => (DateTime)this.GetValue(MaximumDateProperty);

            set => this.SetValue(MaximumDateProperty, value);
        }

        public DateTime DateOfBirth
        {
            get => (DateTime)this.GetValue(DateOfBirthProperty);

            set => this.SetValue(DateOfBirthProperty, value);
        }

        public bool IsStartDateChanged
        {
            get => (bool)this.GetValue(IsStartDateChangedProperty);

            set => this.SetValue(IsStartDateChangedProperty, value);
        }

        public DateTime SelectedStartDate
        {
            get => (DateTime)this.GetValue(SelectedStartDateProperty);

            set => this.SetValue(SelectedStartDateProperty, value);
        }

        public int MaxInterval
        {
            get => (int)this.GetValue(MaxIntervalProperty);

            set => this.SetValue(MaxIntervalProperty, value);
        }

        public int MinInterval
        {
            get => (int)this.GetValue(MinIntervalProperty);

            set => this.SetValue(MinIntervalProperty, value);
        }

        public DateTime TauxPlein
        {
            get => (DateTime)this.GetValue(TauxPleinProperty);

            set => this.SetValue(TauxPleinProperty, value);
        }

        public DateTime DepartRetraiteDateLegale
        {
            get => (DateTime)this.GetValue(DepartRetraiteDateLegaleProperty);

            set => this.SetValue(DepartRetraiteDateLegaleProperty, value);
        }

        public string TxtDateDepartPossible
        {
            get => (string)this.GetValue(TxtDateDepartPossibleProperty);

            set => this.SetValue(TxtDateDepartPossibleProperty, value);
        }

        public DateTime DepartAnticipeDateMinimale
        {
            get => (DateTime)this.GetValue(DepartAnticipeDateMinimaleProperty);

            set => this.SetValue(DepartAnticipeDateMinimaleProperty, value);
        }

        public bool CanEdit
        {
            get => (bool)this.GetValue(CanEditProperty);

            set => this.SetValue(CanEditProperty, value);
        }

        public SolidColorBrush MainColor
        {
            get => (SolidColorBrush)this.GetValue(MainColorProperty);
            set => this.SetValue(MainColorProperty, value);
        }

        public SolidColorBrush AccentColor
        {
            get => (SolidColorBrush)this.GetValue(AccentColorProperty);
            set => this.SetValue(AccentColorProperty, value);
        }

        public ICommand ClickTauxPleinCommand
        {
            get => (ICommand)this.GetValue(ClickTauxPleinCommandProperty);

            set => this.SetValue(ClickTauxPleinCommandProperty, value);
        }

        public ICommand AgeDepartChangedCommand
        {
            get => (ICommand)this.GetValue(AgeDepartChangedCommandProperty);

            set => this.SetValue(AgeDepartChangedCommandProperty, value);
        }

        public bool BokSaisieDateDepartError
        {
            get => (bool)this.GetValue(BokSaisieDateDepartErrorProperty);

            set => this.SetValue(BokSaisieDateDepartErrorProperty, value);
        }

        public ICommand AddOneYearCommand
        {
            get => (ICommand)this.GetValue(AddOneYearCommandProperty);

            set => this.SetValue(AddOneYearCommandProperty, value);
        }

        public ICommand RemoveOneYearCommand
        {
            get => (ICommand)this.GetValue(RemoveOneYearCommandProperty);

            set => this.SetValue(RemoveOneYearCommandProperty, value);
        }

        public string MessageErrorSaisieAgeDepart
        {
            get => (string)this.GetValue(MessageErrorSaisieAgeDepartProperty);

            set => this.SetValue(MessageErrorSaisieAgeDepartProperty, value);
        }

        /// <summary>
        /// Label building waits until each of the three date callbacks has fired at least once, and
        /// then runs on every later change of any of them. For example, with only MinimumDate and
        /// DateOfBirth changed, CustomLabels stays empty; the first MaximumDate change fills it.
        /// </summary>
        private void InitialiseValues()
        {
            if (this._isMinimumDateLoaded && this._isDateOfBirthLoaded && this._isMaximumDateLoaded)
            {
                this.LoadCustomLabelsAges();
            }
        }

        #endregion

        /// <summary>
        /// Handler for the selector's range-start change; it only records that the start moved and
        /// reads nothing from the event arguments.
        /// </summary>
        private void AgeRangeSelector_RangeStartChanged(object sender, RangeStartChagedEventArgs e)
        {
            this.IsStartDateChanged = true;
        }

        /// <summary>
        /// Created on first access and then cached, so every binding receives the same RelayCommand
        /// instance.
        /// </summary>
        public ICommand DatePickerKeyDownCommand
        {
            get
            {
                return this._DatePickerKeyDownCommand ?? (this._DatePickerKeyDownCommand = new RelayCommand<KeyEventArgs>(this.OnDatePickerKeyDown));
            }
        }

        /// <summary>
        /// Only the Return key is acted on; other keys leave SelectedStartDate untouched.
        /// </summary>
        private void OnDatePickerKeyDown(KeyEventArgs args)
        {
            if (args.Key == Key.Return)
            {
                // OriginalSource is cast directly, so a Return key event from any element other
                // than a DatePickerTextBox throws InvalidCastException.
                var dateTxtbox = (DatePickerTextBox)args.OriginalSource;
                // The typed text goes through ConvertStringToDate, and the result replaces
                // SelectedStartDate with no further validation in this class.
                this.SelectedStartDate = dateTxtbox.Text.ConvertStringToDate();
            }
        }
    }
}
namespace System.Diagnostics.CodeAnalysis
{
    using System;

    /// <summary>
    /// Marker attribute with no members, declared internal in the System.Diagnostics.CodeAnalysis
    /// namespace so that the [NotNull] on CustomLabels resolves within this assembly; it is limited
    /// to one use per target and is not inherited.
    /// </summary>
    [AttributeUsage(
        AttributeTargets.Property | AttributeTargets.Field | AttributeTargets.Parameter |
        AttributeTargets.ReturnValue, Inherited = false)]
    internal sealed class NotNullAttribute : Attribute
    {
    }

    /// <summary>
    /// Records a parameter name; AllowMultiple permits several instances on one target, each naming
    /// a different parameter, and nothing here reads ParameterName.
    /// </summary>
    [AttributeUsage(
        AttributeTargets.Property | AttributeTargets.Parameter |
        AttributeTargets.ReturnValue, AllowMultiple = true, Inherited = false)]
    internal sealed class NotNullIfNotNullAttribute : Attribute
    {
        /// <summary>
        /// Gets the associated parameter name
        /// </summary>
        public string ParameterName { get; }

        public NotNullIfNotNullAttribute(string parameterName)
        {
            this.ParameterName = parameterName;
        }
    }
}
