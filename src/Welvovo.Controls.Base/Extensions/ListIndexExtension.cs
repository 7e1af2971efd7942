/*
 * Tells whether an index falls inside a list, so a loop can look at the next item without going
 * past the end.
 */
using System.Collections.Generic;

namespace Welvovo.Controls.Base
{
    public static class ListIndexExtension
    {
        public static bool IsValidIndex<T>(this List<T> list, int index)
        {
            return index >= 0 && index < list.Count;
        }
    }
}
