using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Input;
using item.FenriVo.Models.FileWizard;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using Microsoft.Win32;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels.DialogModels
{
    /// <summary>
    /// Zeigt einen Systembericht für Serviceanfragen an.
    /// </summary>
    public class SystemReport : DialogModel<Models.FileWizard.SystemReport>
    {
        /// <summary>
        /// Sektion im Systembericht.
        /// </summary>
        public class Section : List<object>
        {
            /// <summary>
            /// Titel für die Sektion.
            /// </summary>
            public string Title { get; private set; }

            /// <summary>
            /// Erzeugt eine neue Sektion.
            /// </summary>
            /// <param name="title">Titel für die Sektion.</param>
            public Section(string title)
            {
                Title = title;
            }

            /// <summary>
            /// Fügt der Sektion eine Zeile mit Text hinzu.
            /// </summary>
            /// <param name="text">Der Text.</param>
            /// <returns>Die bearbeitete Instanz.</returns>
            public Section AddLine(string text)
            {
                // A section holds plain strings and SystemReportLink items. Each Add method
                // returns the section so calls can be chained.
                Add(text);
                return this;
            }

            /// <summary>
            /// Fügt der Sektion eine Zeile mit Bezeichnung und Wert hinzu.
            /// </summary>
            /// <param name="label">Die Bezeichnung.</param>
            /// <param name="value">Der Wert.</param>
            /// <returns>Die bearbeitete Instanz.</returns>
            public Section AddLine(string label, string value)
            {
                Add(label + ": " + value);
                return this;
            }

            /// <summary>
            /// Fügt der Sektion eine Zeile mit einem Hyperlink hinzu.
            /// </summary>
            /// <param name="text">Der Text des Links.</param>
            /// <param name="uri">Die URI für den Link.</param>
            /// <returns>Die bearbeitete Instanz.</returns>
            public Section AddLink(string text, string uri)
            {
                Add(new SystemReportLink() { Text = text, Uri = uri });
                return this;
            }
        }

        private static readonly ICommand CopyReportCommand = GetResource<ICommand>("CopyReportCommand");
        private static readonly ICommand OpenUrlCommand = GetResource<ICommand>("OpenUrlCommand");
        private CultureInfo _culture;
        private IServiceInterface _service;

        /// <summary>
        /// Sektionen im Bericht.
        /// </summary>
        public List<Section> Sections { get; private set; }

        /// <summary>
        /// Erstellt einen neuen Dialog für den Systembericht.
        /// </summary>
        /// <param name="service">Die Dienstschnittstelle.</param>
        public SystemReport(IServiceInterface service) : base(service.GetSystemReport())
        {
            Title = new TranslatedString("Title_SystemReport");
            _service = service;
            Sections = CreateReport(TranslationEngine.Engine.CurrentCulture);

            CommandHandler.Register(CopyReportCommand, CopyToClipboard);
            CommandHandler.Register<string>(OpenUrlCommand, OpenUrl);
        }

        /// <summary>
        /// Erzeugt den Bericht in der angegebenen Sprache.
        /// </summary>
        /// <param name="culture">Kulturinformation für die Übersetzungen.</param>
        /// <returns>Liste der Sektionen im Bericht.</returns>
        private List<Section> CreateReport(CultureInfo culture)
        {
            // Translate reads this field, so it must be set before the first Translate call below.
            _culture = culture;

            string programDirectory = GetApplicationDirectory();

            return new List<Section>
            {
                new Section(Translate("Group_Report_SoftwareFirmware"))
                    .AddLine(Translate("Text_Report_FenriVoVersion"), GetApplicationVersion())
                    .AddLine(Translate("Text_Report_FirmwareVersion"), GetFirmwareVersion()),
                new Section(Translate("Group_Report_DriverInfo"))
                    .AddLine(GetDriverInfo()),
                new Section(Translate("Group_Report_OperatingSystem"))
                    .AddLine(Translate("Text_Report_OSName"), GetOSName())
                    .AddLine(Translate("Text_Report_OSVersion"), GetOSVersion()),
                new Section(Translate("Group_Report_ProgramDirectory"))
                    .AddLine(programDirectory)
                    .AddLink(Translate("Text_Report_OpenDirectory"), programDirectory),
                new Section(Translate("Group_Report_Contact"))
                    .AddLine("Beispielfirma GmbH")
                    .AddLine("Musterstraße 1")
                    .AddLine("D-00000 Musterstadt")
                    .AddLine("")
                    .AddLine("Tel. +49 / 000 / 00 00 - 0")
                    .AddLine("")
                    .AddLink("http://www.vendor.example", "http://www.vendor.example")
                    .AddLink("Email: support@vendor.example", "mailto:support@vendor.example")
            };
        }

        /// <summary>
        /// Gibt die aktuelle FenriVo-Version zurück.
        /// </summary>
        /// <returns>Die FenriVo-Version.</returns>
        private string GetApplicationVersion()
        {
            return Application.VersionString + " " + Application.BuildString;
        }

        /// <summary>
        /// Gibt die aktuelle Firmware-Version zurück.
        /// </summary>
        /// <returns>Die Firmware-Version.</returns>
        private string GetFirmwareVersion()
        {
            uint subRevision = Model.FirmwareSubRevision.Value;
            uint revision = Model.FirmwareRevision.Value;
            uint version = Model.FirmwareVersion.Value;

            // Each 32-bit value is split into its high and low 16 bits. Example: subRevision
            // 0x00020003, revision 4, version 0x00050006 give "2.3.4.5.6".
            return string.Join(".", new object[]
            {
                (ushort)(subRevision >> 16),
                (ushort)subRevision,
                revision,
                (ushort)(version >> 16),
                (ushort)version
            });
        }

        /// <summary>
        /// Gibt die aktuelle Windows-Version zurück.
        /// </summary>
        /// <returns>Die Windows-Version.</returns>
        private string GetOSVersion()
        {
            return System.Environment.OSVersion.Version?.ToString() + " " + System.Environment.OSVersion.ServicePack;
        }

        /// <summary>
        /// Gibt den Windows-Produktnamen zurück.
        /// </summary>
        /// <returns>Der Windows-Produktname.</returns>
        private string GetOSName()
        {
            string productName = HKLM_GetString(
                @"SOFTWARE\Microsoft\Windows NT\CurrentVersion", 
                "ProductName");

            // A missing or unreadable registry value yields an empty OS name.
            if (string.IsNullOrEmpty(productName))
                return "";

            // Keeps the word Microsoft from appearing twice when the registry name already starts
            // with it.
            string microsoftPrefix = productName.StartsWith("Microsoft") ? "" : "Microsoft ";

            // Reflects the operating system, not the bitness of this process.
            string bitnessPostfix = System.Environment.Is64BitOperatingSystem ? " 64-Bit" : " 32-Bit";

            return microsoftPrefix + productName + bitnessPostfix;
        }

        /// <summary>
        /// Gibt Informationen über den Motion-Device-Driver
        /// </summary>
        /// <returns>Die Treiberinformationen.</returns>
        private string GetDriverInfo()
        {
            return _service.GetDriverInfo();
        }

        /// <summary>
        /// Wert mit Zeichenkette aus der Registry lesen.
        /// </summary>
        /// <param name="path">Der Registry-Pfad.</param>
        /// <param name="key">Der Registry-Eintrag.</param>
        /// <returns>Der enthaltene Wert oder eine leere Zeichenkette.</returns>
        private string HKLM_GetString(string path, string key)
        {
            try
            {
                RegistryKey rk = Registry.LocalMachine.OpenSubKey(path);
                // A missing value gives null, which IsNullOrEmpty handles. A non-string value
                // throws InvalidCastException, which is caught and gives "".
                if (rk != null) return (string)rk.GetValue(key);
            }
            catch { }

            return "";
        }

        /// <summary>
        /// Gibt den Programmpfad zurück.
        /// </summary>
        /// <returns>Der Programmpfad.</returns>
        private string GetApplicationDirectory()
        {
            // Based on the current working directory, not the location of the executable.
            DirectoryInfo directory = new DirectoryInfo(System.Environment.CurrentDirectory);

            // Compared case-insensitively. Example: a working directory ...\Tool\bin gives
            // ...\Tool.
            if (directory.Name.ToLower() == "bin")
                return directory.Parent.FullName;

            return directory.FullName;
        }
        
        /// <summary>
        /// Kopiert den gesamten Bericht in die Zwischenablage.
        /// </summary>
        private void CopyToClipboard()
        {
            // The copied text is built anew in English, whatever the UI language; the displayed
            // Sections stay unchanged.
            var sections = CreateReport(CultureInfo.CreateSpecificCulture("en"));
            var builder = new StringBuilder();

            foreach (Section section in sections)
            {
                builder.AppendLine(section.Title);

                // OfType<string> leaves out link items, so neither link text nor URIs reach the
                // clipboard.
                foreach (string line in section.OfType<string>())
                {
                    // Multiline ^ puts a tab before every line within one value, e.g. multi-line
                    // driver info. An empty line becomes a single tab.
                    string indentedLine = Regex.Replace(line, "^", "\t", RegexOptions.Multiline);
                    builder.AppendLine(indentedLine);
                }

                builder.AppendLine();
            }

            Clipboard.SetText(builder.ToString());
        }

        /// <summary>
        /// Einen in einem Uri-String angegebenen Link im Standardbrowser öffnen.
        /// </summary>
        /// <param name="uri">Link im Uri-String-Format.</param>
        private void OpenUrl(string uri)
        {
            // Process.Start with a path or URI opens it with the shell's default handler, so the
            // same command serves the program folder and the mailto link.
            Process.Start(uri);
        }

        /// <summary>
        /// Übersetzt die angegebene Zeichenkette.
        /// </summary>
        /// <param name="key">Der Schlüssel im Übersetzungsfile.</param>
        /// <returns>Die übersetzte Zeichenkette.</returns>
        private string Translate(string key)
        {
            return TranslationEngine.Engine.TranslateString(key, _culture);
        }
    }
}
