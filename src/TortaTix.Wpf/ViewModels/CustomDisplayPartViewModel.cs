/*
 * View model for a custom toast notification that shows a title, a message and an image.
 * DisplayPart creates one CustomDisplayPart bound to this instance on first access and returns
 * that same view afterwards. The class raises its own PropertyChanged so the toast view updates
 * when Title, Message or ImageSource change.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;
using TortaTix.Wpf.Views.UserControls;
using ToastNotifications.Core;

namespace TortaTix.Wpf.ViewModels
{
	public class CustomDisplayPartViewModel : NotificationBase, INotifyPropertyChanged
	{

		private CustomDisplayPart _displayPart;
		private string _title;
		private string _message;
		private string _imageSource;

		public override NotificationDisplayPart DisplayPart
		{
			get
			{
                return _displayPart ?? (_displayPart = new CustomDisplayPart(this));
			}
		}

		/// <summary>
		/// The message goes to the base constructor as well as to Message; the second base argument
		/// is null.
		/// </summary>
		public CustomDisplayPartViewModel(string title, string message, string sourceImage) : base(message, null)
		{
			Message = message;
			ImageSource = sourceImage;
			Title = title;
		}

		public string Title
		{
			get
			{
                return _title;
			}
			set
			{
                _title = value;
				OnPropertyChanged();
			}
		}



		public string Message
		{
			get
			{
                return _message;
			}
			set
			{
                _message = value;
				OnPropertyChanged();
			}
		}

		public string ImageSource
		{
			get
			{
                return _imageSource;
			}
			set
			{
                _imageSource = value;
				OnPropertyChanged();
			}
		}

		public event PropertyChangedEventHandler PropertyChanged;

		protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
		{
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
		}

	}
}
