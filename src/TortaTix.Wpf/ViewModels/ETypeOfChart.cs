/*
 * Names the two zoomRIS chart kinds: bar and donut.
 */
namespace TortaTix.Wpf.ViewModels
{
    public enum ETypeOfChart
    {
        zoomRISBarChart,
        zoomRISDonutChart
    }
}
