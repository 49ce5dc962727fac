// Stands in for TriniDat.AFW.Shared's Do extension: runs an action for each element.
using System;
using System.Collections.Generic;

namespace TriniDat.AFW.Shared
{
    public static class EnumerableExtensions
    {
        public static void Do<T>(this IEnumerable<T> source, Action<T> action)
        {
            foreach (var element in source)
            {
                action(element);
            }
        }
    }
}
