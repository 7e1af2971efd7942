// Stand-in for Syncfusion.Windows.Controls.Input (not served): a masked input box, here a plain WPF TextBox.
using System.Windows.Controls;

namespace Syncfusion.Windows.Controls.Input
{
    public class SfMaskedEdit : TextBox
    {
    }
}
