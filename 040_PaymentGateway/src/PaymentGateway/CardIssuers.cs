/*
 * Holds a static table of card issuers, where each entry pairs an id with a display name, number
 * prefixes, allowed lengths and a scheme code. CardIssuerInfo is a plain holder filled once by its
 * constructor, and CardIssuers builds all twelve entries when the type initializes. Ids are not
 * unique: Diners Club uses 5 twice, and Maestro uses 8 twice, split over two length ranges.
 */
namespace PaymentGateway
{
	internal sealed class CardIssuerInfo
	{
		internal int Id=0;
		internal string Name=null;
		internal string[] Prefixes=null;
		/// <summary>
		/// Every entry in the table supplies exactly four lengths, with -1 filling the unused
		/// slots, as in Visa's {13, 16, 19, -1}.
		/// </summary>
		internal int[] ValidLengths=null;
		internal int Scheme = 0;
		internal CardIssuerInfo(int id, string name, string[] prefixes, int[] validLengths, int scheme)
		{
			Id = id;
			Name = name;
			Prefixes = prefixes;
			ValidLengths = validLengths;
			Scheme = scheme;
		}
	}

	internal sealed class CardIssuers
	{
		/// <summary>
		/// Prefixes overlap across entries, so one number can match several issuers: for example,
		/// Visa Electron's "4026" also begins with Visa's "4", and Discover's "622" begins with
		/// UnionPay's "62".
		/// </summary>
		public static CardIssuerInfo[] Issuers = new CardIssuerInfo[]
		    {
		        new CardIssuerInfo((int) 1, "Visa", new string[] {"4"}, new int[] {13, 16, 19, -1}, (int) 0),
		        new CardIssuerInfo((int) 7, "Visa Electron", new string[] {"4026", "417500", "4405", "4508", "4844", "4913", "4917"}, new int[] {16, -1,-1,-1}, (int) 1),
		        new CardIssuerInfo((int) 2, "MasterCard", new string[] {"51", "52", "53", "54", "55", "2"}, new int[] {16, 17, 18, 19}, (int) 0),
		        new CardIssuerInfo((int) 3, "American Express", new string[] {"34", "37"}, new int[] {15, -1,-1,-1}, (int) 0),
		        new CardIssuerInfo((int) 4, "Discover", new string[] {"6011", "65", "64","622"}, new int[] {16, 19,-1,-1}, (int) 2),
		        new CardIssuerInfo((int) 6, "Japan Credit Bureau (JCB)", new string[] {"35"}, new int[] {16,-1,-1,-1}, (int) 0),
		        new CardIssuerInfo((int) 5, "Diners Club Carte Blanche", new string[] {"300", "301", "302", "303", "304", "305"}, new int[] {14,-1,-1,-1}, (int) 0),
		        new CardIssuerInfo((int) 5, "Diners Club International", new string[] {"36"}, new int[] {14,-1,-1,-1}, (int) 0),
		        new CardIssuerInfo((int) 9, "China UnionPay", new string[] {"62", "88"}, new int[] {16, 17, 18, 19}, (int) 1),
		        new CardIssuerInfo((int) 10, "Irish Laser Card", new string[] {"6304", "6706", "6709", "6771"}, new int[] {16, 17, 18, 19}, (int) 1),
		        new CardIssuerInfo((int) 8, "Maestro International", new string[] {"50", "5612", "5893", "0604", "60", "63", "67"}, new int[] {12, 13, 14, 15}, (int) 0),
		        new CardIssuerInfo((int) 8, "Maestro International", new string[] {"50", "5612", "5893", "0604", "60", "63", "67"}, new int[] {16, 17, 18, 19}, (int) 0)
		    };
	}
}
