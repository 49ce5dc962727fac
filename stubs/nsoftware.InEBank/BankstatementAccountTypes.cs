// Stands in for nsoftware InEBank's BankstatementAccountTypes: the kind of bank account a statement is for.
namespace nsoftware.InEBank
{
    public enum BankstatementAccountTypes
    {
        batChecking,
        batSavings,
        batMoneyMarket,
        batCreditLine,
        atChecking = batChecking
    }
}
