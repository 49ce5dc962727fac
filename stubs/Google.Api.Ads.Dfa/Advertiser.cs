// Stands in for Google.Api.Ads.Dfa.v1_19.Advertiser: a DFA advertiser record.
namespace Google.Api.Ads.Dfa.v1_19
{
    public class Advertiser
    {
        public long id { get; set; }
        public string name { get; set; }
    }
}
