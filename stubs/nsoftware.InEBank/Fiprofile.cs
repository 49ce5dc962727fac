// Stands in for nsoftware InEBank's Fiprofile: a financial institution's OFX profile (no institution is reached).
namespace nsoftware.InEBank
{
    public class Fiprofile : OfxClient
    {
    }
}
