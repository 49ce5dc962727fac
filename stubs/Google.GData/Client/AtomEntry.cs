// Stands in for Google Data API's AtomEntry (a retired Google service): an entry built locally; Delete throws.
using System;

namespace Google.GData.Client
{
    public class AtomEntry
    {
        public AtomTextConstruct Title { get; set; } = new AtomTextConstruct();
        public AtomContent Content { get; set; } = new AtomContent();
        public AtomUri SelfUri { get; set; } = new AtomUri("");
        public DateTime Updated { get; set; }
        public DateTime Published { get; set; }

        public void Delete() { throw new GDataRequestException(Service.Retired); }
    }
}
