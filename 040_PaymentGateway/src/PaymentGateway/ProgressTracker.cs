/*
 * Turns bytes read into a whole percentage of Total; until both are positive it returns the last
 * value, initially -1.
 */
namespace PaymentGateway
{
    internal sealed class ProgressTracker
    {
        internal int ComputePercent(long bytesRead)
        {
            if (Total > 0L && bytesRead > 0L)
                progress = (int)((100L * bytesRead) / Total);
            return progress;
        }

        internal long Total = 0L;

        private int progress = -1;

    }
}
