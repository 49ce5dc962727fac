// Stands in for nsoftware InEBank's Ccstatement: a credit-card statement request over OFX (no bank is reached; GetStatement fails).
using System.Collections.Generic;

namespace nsoftware.InEBank
{
    public class Ccstatement : OfxClient
    {
        public string CardNumber { get; set; } = "";
        public string StartDate { get; set; } = "";
        public string EndDate { get; set; } = "";
        public List<TransactionDetail> Transactions { get; } = new List<TransactionDetail>();

        protected override void OnOfxData(string ofx)
        {
            Transactions.Clear();
            Transactions.AddRange(OfxReader.Transactions(ofx));
        }

        public void GetStatement()
        {
            Transactions.Clear();
            Request();
        }
    }
}
