// Stands in for Chilkat's MessageSet: IMAP message numbers or UIDs.
using System.Collections.Generic;

namespace Chilkat
{
    public class MessageSet
    {
        private readonly List<int> _ids = new List<int>();

        public bool HasUids { get; set; }
        public int Count { get { return _ids.Count; } }

        public int GetId(int index) { return _ids[index]; }
        public void InsertId(int id) { _ids.Add(id); }
    }
}
