/*
 * Starts loading the yearly ceiling list from the web service in the constructor, repeating the
 * call until it returns a non-null list, then logs one telemetry event; GetPass picks the entry
 * whose Annee equals the requested year.
 */
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model;
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.ApplicationInsights.DataContracts;

namespace TortaTix.Wpf.Services.Implementations
{
	public class PassService : IPassService
	{
		public List<Pass> LesPASS { get; private set; }
		public IWebDataService WebDataService { get; }

		public PassService(IWebDataService webDataService)
		{
			WebDataService = webDataService;


			GetListPass();
		}

		public async void GetListPass()
		{
			try
			{
				while (LesPASS == null)
				{
					LesPASS = await WebDataService.GetListePASSAsync();
				}
			}
			catch (Exception)
			{
				return;
			}

			App.InsightHelper.TrackEvent(new EventTelemetry("PassService/GetListPass"));
		}

		public Pass GetPass(int annee)
		{
			// Before the constructor's load has ended, the list is read once here, off the caller's
			// thread, and waited for.
			if (LesPASS == null)
			{
				LesPASS = System.Threading.Tasks.Task.Run(() => WebDataService.GetListePASSAsync()).GetAwaiter().GetResult();
			}

			// First throws when no entry has that year.
			return LesPASS.First(pass => pass.Annee == annee);
		}
	}
}
