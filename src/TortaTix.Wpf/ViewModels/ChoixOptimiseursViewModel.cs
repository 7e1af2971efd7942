/*
 * Opens one of three optimisation tools from a modal dialog. Each load command runs the same
 * sequence. It reads the OS name and tries the installed store app when the name contains "10",
 * "11" or "8". Otherwise it falls back to a configured link, showing a warning first when the version is
 * not recognised. Link launches are timed and sent as telemetry, and any exception is logged and
 * reported instead of reaching the UI. The close command hands dismissal to the shared modal view
 * model.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using TortaTix.Wpf.Properties;
using System;
using System.Diagnostics;
using Microsoft.VisualBasic.Devices;
using TortaTix.Wpf.Helpers;
using Welvovo.Windows8AppUtils;

namespace TortaTix.Wpf.ViewModels
{
	/// <summary>
	/// Exposes one command per tool plus a close command for binding from the dialog view.
	/// </summary>
	public class ChoixOptimiseursViewModel : ViewModelBase
	{
		private RelayCommand _closeCommand;
		public RelayCommand CloseCommand
		{
			get
			{
				// The command is created on first read and cached, so every binding reuses the
				// same instance.
				return _closeCommand ?? (_closeCommand = new RelayCommand(ExecuteCloseCommand));
			}
		}
		private RelayCommand _loadOptMadelinCommand;
		public RelayCommand LoadOptMadelinCommand
		{
			get
			{
				return _loadOptMadelinCommand ?? (_loadOptMadelinCommand = new RelayCommand(LoadOptimiseursMadelin));
			}
		}
		private RelayCommand _loadOptPerpCommand;
		public RelayCommand LoadOptPerpCommand
		{
			get
			{
				return _loadOptPerpCommand ?? (_loadOptPerpCommand = new RelayCommand(LoadPerp));
			}
		}
		private RelayCommand _loadOptRachatCommand;
		public RelayCommand LoadOptRachatCommand
		{
			get
			{
				return _loadOptRachatCommand ?? (_loadOptRachatCommand = new RelayCommand(LoadRachat));
			}
		}
		private void LoadOptimiseursMadelin()
		{
			try
			{
				var sw = Stopwatch.StartNew();
				var myComputer = new ComputerInfo();

				// Because && binds tighter than ||, the installed-app probe runs only when the OS
				// name matches. A true result means the app was already launched, and returning
				// here skips the timing event, so only link launches are recorded.
				if (myComputer.OSFullName.Contains("10") && TestAndLaunchAppOptimiseur("madelin") || myComputer.OSFullName.Contains("11") && TestAndLaunchAppOptimiseur("madelin") || myComputer.OSFullName.Contains("8") && TestAndLaunchAppOptimiseur("madelin"))
					return;

				// Madelin has a separate link per version, and "10" is tested first. For example,
				// "Microsoft Windows 10 Pro" selects MadelinW10.
				if (myComputer.OSFullName.Contains("10") || myComputer.OSFullName.Contains("11"))
					Process.Start(Settings.Default.MadelinW10);
				else if (myComputer.OSFullName.Contains("8"))
					Process.Start(Settings.Default.MadelinW8);
				else
				{
					// The message box blocks until it is dismissed. Only after that does the
					// fallback link open.
					System.Windows.Forms.MessageBox.Show(string.Format("Nous ne détectons pas correctement la version de votre système d'exploitation.{0}Il se peut qu'il soit incompatible avec les optimiseurs.{0}Nous vous rappelons que les optimiseurs nécessitent Windows 8.1 au minimum.", Environment.NewLine), "OS incompatible ?", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
					Process.Start(Settings.Default.MadelinW0);
				}

				sw.Stop();
				// The elapsed seconds are sent with the event name that identifies this tool.
				App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("ChoixOptimiseursViewModel/LoadOptimiseursMadelin"), sw.Elapsed.TotalSeconds);
			}
			catch (Exception ex)
			{
				// Failures from settings, the app probe or Process.Start are logged and reported
				// but not rethrown, so the command never throws into the bound UI.
				LogHelper.MessageError(ex);
				App.InsightHelper.TrackNonFatalExceptions(ex);
			}
		}

		private void LoadRachat()
		{
			try
			{
				var sw = Stopwatch.StartNew();
				var myComputer = new ComputerInfo();

				if (myComputer.OSFullName.Contains("10") && TestAndLaunchAppOptimiseur("rachat") || myComputer.OSFullName.Contains("11") && TestAndLaunchAppOptimiseur("rachat") || myComputer.OSFullName.Contains("8") && TestAndLaunchAppOptimiseur("rachat"))
					return;

				// Unlike Madelin, this tool uses one link for both "10" and "8".
				if (myComputer.OSFullName.Contains("10") || myComputer.OSFullName.Contains("11") || myComputer.OSFullName.Contains("8"))
					Process.Start(Settings.Default.RachatW8or10);
				else
				{
					System.Windows.Forms.MessageBox.Show(string.Format("Nous ne détectons pas correctement la version de votre système d'exploitation.{0}Il se peut qu'il soit incompatible avec les optimiseurs.{0}Nous vous rappelons que les optimiseurs nécessitent Windows 8.1 au minimum.", Environment.NewLine), "OS incompatible ?", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
					Process.Start(Settings.Default.RachatW0);
				}

				sw.Stop();
				App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("ChoixOptimiseursViewModel/LoadRachat"), sw.Elapsed.TotalSeconds);
			}
			catch (Exception ex)
			{
				LogHelper.MessageError(ex);
				App.InsightHelper.TrackNonFatalExceptions(ex);
			}
		}

		private void LoadPerp()
		{
			try
			{
				var sw = Stopwatch.StartNew();
				var myComputer = new ComputerInfo();

				if (myComputer.OSFullName.Contains("10") && TestAndLaunchAppOptimiseur("perp") || myComputer.OSFullName.Contains("11") && TestAndLaunchAppOptimiseur("perp") || myComputer.OSFullName.Contains("8") && TestAndLaunchAppOptimiseur("perp"))
					return;

				if (myComputer.OSFullName.Contains("10") || myComputer.OSFullName.Contains("11") || myComputer.OSFullName.Contains("8"))
					Process.Start(Settings.Default.PerpW8or10);
				else
				{
					System.Windows.Forms.MessageBox.Show(string.Format("Nous ne détectons pas correctement la version de votre système d'exploitation.{0}Il se peut qu'il soit incompatible avec les optimiseurs.{0}Nous vous rappelons que les optimiseurs nécessitent Windows 8.1 au minimum.", Environment.NewLine), "OS incompatible ?", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
					Process.Start(Settings.Default.PerpW0);
				}

				sw.Stop();
				App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("ChoixOptimiseursViewModel/LoadPerp"), sw.Elapsed.TotalSeconds);
			}
			catch (Exception ex)
			{
				LogHelper.MessageError(ex);
				App.InsightHelper.TrackNonFatalExceptions(ex);
			}
		}

		/// <summary>
		/// Maps the tool key to its package identifier and launcher. It returns true only when that
		/// package is installed and its launcher was called. An unknown key returns false.
		/// </summary>
		private Boolean TestAndLaunchAppOptimiseur(string optimiseurType)
		{
			if (optimiseurType == "madelin")
			{
				if (AppUtils.IsAppInstalled("WELVOVO.OptimiseurMadelin"))
				{
					AppUtils.LaunchAppOptimiseurMadelin();
					return true;
				}
			}
			else if (optimiseurType == "perp")
			{
				if (AppUtils.IsAppInstalled("WELVOVO.OptimiseurPerp"))
				{
					AppUtils.DefaultLaunchPerpAsync();
					return true;
				}
			}
			else if (optimiseurType == "rachat")
			{
				if (AppUtils.IsAppInstalled("WELVOVO.OptimiseurRachat"))
				{
					AppUtils.LaunchAppOptimiseurRachat();
					return true;
				}
			}

			return false;
		}

		private void ExecuteCloseCommand()
		{
			// The dialog does not close itself; the shared modal view model performs the close.
			ViewModelLocator.ModalVM.CloseModal();
		}
	}
}
