/*
 * Base of the controls that a toolbar shows for one of its actions (SearchToolBar is one).
 */
using System.Windows.Controls;

namespace Welvovo.Controls.Base.ToolBar
{
    public class ActionBase : UserControl
    {
    }
}
