// Stand-in for Syncfusion.Data.Extensions (not served): the enumerable helper the code calls.
using System;
using System.Collections.Generic;

namespace Syncfusion.Data.Extensions
{
    public static class FunctionalExtensions
    {
        public static void ForEach<T>(this IEnumerable<T> source, Action<T> action)
        {
            foreach (T item in source)
                action(item);
        }
    }
}
