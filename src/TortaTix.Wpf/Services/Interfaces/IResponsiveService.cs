/*
 * Declares an interface with no members, so implementing it requires nothing.
 */
namespace TortaTix.Wpf.Services.Interfaces
{
    public interface IResponsiveService
    {
    }
}
