// Stands in for Google Data API's Service (a retired Google service): keeps credentials; queries return empty feeds and changes throw GDataRequestException.
using System;

namespace Google.GData.Client
{
    public class Service
    {
        internal const string Retired = "The Google Data (GData) API has been retired; this stand-in reaches no service.";

        public Service(string applicationName) { ApplicationName = applicationName; }

        public string ApplicationName { get; }
        public GDataCredentials Credentials { get; set; }

        public void setUserCredentials(string username, string password) { Credentials = new GDataCredentials(username, password); }

        public AtomEntry Insert(Uri feedUri, AtomEntry entry) { throw new GDataRequestException(Retired); }
        public AtomEntry Update(AtomEntry entry) { throw new GDataRequestException(Retired); }
        public AtomEntry Get(string entryUri) { throw new GDataRequestException(Retired); }
        public void Delete(AtomEntry entry) { throw new GDataRequestException(Retired); }
    }
}
