// Stands in for nsoftware InEBank's TransactionDetail: one statement line.
namespace nsoftware.InEBank
{
    public class TransactionDetail
    {
        public string Amount { get; set; } = "";
        public string Date { get; set; } = "";
        public string Name { get; set; } = "";
        public string Memo { get; set; } = "";
    }
}
