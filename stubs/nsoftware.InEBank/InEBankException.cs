// Stands in for nsoftware InEBank's exception type: the error a bank request ends with.
using System;

namespace nsoftware.InEBank
{
    public class InEBankException : Exception
    {
        public InEBankException(string message) : base(message) { }
    }
}
