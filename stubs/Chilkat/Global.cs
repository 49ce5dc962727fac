// Stands in for Chilkat's Global (library unlock): this stand-in never unlocks, so callers keep to their not-unlocked path.
namespace Chilkat
{
    public class Global
    {
        public string LastErrorText { get; private set; } = "";

        /// <summary>Always 0: no bundle has been unlocked.</summary>
        public int UnlockStatus { get; private set; }

        public bool UnlockBundle(string unlockCode)
        {
            LastErrorText = "The unlock code was not accepted; this build carries no Chilkat licence.";
            UnlockStatus = 0;
            return false;
        }
    }
}
