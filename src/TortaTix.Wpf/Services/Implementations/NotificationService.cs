/*
 * Reads once, at construction, how many seconds a pop-up stays and how many may show at once,
 * defaulting to 5 and 1 when a value is zero; the notifier is built from those two values on first
 * use, and Show forwards each message to it.
 */
using System;
using TortaTix.Wpf.Extensions;
using System.Windows;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model;
using ToastNotifications;
using ToastNotifications.Lifetime;
using ToastNotifications.Position;

namespace TortaTix.Wpf.Services.Implementations
{
	public class NotificationService : INotificationService
	{
		private readonly int Delay;
		private readonly int MaxNotifications;

		public NotificationService(IDataService dataService)
		{
			var parametres = dataService.GetParametres();

			// A null first record or a null display time leaves both fields at zero, so the
			// defaults below apply.
			if (parametres[0]?.TempsAffichageNotifications != null)
			{
				Delay = (int)parametres[0].TempsAffichageNotifications.Value;
				MaxNotifications = (int)(parametres[0].NbreNotificationsMax ?? 0);
			}

			if (Delay == 0)
			{
				Delay = 5;
			}

			if (MaxNotifications == 0)
			{
				MaxNotifications = 1;
			}
		}

		private Notifier _notifier;
		/// <summary>
		/// Created on first access, which needs Application.Current to exist at that point; pop-ups
		/// are placed at the primary screen's bottom-left corner, offset 10 units on each axis.
		/// </summary>
		public Notifier Notifier => _notifier ?? (_notifier = new Notifier(cfg =>
																			{
																				cfg.LifetimeSupervisor =
																								new TimeAndCountBasedLifetimeSupervisor(TimeSpan.FromSeconds(Delay),
																																			MaximumNotificationCount
																																							.FromCount(MaxNotifications));
																				cfg.PositionProvider = new PrimaryScreenPositionProvider(Corner.BottomLeft, 10, 10);
																				cfg.Dispatcher = Application.Current.Dispatcher;
																			}));

		public void Show(string title, string message, string sourceImage)
		{
			Notifier.ShowCustomMessage(title, message, sourceImage);
		}
	}
}
