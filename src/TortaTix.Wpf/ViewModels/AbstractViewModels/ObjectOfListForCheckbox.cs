/*
 * Checkbox item for a list, with an order, a numeric id and a label, observable checked and
 * enabled flags, and an optional collection of sub-items. The two flag setters return early when
 * the value is unchanged, so the view is notified only on real changes. The sub-item setter has no
 * such check and notifies on every assignment, even when the same collection is set again.
 */
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using CommunityToolkit.Mvvm.ComponentModel;
using System.Collections.ObjectModel;

namespace TortaTix.Wpf.ViewModels.AbstractViewModels
{
    public class ObjectOfListForCheckbox : ObservableObject
    {
        public const string IsCheckedPropertyName = "IsChecked";
        private bool _isChecked = false;

        public const string IsEnabledPropertyName = "IsEnabled";
        /// <summary>
        /// Items start enabled and unchecked.
        /// </summary>
        private bool _isEnabled = true;

        private ObservableCollection<ListCheckBoxItem> _subItems;

        public int Ordre { get; set; }

        public double Id { get; set; }

        public string Libelle { get; set; }

        public bool IsChecked
        {
            get
            {
                return _isChecked;
            }

            set
            {
                if (_isChecked == value)
                {
                    return;
                }

                _isChecked = value;
                OnPropertyChanged(IsCheckedPropertyName);
            }
        }

        public bool IsEnabled
        {
            get
            {
                return _isEnabled;
            }

            set
            {
                if (_isEnabled == value)
                {
                    return;
                }

                _isEnabled = value;
                OnPropertyChanged(IsEnabledPropertyName);
            }
        }

        public ObservableCollection<ListCheckBoxItem> SubItems
        {
            get { return _subItems; }
            // The parameterless call takes the caller member name, so the notification carries
            // "SubItems" without a name constant.
            set { _subItems = value; OnPropertyChanged(); }
        }
    }
}
