// Stands in for nsoftware InEBank's Bankstatement: a bank-account statement over OFX (no bank is reached; GetStatement fails) or read from a saved OFX file.
using System.Collections.Generic;

namespace nsoftware.InEBank
{
    public class Bankstatement : OfxClient
    {
        public string BankId { get; set; } = "";
        public string AccountId { get; set; } = "";
        public BankstatementAccountTypes AccountType { get; set; }
        public string StartDate { get; set; } = "";
        public string EndDate { get; set; } = "";
        public string LedgerBalance { get; private set; } = "";
        public string LedgerBalanceDate { get; private set; } = "";
        public string AvailableBalance { get; private set; } = "";
        public string AvailableBalanceDate { get; private set; } = "";
        public List<TransactionDetail> Transactions { get; } = new List<TransactionDetail>();

        protected override void OnOfxData(string ofx)
        {
            Transactions.Clear();
            Transactions.AddRange(OfxReader.Transactions(ofx));
            string ledger = OfxReader.Block(ofx, "LEDGERBAL");
            LedgerBalance = OfxReader.Value(ledger, "BALAMT");
            LedgerBalanceDate = OfxReader.Date(OfxReader.Value(ledger, "DTASOF"));
            string avail = OfxReader.Block(ofx, "AVAILBAL");
            AvailableBalance = OfxReader.Value(avail, "BALAMT");
            AvailableBalanceDate = OfxReader.Date(OfxReader.Value(avail, "DTASOF"));
        }

        public void GetStatement()
        {
            Transactions.Clear();
            Request();
        }
    }
}
