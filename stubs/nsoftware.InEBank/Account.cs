// Stands in for nsoftware InEBank's Account: account information over OFX (no bank is reached; GetInfo fails).
namespace nsoftware.InEBank
{
    public class Account : OfxClient
    {
        public void GetInfo() { Request(); }
    }
}
