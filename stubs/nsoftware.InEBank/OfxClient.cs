// Stands in for the OFX connection settings shared by nsoftware InEBank's components. No bank can be reached from here: every request ends with an InEBankException; RuntimeLicense is only kept and unlocks nothing.
using System;
using System.Collections.Generic;

namespace nsoftware.InEBank
{
    public abstract class OfxClient
    {
        private readonly Dictionary<string, string> _config = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public string RuntimeLicense { get; set; } = "";
        public string OFXAppId { get; set; } = "";
        public string OFXAppVersion { get; set; } = "";
        public string OFXVersion { get; set; } = "";
        public string OFXUser { get; set; } = "";
        public string OFXPassword { get; set; } = "";
        public string FIUrl { get; set; } = "";
        public string FIId { get; set; } = "";
        public string FIOrganization { get; set; } = "";

        /// <summary>"Name=Value" sets a setting and returns ""; "Name" returns its value.</summary>
        public string Config(string setting)
        {
            int eq = (setting ?? "").IndexOf('=');
            if (eq >= 0) { _config[setting.Substring(0, eq)] = setting.Substring(eq + 1); return ""; }
            string v;
            return _config.TryGetValue(setting ?? "", out v) ? v : "";
        }

        /// <summary>The OFX data last read (no bank sends any here).</summary>
        protected string OfxData = "";

        /// <summary>The OFX data last received or read.</summary>
        public string OFXResponse { get { return OfxData; } }

        /// <summary>Writes the OFX data last received or read to a file.</summary>
        public void WriteOFXDataFile(string path) { System.IO.File.WriteAllText(path, OfxData); }

        /// <summary>Reads an OFX file saved earlier (e.g. downloaded from the bank's site) as if the bank had sent it.</summary>
        public void ReadOFXDataFile(string path)
        {
            OfxData = System.IO.File.ReadAllText(path);
            OnOfxData(OfxData);
        }

        protected virtual void OnOfxData(string ofx) { }

        protected void Request()
        {
            if (string.IsNullOrEmpty(FIUrl)) throw new InEBankException("FIUrl is not set.");
            throw new InEBankException("Unable to reach " + FIUrl + ": this InEBank stand-in connects to no financial institution.");
        }
    }
}
