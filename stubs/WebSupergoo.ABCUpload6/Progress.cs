// Stands in for ABCUpload's Progress: the state of an upload by its id. ASP.NET reads a post whole
// before page code runs, so no upload is ever seen in progress: each id reports a finished upload.
namespace WebSupergoo.ABCUpload6
{
    public class Progress
    {
        public Progress(string id)
        {
            int n;
            ID = int.TryParse(id, out n) ? n : 0;
        }

        public int ID { get; private set; }
        public double SecondsLeft { get { return 0; } }
        public double PercentDone { get { return 100; } }
        public double BytesPerSecondCurrent { get { return 0; } }
        public long BytesDone { get { return 0; } }
        public long BytesTotal { get { return 0; } }
        public string Note { get { return ""; } }
        public string FileName { get { return ""; } }
        public bool Finished { get { return true; } }
    }
}
