/*
 * Adds a ForEach extension that runs an action on each item of any enumerable, in order.
 */
using System;
using System.Collections.Generic;

namespace MELVOTRO.Modules.Common
{
    static class Extensions
    {
        public static void ForEach<T>(this IEnumerable<T> ie, Action<T> action)
        {
            foreach (var i in ie)
                action(i);
        }
    }
}
