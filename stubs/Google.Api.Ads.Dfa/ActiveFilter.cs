// Stands in for Google.Api.Ads.Dfa.v1_19.ActiveFilter: the archive filter of a campaign search.
namespace Google.Api.Ads.Dfa.v1_19
{
    public class ActiveFilter
    {
        public bool activeOnly { get; set; }
    }
}
