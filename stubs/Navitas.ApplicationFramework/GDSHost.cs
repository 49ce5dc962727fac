// Stands in for the GDS host behind Navitas.ApplicationFramework: bookings and queues in memory, read from the XML file the NavitasGDSHostFile setting names.
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Xml.Serialization;

namespace Navitas.ApplicationFramework.GDS
{
    public class GDSHost
    {
        private static GDSHost current;

        public static GDSHost Current
        {
            get { return current ?? (current = Load(ConfigurationManager.AppSettings["NavitasGDSHostFile"])); }
            set { current = value; }
        }

        public List<HostBooking> Bookings { get; set; } = new List<HostBooking>();
        public List<HostQueue> Queues { get; set; } = new List<HostQueue>();

        public static GDSHost Load(string path)
        {
            if (string.IsNullOrEmpty(path))
            {
                return new GDSHost();
            }
            using (FileStream stream = File.OpenRead(path))
            {
                return (GDSHost)new XmlSerializer(typeof(GDSHost)).Deserialize(stream);
            }
        }

        internal HostQueue FindQueue(string officeID, string queueNumber, string category)
        {
            return Queues.Find(q => q.OfficeID == officeID && q.QueueNumber == queueNumber && q.Category == (string.IsNullOrEmpty(category) ? "0" : category));
        }
    }
}
