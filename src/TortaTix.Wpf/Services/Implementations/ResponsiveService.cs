/*
 * Holds no state and does nothing beyond construction.
 */
using TortaTix.Wpf.Services.Interfaces;

namespace TortaTix.Wpf.Services.Implementations
{
	public class ResponsiveService : IResponsiveService
	{
		public ResponsiveService()
		{
		}
	}
}
