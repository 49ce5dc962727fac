// Stands in for nsoftware InEBank's TransactionDetail: one statement line.
namespace nsoftware.InEBank
{
    public class TransactionDetail
    {
        public string Amount { get; set; } = "";
        public string Date { get; set; } = "";
        public string Name { get; set; } = "";
        public string Memo { get; set; } = "";
        public string FITID { get; set; } = "";
        public string DatePosted { get; set; } = "";
        public string TypeDescription { get; set; } = "";
        public string CheckNumber { get; set; } = "";
        public string PayeeName { get; set; } = "";
        /// <summary>The whole STMTTRN element of the line, as the statement gave it.</summary>
        public string Aggregate { get; set; } = "";
    }
}
