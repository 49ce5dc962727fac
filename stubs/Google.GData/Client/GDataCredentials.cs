// Stands in for Google Data API's GDataCredentials (a retired Google service).
namespace Google.GData.Client
{
    public class GDataCredentials
    {
        public GDataCredentials(string username, string password) { Username = username; Password = password; }
        public string Username { get; }
        public string Password { get; }
    }
}
