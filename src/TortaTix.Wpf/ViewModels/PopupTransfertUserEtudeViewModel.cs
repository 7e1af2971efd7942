/*
 * Holds the users offered when a study is handed over, plus the one picked. The user list is
 * fetched once from the data service in the constructor and copied into a List, so later changes
 * in the service are not seen until a new instance is built. Both property setters do nothing when
 * given the same reference, so bindings are notified only on a real change.
 */
using System.Collections.Generic;
using System.Linq;
using Welvovo.Model.Entity;
using TortaTix.Wpf.Services.Interfaces;
using GalaSoft.MvvmLight;

namespace TortaTix.Wpf.ViewModels
{
    public class PopupTransfertUserEtudeViewModel : ViewModelBase
    {
        public readonly IDataService _dataService;

        #region ListUsers

        /// <summary>
        /// The <see cref="ListUsers" /> property's name.
        /// </summary>
        public const string ListUsersPropertyName = "ListUsers";

        private List<User> _listUsers;

        /// <summary>
        /// Sets and gets the ListUsers property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public List<User> ListUsers
        {
            get
            {
                return _listUsers;
            }

            set
            {
                // Compares references, so assigning a new list with the same users still raises
                // the change.
                if (_listUsers == value)
                {
                    return;
                }

                _listUsers = value;
                RaisePropertyChanged(ListUsersPropertyName);

            }
        }
        #endregion

        #region SelectedUser

        /// <summary>
        /// The <see cref="SelectedUser" /> property's name.
        /// </summary>
        public const string SelectedUserPropertyName = "SelectedUser";

        private User _selectedUser;

        /// <summary>
        /// Sets and gets the SelectedUser property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public User SelectedUser
        {
            get
            {
                return _selectedUser;
            }

            set
            {
                if (_selectedUser == value)
                {
                    return;
                }

                _selectedUser = value;
                RaisePropertyChanged(SelectedUserPropertyName);

            }


        }
        #endregion

        /// <summary>
        /// The service must be ready when this runs, since GetUsers is called here and not on
        /// display.
        /// </summary>
        public PopupTransfertUserEtudeViewModel(IDataService dataService)
        {
            _dataService = dataService;
            ListUsers = _dataService.GetUsers().ToList();
        }
    }
}
