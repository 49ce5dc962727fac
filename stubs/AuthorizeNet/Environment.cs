// Stands in for the Authorize.Net SDK's Environment: the gateway the calls go to (no gateway is reached here).
namespace AuthorizeNet
{
    public class Environment
    {
        public static readonly Environment SANDBOX = new Environment("sandbox");
        public static readonly Environment PRODUCTION = new Environment("production");

        private Environment(string name) { Name = name; }

        public string Name { get; }
    }
}
