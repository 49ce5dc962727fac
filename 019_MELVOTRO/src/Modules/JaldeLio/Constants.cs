namespace MELVOTRO.Modules.JaldeLio
{
    /// <summary>
    /// Return codes of the invoice and batch stored procedures (d.ReturnValue).
    /// </summary>
    public static class Constants
    {
        public const long INVALID_RIGHTS = -1;
        public const long INVALID_REQUEST = -2;
    }
}
