namespace SymeZa
{
    /// <summary>
    /// Progress of a file download.
    /// </summary>
    public class UpdateProgress
    {
        public int Count;       // Amount of files downloaded.
        public int Total;       // Total of files to be downloaded.
        public double Percentage;   // Percentage completed.
    }
}
