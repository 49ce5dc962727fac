/*
 * Keeps the updater's settings, contact details and per-component install state, and persists them
 * as XML through XmlSerializer. The XmlIgnore fields are never written or read, so loaded
 * instances keep their initializer values. Loading from a path turns any failure into a default
 * config seeded with Documentation and SDK entries, which is saved back to that path. Loading from
 * an XmlReader falls back to a bare default instead.
 */
using log4net;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace SymeZa
{
    [XmlRoot("UpdaterConfig")]
    public class UpdaterConfig
    {
        public string Language { get; set; } = "";
        public bool AutoStartEnabled { get; set; } = false;
        public bool PrivacyPermissionGranted { get; set; } = false;
        public bool PrivacyPermissionShown { get; set; } = false;
        public bool UpdaterUpdatingEnabled { get; set; } = true;

        /// <summary>
        /// These are excluded from serialization, so editing the saved file cannot change them;
        /// only code that sets them on an instance does.
        /// </summary>
        [XmlIgnore]
        public string Update_Primary = "web";
        [XmlIgnore]
        public string Update_URL_FTP = "updates.example:79";
        [XmlIgnore]
        public string Update_Username_FTP = "<FTP_USERNAME>";
        [XmlIgnore]
        public string Update_Password_FTP = "<FTP_PASSWORD>";
        [XmlIgnore]
        public string Update_URL_WEB = "http://updater.example";
        [XmlIgnore]
        public string Update_URL_FOLDER = "stable";

        public string Name { get; set; } = "";
        public string Email { get; set; } = "";
        public string Telephone { get; set; } = "";

        public List<VersionStatus> Versions { get; set; } = new List<VersionStatus>();

        public void SerializeToXML(XmlWriter writer)
        {
            // Create an XmlSerializer for type UpdaterConfig.
            XmlSerializer serializer = new XmlSerializer(typeof(UpdaterConfig));
            XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
            // Mapping an empty prefix to an empty namespace keeps XmlSerializer from adding the
            // default xsi and xsd declarations to the root element.
            ns.Add("", "");
            // Serialize the object.
            serializer.Serialize(writer, this, ns);
        }

        /// <summary>
        /// The StreamWriter overwrites any existing file at filename, and the using block closes it
        /// even if serialization throws.
        /// </summary>
        public void SerializeToXML(String filename)
        {
            // Create an XmlSerializer for type UpdaterConfig.
            XmlSerializer serializer = new XmlSerializer(typeof(UpdaterConfig));
            XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
            ns.Add("", "");
            // Serialize the object, and close the TextWriter.
            using (TextWriter writer = new StreamWriter(filename))
            {
                serializer.Serialize(writer, this, ns);
            }
        }

        public static UpdaterConfig DeserializeFromXML(XmlReader reader)
        {
            try
            {
                // Create an XmlSerializer for type UpdaterConfig.
                XmlSerializer serializer = new XmlSerializer(typeof(UpdaterConfig));

                return (UpdaterConfig)serializer.Deserialize(reader);
            }
            catch (Exception)
            {
                // Any read or parse error yields a default instance with an empty Versions list,
                // and nothing is written.
                return new UpdaterConfig();
            }
        }

        public static UpdaterConfig DeserializeFromXML(String filename)
        {
            try
            {
                // Create an XmlSerializer for type UpdaterConfig.
                XmlSerializer serializer = new XmlSerializer(typeof(UpdaterConfig));

                // Use the Deserialize method to restore the object's state.
                using (TextReader reader = new StreamReader(filename))
                {
                    return (UpdaterConfig)serializer.Deserialize(reader);
                }
            }
            catch (Exception)
            {
                // This is reached on any failure, including a missing file or malformed XML. The
                // new instance's Versions list is empty, so both lookups find nothing and both
                // entries are added, marked as to be installed but not installed.
                UpdaterConfig cfg = new UpdaterConfig();

                var documentation = cfg.Versions.Where(x => x.Name == "Documentation").FirstOrDefault();
                if (documentation == null) cfg.Versions.Add(new VersionStatus() { ShouldBeInstalled = true, Name = "Documentation", IsInstalled = false });
                var sdk = cfg.Versions.Where(x => x.Name == "SDK").FirstOrDefault();
                if (sdk == null) cfg.Versions.Add(new VersionStatus() { ShouldBeInstalled = true, Name = "SDK", IsInstalled = false });

                //If parent directory does not exist, will be recreated here
                try
                {
                    // For a bare file name, GetDirectoryName returns an empty string and
                    // CreateDirectory throws. That exception is swallowed, and the write below
                    // still uses filename.
                    Directory.CreateDirectory(Path.GetDirectoryName(filename));
                }catch(Exception)
                {
                    //Ignore
                }

                // Writing the defaults means the next load reads them back; an exception here
                // reaches the caller.
                cfg.SerializeToXML(filename);

                return cfg;
            }
        }
    }
}
