// Stands in for TriniDat.AFW.Wpf.Internal.ExclusiveRefreshLock: runs a refresh unless one for the same key is running, so two-way updates do not loop.
using System;
using System.Collections.Generic;

namespace TriniDat.AFW.Wpf.Internal
{
    public static class ExclusiveRefreshLock
    {
        private static readonly HashSet<object> Running = new HashSet<object>();

        /// <summary>
        /// Runs the action; a call for a key whose action is still running does nothing. A null
        /// key always runs.
        /// </summary>
        public static void LockExecute(object key, Action action)
        {
            if (key == null)
            {
                action();
                return;
            }
            lock (Running)
            {
                if (!Running.Add(key))
                    return;
            }
            try
            {
                action();
            }
            finally
            {
                lock (Running)
                    Running.Remove(key);
            }
        }
    }
}
