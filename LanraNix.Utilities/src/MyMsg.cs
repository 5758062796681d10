using System;

namespace LanraNix.Utilities
{
    public static class MyMsg
    {
        /// <summary>
        /// Gives the memory of closed windows and finished lists back: a full garbage collection,
        /// then the finalizers, then a collection of what they freed.
        /// </summary>
        public static void FlushMemory()
        {
            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();
        }
    }
}
