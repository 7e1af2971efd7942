/*
 * Backs a modal window that hosts a content view model in ViewModelControl and shows extra
 * commands chosen by that content's type. RegisterCustomAction stores named commands for each view
 * model type. Whenever the content changes, or an action is registered for the type currently
 * shown, CustomsActions is pointed at that type's list. CloseModal closes whichever open
 * ModalWindow uses this instance as its DataContext.
 */
using TortaTix.Wpf.Views.Windows;
using GalaSoft.MvvmLight;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.Linq;
using TortaTix.Wpf.Asserts.MVVMExtension;
using Welvovo.Controls.Base;
using System.Windows;
using TortaTix.Wpf.Helpers;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.ViewModels
{
	public class ModalViewModel : ViewModelBase, IModalDialogViewModel
	{
		/// <summary>
		/// Keyed by exact runtime type, so actions registered for a base type are not picked up for
		/// a derived content view model.
		/// </summary>
		private readonly Dictionary<Type, List<NamedRelayCommand>> _navigationCustomActions = new Dictionary<Type, List<NamedRelayCommand>>();

		public const string NeedMousePositionPropertyName = "NeedMousePosition";
		private bool? _needMousePosition = false;
		public bool? NeedMousePosition
		{
			get
			{
				return _needMousePosition;
			}
			set
			{
				if (_needMousePosition == value)
				{
					return;
				}
				_needMousePosition = value;
				RaisePropertyChanged(NeedMousePositionPropertyName);
			}
		}

		public void RegisterCustomAction(Type viewmModelType, string actionName, Action commandAction)
		{
			if (!_navigationCustomActions.ContainsKey(viewmModelType))
			{
				_navigationCustomActions.Add(viewmModelType, new List<NamedRelayCommand>());
			}
			// Duplicates are not checked; registering the same name twice adds two commands.
			_navigationCustomActions[viewmModelType].Add(new NamedRelayCommand(commandAction) { CommandName = actionName });
			if (viewmModelType == ViewModelControl?.GetType())
			{
				// A new list, so the setter sees a change and the view shows the added command.
				CustomsActions = new List<NamedRelayCommand>(_navigationCustomActions[viewmModelType]);
			}
		}

		private void SetCustomsActions(Type viewModelType)
		{
			// A type with no registrations gets a new empty list, so this method never sets
			// CustomsActions to null.
			CustomsActions =
				 _navigationCustomActions.ContainsKey(viewModelType)
					  ? _navigationCustomActions[viewModelType]
					  : new List<NamedRelayCommand>();
		}

		/// <summary>
		/// Always true, however the modal closes.
		/// </summary>
		public bool? DialogResult => true;

		public const string ViewModelControlPropertyName = "ViewModelControl";

		private ViewModelBase _viewModelControl;

		public ViewModelBase ViewModelControl
		{
			get
			{
				return _viewModelControl;
			}

			set
			{
				if (_viewModelControl == value)
				{
					return;
				}

				_viewModelControl = value;
				// Switching the content swaps in the action list for the new content's type.
				SetCustomsActions(value.GetType());
				RaisePropertyChanged(ViewModelControlPropertyName);
			}
		}

		public const string TitlePropertyName = "Title";

		private string _title = string.Empty;

		public string Title
		{
			get
			{
				return _title;
			}

			set
			{
				if (_title == value)
				{
					return;
				}

				_title = value;
				RaisePropertyChanged(TitlePropertyName);
			}
		}

		public const string CustomsActionsPropertyName = "CustomsActions";

		private List<NamedRelayCommand> _customsActions = new List<NamedRelayCommand>();

		public List<NamedRelayCommand> CustomsActions
		{
			get
			{
				return _customsActions;
			}

			set
			{
				if (_customsActions == value)
				{
					return;
				}

				_customsActions = value;
				RaisePropertyChanged(CustomsActionsPropertyName);
			}
		}

		public int Mission { get; internal set; }

		public void CloseModal()
		{
			// Only the window whose DataContext is this view model closes; if no such window is
			// open, nothing happens.
			Application.Current.Windows
							.OfType<ModalWindow>()
							.FirstOrDefault(modal => modal.DataContext == this)?.Close();
		}
	}
}
