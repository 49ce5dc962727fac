using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using item.ControllerCore;
using item.FenriVo.Models;
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Models.Downloads;
using item.FenriVo.Models.InitialOperation;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using Microsoft.Win32;
using Winnovative;
using LinearUnit = item.FenriVo.Models.InitialOperation.LinearUnit;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.Downloads;

/// <summary>
/// Groups multiple documents of a product in one group.
/// </summary>
public class DocumentGroup
{
    /// <summary>
    /// The title of this group.
    /// </summary>
    public LocalizedName? Title { get; set; }

    /// <summary>
    /// The documents of this group.
    /// </summary>
    public List<Document>? Documents { get; set; }
}

/// <summary>
/// Functional page over the ProjectInfo model. It lists the documents of the configured products in
/// the current language and exports the project sheet as a PDF.
/// </summary>
public class Downloads : FunctionalPage
{
    private IServiceInterface _service;

    /// <summary>
    /// Gets the command to download a product document.
    /// </summary>
    public static ICommand DownloadDocumentCommand { get; } = new RoutedCommand();

    /// <summary>
    /// Gets the command to download a product information sheet.
    /// </summary>
    public static ICommand DownloadProjectInfoCommand { get; } = new RoutedCommand();

    /// <inheritdoc/>
    public new ProjectInfo Model => (ProjectInfo)base.Model;

    /// <summary>
    /// Gets all documents grouped by the corresponding product.
    /// </summary>
    public ObservableCollection<DocumentGroup> DocumentGroups { get; private set; } = new();

    /// <summary>
    /// Initializes a new instance of the <see cref="Downloads"/> class with the specified parameters.
    /// </summary>
    /// <param name="service">The service implementation.</param>
    public Downloads(IServiceInterface service) 
        : base(service.GetProjectInfo())
    {
        this._service = service;
        this.Title = new TranslatedString("Title_Downloads");
        HelpSearchKey = "Help_Downloads";

        // The groups are rebuilt when data loads and when the culture changes, because
        // CreateDocument filters by the current language. A disconnect empties the list.
        this._service.DataLoaded += this.RefreshDocuments;
        this._service.Disconnected += this.ClearDocuments;
        TranslationEngine.Engine.CultureChanged += (s, e) => this.RefreshDocuments();

        this.CommandHandler.Register<Document>(DownloadDocumentCommand, x => this.DownloadDocument(x));
        this.CommandHandler.Register(DownloadProjectInfoCommand, () => this.DownloadProjectInfo());
    }

    /// <summary>
    /// Download and open the specified document.
    /// </summary>
    private void DownloadDocument(Document document)
    {
        // Try to get the local file path.
        string? filePath = this.GetDocumentPath(document);

        // File.Exists returns false for null, so a document without a usable local path falls
        // through to its URL.
        if (File.Exists(filePath))
        {
            this.SaveDocument(filePath);
        }
        else if (!string.IsNullOrEmpty(document.URL))
        {
            // If the file does not exist, try to open the URL.
            this.TryStartProcess(document.URL);
        }
    }

    /// <summary>
    /// Gets the full path of the specified document.
    /// </summary>
    /// <param name="document">The document.</param>
    /// <returns>Full path to the document.</returns>
    private string? GetDocumentPath(Document document)
    {
        // Combine and GetFullPath throw on invalid path characters. Any failure is treated as
        // having no local file, so the URL fallback still applies.
        try
        {
            if (string.IsNullOrWhiteSpace(document.Path))
            {
                return null;
            }

            // Relative to the process's current directory, not to the executable, so the resolved
            // path depends on the working directory at the time of the call.
            const string relativeRoot = "../Documentation";
            string filePath = Path.Combine(relativeRoot, document.Path);
            return Path.GetFullPath(filePath);
        }
        catch
        {
            return null;
        }
    }

    /// <summary>
    /// Saves the document which was downloaded to the specified source location.
    /// </summary>
    /// <param name="sourceFileName">The source location.</param>
    private void SaveDocument(string sourceFileName)
    {
        string extension = Path.GetExtension(sourceFileName);
        // The filter allows only the source extension, e.g. ".pdf" gives "(*.pdf)|*.pdf".
        var dialog = new SaveFileDialog
        {
            FileName = Path.GetFileName(sourceFileName),
            Filter = $"(*{extension})|*{extension}"
        };

        if (dialog.ShowDialog() == true)
        {
            try
            {
                // Overwrite is passed because the save dialog asks before overwriting by default.
                // Open failures are swallowed inside TryStartProcess, so this message only covers
                // the copy.
                File.Copy(sourceFileName, dialog.FileName, true);
                TryStartProcess(dialog.FileName);
            }
            catch
            {
                Message.Show("Error_SavingDownload", "Title_Information", MessageButton.OK, false);
            }
        }
    }

    /// <summary>
    /// Removes all document groups.
    /// </summary>
    private void ClearDocuments()
    {
        this.DocumentGroups.Clear();
    }

    /// <summary>
    /// Refreshes the documents groups.
    /// </summary>
    private void RefreshDocuments()
    {
        // Cleared first so that repeated refreshes never duplicate groups.
        this.ClearDocuments();
        foreach (var product in this.GetProducts(this.Model.ProductData))
        {
            // The count is checked on all documents, not just the current language. A product with
            // only foreign-language documents still gets a group, and its list is empty.
            if (product?.Documents?.Count > 0)
            {
                this.DocumentGroups.Add(this.CreateDocument(product));
            }
        }
    }

    /// <summary>
    /// Creates a new document group for the specified product.
    /// </summary>
    /// <param name="product">The product.</param>
    /// <returns>Document group for the specified product.</returns>
    private DocumentGroup CreateDocument(IProduct product)
    {
        string language = TranslationEngine.Engine.CurrentCulture.TwoLetterISOLanguageName;
        var group = new DocumentGroup
        {
            Title = product.Name,
            Documents = product.Documents.Where(x => x.Language.Equals(language, StringComparison.OrdinalIgnoreCase)).ToList()
        };

        return group;
    }

    /// <summary>
    /// Aggregates all products which have been set in the specified <paramref name="data"/>.
    /// </summary>
    /// <param name="data">The <see cref="ProductData"/> object.</param>
    /// <returns>Available products in <paramref name="data"/>.</returns>
    private IEnumerable<IProduct?> GetProducts(ProductData data)
    {
        // Yield order sets group order on the page: controller, modules, motor, gearbox, linear
        // unit, limit switch. The parts after the modules count as configured only with a non-zero
        // item number.
        if(Model.ProductData.Controller != null)
            yield return Model.ProductData.Controller;
        foreach (var mod in Model.ProductData.Modules)
            yield return mod;
        
        if((Model.ProductData.Motor?.ItemNumber ?? 0) != 0) 
            yield return Model.ProductData.Motor;
        if((Model.ProductData.GearBox?.ItemNumber ?? 0) != 0)
            yield return Model.ProductData.GearBox;
        if((Model.ProductData.LinearUnit?.ItemNumber ?? 0) != 0)
            yield return Model.ProductData.LinearUnit;
        if((Model.ProductData.LimitSwitch?.ItemNumber ?? 0) != 0)
            yield return Model.ProductData.LimitSwitch;
    }

    /// <summary>
    /// Tries to start a process with the specified document.
    /// </summary>
    /// <param name="fileName">The document's file name.</param>
    private void TryStartProcess(string fileName)
    {
        try
        {
            // Opens a file or URL with the shell's associated program.
            Process.Start(fileName);
        }
        catch
        {
            // Failures to open the document are ignored.
        }
    }

    /// <summary>
    /// Downloads project information sheet.
    /// </summary>
    private async Task DownloadProjectInfo()
    {
        var dialog = new SaveFileDialog
        {
            FileName = $"{this.Translate("Text_ProjectDocumentation")}.pdf",
            Filter = "PDF (*.pdf)|*.pdf"
        };

        if (dialog.ShowDialog() == true)
        {
            try
            {
                // Task.Run unwraps the async lambda, so failures in CreateProjectInfo, including a
                // missing template or a conversion error, reach the catch below.
                await this._service.ExecuteLoading(null, () => Task.Run(() => this.CreateProjectInfo(dialog.FileName)));
            }
            catch
            {
                Message.Show("Error_SavingDownload", "Title_Information", MessageButton.OK, false);
            }
        }
    }

    /// <summary>
    /// Creates a project information sheet and stores it at the specified location.
    /// </summary>
    /// <param name="fileName">Location to store project information.</param>
    private async Task CreateProjectInfo(string fileName)
    {
        var converter = new HtmlToPdfConverter();
        converter.LicenseKey = "YOUR-WINNOVATIVE-LICENSE-KEY";

        converter.PdfViewerPreferences.FitWindow = true;
        converter.PdfViewerPreferences.PageLayout = ViewerPageLayout.SinglePage;
        // The body, header and footer all use 794 px so that their layouts line up across the page
        // width.
        converter.PdfDocumentOptions.PdfPageSize = PdfPageSize.A4;
        converter.PdfDocumentOptions.PdfPageOrientation = PdfPageOrientation.Portrait;
        converter.HtmlViewerWidth = 794; // First: Width of HTML elements in pixels, second: Width of printed page in pixels (for 96dpi A4=794px).
        converter.ClipHtmlView = true;
        converter.ConversionDelay = 0;
        // The stylesheet is inserted into the HTML as text through the Style placeholder, so the
        // document needs no local files.
        converter.LocalFilesAccessEnabled = false;

        // Built once and reused for footer, header and body, so all three show the same values.
        var projectData = await this.GetProjectData();
        projectData.Style = this.GetHtmlTemplate("Style.css");

        // Draw the footer.
        string footer = this.InsertData(this.GetHtmlTemplate("Footer.html"), projectData);
        var pdfFooter = new HtmlToPdfVariableElement(footer, "");
        pdfFooter.HtmlViewerWidth = 794;
        converter.PdfFooterOptions.FooterHeight = 70;
        converter.PdfFooterOptions.AddElement(pdfFooter);
        converter.PdfDocumentOptions.ShowFooter = true;

        // Draw the header.
        string header = this.InsertData(this.GetHtmlTemplate("Header.html"), projectData);
        var pdfHeader = new HtmlToPdfVariableElement(header, "");
        pdfHeader.HtmlViewerWidth = 794;
        converter.PdfHeaderOptions.HeaderHeight = 50;
        converter.PdfHeaderOptions.AddElement(pdfHeader);
        converter.PdfDocumentOptions.ShowHeader = true;
        // No header on the first page. The footer appears on every page.
        converter.PrepareRenderPdfPageEvent += args => args.Page.ShowHeader = args.PageNumber > 1;

        string template = this.GetHtmlTemplate("Project.html");
        string html = this.InsertData(template, projectData);
        converter.ConvertHtmlToFile(html, "", fileName);

        // Runs on the thread-pool thread. A failure to open the finished PDF is ignored.
        this.TryStartProcess(fileName);
    }

    /// <summary>
    /// Collects every string for the sheet. A missing product gives a null name and "---" as its
    /// number.
    /// </summary>
    private async Task<ProjectData> GetProjectData()
    {
        ProjectInfo info = this.Model;
        var projectData = new ProjectData
        {
            ApplicationVersion = $"{Application.VersionString} {Application.BuildString}",
            FirmwareVersion = GetFirmwareVersion(info),
            MotorName = info.ProductData.Motor?.Name.Text,
            MotorNumber = GetProductNumber(info.ProductData.Motor),
            GearBoxName = info.ProductData.GearBox?.Name.Text,
            GearBoxNumber = GetProductNumber(info.ProductData.GearBox),
            LinearUnitName = info.ProductData.LinearUnit?.Name.Text,
            LinearUnitNumber = GetProductNumber(info.ProductData.LinearUnit),
            LimitSwitchName = info.ProductData.LimitSwitch?.Name.Text,
            LimitSwitchNumber = GetProductNumber(info.ProductData.LimitSwitch),
            ControllerName = info.ProductData.Controller?.Name.Text,
            ControllerNumber = GetProductNumber(info.ProductData.Controller),
            ControllerSerial = info.SerialNumber.Value.ToString(),
            ModulesHtml = GetModulesHtml(info),
            NominalCurrent = GetValueString(info.NominalCurrent),
            MaximalCurrent = GetValueString(info.MaximalCurrent),
            TorqueConstant = GetValueString(info.TorqueConstant),
            AngleEncoderOffset = GetValueString(info.AngleEncoderOffset),
            TotalFeedConstant = $"{GetValueString(info.ProductData.TotalFeedConstant, 1)}{Translate("Unit_MillimetersPerRevolution")}",
            TotalDistance = GetValueString(info.TotalDistance, 1),
            UsableDistance = GetValueString(info.UsableDistance, 1),
            MaximalTorque = $"{info.ProductData.LinearUnit?.MaximalTorque:F2} Nm",
            OverrunProtectionLimit = GetValueString(info.OverrunProtectionLimit, 0),
            DriveLimitPositive = GetValueString(info.DriveLimitPositive, 0),
            DriveLimitNegative = GetValueString(info.DriveLimitNegative, 0),
            ContouringErrorLimit = GetValueString(info.ContouringErrorLimit, 1),
            PositionAreaMaximum = GetValueString(info.PositionAreaMaximum, 1),
            PositionAreaMinimum = GetValueString(info.PositionAreaMinimum, 1),
            Direction = Translate(((ReferenceMethod)info.ReferenceMethod.Value).IsPositive() ? "Text_Positive" : "Text_Negative"),
            ReferenceMethod = Translate(((ReferenceMethod)info.ReferenceMethod.Value).GetTranslationKey()),
            ZeroPulse = Translate(((ReferenceMethod)info.ReferenceMethod.Value).IsZeroPulse() ? "Text_Yes" : "Text_No"),
            ZeroOffset = GetValueString(info.OffsetPosition, 1),
            GoToZeroPosition = Translate(info.ConfigWord224.Values[9] ? "Text_Yes" : "Text_No"),
            // Trigger 0 with ConfigWord224 bit 8 is the automatic start.
            ReferenceTrigger = info.ReferenceTrigger.Value == 0 && info.ConfigWord224.Values[8]
                ? Translate("ComboBox_ReferenceStart_Auto")
                : GetReferenceTriggerText(info.ReferenceTrigger.Value),
            PositionsHtml = await GetPositionsHtml()
        };

        return projectData;
    }

    /// <summary>
    /// Formats the logged positions table.
    /// </summary>
    /// <returns>The logged positions as HTML-table.</returns>
    private async Task<string> GetPositionsHtml()
    {
        string template = this.GetHtmlTemplate("Position.html");
        // Only the positions this returns are listed. An empty result gives an empty string and a
        // table with no rows.
        var positions = await _service.GetModifiedPositions();
        var stringBuilder = new StringBuilder();

        foreach (var position in positions)
        {
            var positionData = new ProjectData.PositionData
            {
                Index = position.Index.ToString(),
                Mode = Translate($"ComboBox_PositionMode_{position.Mode}"),
                Position = GetValueString(position.Position, 2),
                Speed = GetValueString(position.DrivingSpeed, 0),
                Acceleration = GetValueString(position.Acceleration, 0),
                Deceleration = GetValueString(position.Deceleration, 0),
                Next1 = position.IndexNext1.ToString(),
                Next2 = position.IndexNext2.ToString()
            };

            stringBuilder.AppendLine(this.InsertData(template, positionData));
        }

        return stringBuilder.ToString();
    }

    /// <summary>
    /// Formats the module table.
    /// </summary>
    /// <param name="info">The project information.</param>
    /// <returns>The modules as HTML-table.</returns>
    private string GetModulesHtml(ProjectInfo info)
    {
        string template = this.GetHtmlTemplate("Module.html");
        var modules = new StringBuilder();

        foreach (ModuleData module in info.ProductData.Modules)
        {
            var moduleData = new ProjectData.ModuleData
            {
                Slot = Translate(module.SlotName.Key),
                Name = module.Name.Text, 
                Number = GetProductNumber(module),
            };

            modules.AppendLine(InsertData(template, moduleData));
        }

        return modules.ToString();
    }

    /// <summary>
    /// Inserts property values into the specified template string.
    /// </summary>
    /// <param name="template">The template string.</param>
    /// <param name="data">The data object with the data to insert.</param>
    /// <returns>The template string with replaced placeholders.</returns>
    private string InsertData(string template, object data)
    {
        // Placeholders: {{Name}} inserts the property HTML-encoded, {{html:Name}} inserts it raw,
        // {{translate:Key}} inserts the translation encoded. Any other prefix is treated like no
        // prefix.
        var properties = data.GetType().GetProperties().ToDictionary(x => x.Name);
        return Regex.Replace(template, @"{{((\w+):)?(\w+)}}", match =>
        {
            string type = match.Groups[2].Value;
            string property = match.Groups[3].Value;

            if (type == "translate")
            {
                return WebUtility.HtmlEncode(Translate(property));
            }
            else if (properties.TryGetValue(property, out var info))
            {
                string? value = info.GetValue(data)?.ToString();
                // Raw insertion is meant for the prebuilt module and position rows and for the
                // stylesheet.
                return type == "html" ? value : WebUtility.HtmlEncode(value);
            }
            else
            {
                // An unknown placeholder aborts the whole conversion, so template and data class
                // must agree on property names.
                throw new InvalidOperationException($"Property '{property}' does not exist.");
            }
        });
    }

    /// <summary>
    /// Gets the HTML embedded template with the specified name.
    /// </summary>
    /// <param name="name">The name of the raw HTML template.</param>
    /// <returns>The requested HTML template.</returns>
    private string GetHtmlTemplate(string name)
    {
        // If no resource matches, the stream is null and the StreamReader constructor throws
        // ArgumentNullException.
        string resourceName = $"item.FenriVo.Wpf.Resources.Documentation.{name}";

        using (Stream stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName))
        using (var reader = new StreamReader(stream))
        {
            return reader.ReadToEnd();
        }
    }

    /// <summary>
    /// Gets the translated text of the corresponding digital reference trigger input.
    /// </summary>
    /// <param name="value">The number representation of a <see cref="DigitalInput"/>.</param>
    /// <returns>The translated string of digital reference trigger input.</returns>
    private string GetReferenceTriggerText(int value)
    {
        // Any value not listed here, including an unassigned trigger, maps to the empty-input
        // text.
        return ((DigitalInput)value) switch
        {
            DigitalInput.Din0      => Translate("ComboBox_DigitalInput_Din0"),
            DigitalInput.Din1      => Translate("ComboBox_DigitalInput_Din1"),
            DigitalInput.Din2      => Translate("ComboBox_DigitalInput_Din2"),
            DigitalInput.Din3      => Translate("ComboBox_DigitalInput_Din3"),
            DigitalInput.Din8      => Translate("ComboBox_DigitalInput_Din8"),
            DigitalInput.Din9      => Translate("ComboBox_DigitalInput_Din9"),
            DigitalInput.Din10     => Translate("ComboBox_DigitalInput_Din10"),
            DigitalInput.Din11     => Translate("ComboBox_DigitalInput_Din11"),
            DigitalInput.Din_Ain1  => Translate("ComboBox_DigitalInput_Din_Ain1"),
            DigitalInput.Din_Ain2  => Translate("ComboBox_DigitalInput_Din_Ain2"),
            _                      => Translate("ComboBox_DigitalInputEmpty")
        };
    }

    /// <summary>
    /// Gets the firmware version as string representation.
    /// </summary>
    /// <param name="info">The <see cref="ProjectInfo"/>.</param>
    /// <returns>The controller's firmware version.</returns>
    private string GetFirmwareVersion(ProjectInfo info)
    {
        // The sub-revision and version registers each hold two 16-bit parts, high part first. The
        // revision is printed whole. Example: 0x00010002, 5, 0x00030004 gives "1.2.5.3.4".
        uint subRevision = info.FirmwareSubRevision.Value;
        uint revision    = info.FirmwareRevision.Value;
        uint version     = info.FirmwareVersion.Value;

        return string.Join(".",
            (ushort) (subRevision >> 16),
            (ushort) (subRevision),
            revision,
            (ushort) (version >> 16),
            (ushort) (version));
    }

    /// <summary>
    /// Gets the formated number for the specified product.
    /// </summary>
    /// <param name="product">The product.</param>
    /// <returns>Formated product number.</returns>
    private string GetProductNumber(IProduct? product)
    {
        if (product is null || product.ItemNumber < 0)
        {
            return "---";
        }

        string number = product.ItemNumber.ToString("D7");
        var match = Regex.Match(number, @"(\d*)(\d)(\d{3})(\d{2})");
        return string.Join(".", match.Groups.Cast<Group>().Skip(1));
    }

    /// <summary>
    /// Gets the formatted value and unit string.
    /// </summary>
    /// <typeparam name="T">The type of value.</typeparam>
    /// <param name="data">The value set.</param>
    /// <param name="decimalPlaces">The number of decimal places.</param>
    /// <returns>The formatted value and unit with the specified number of decimal places.</returns>
    private string GetValueString<T>(NumericalData<T> data, int decimalPlaces = 2) where T : struct, System.IComparable, System.IFormattable, System.IConvertible, System.IComparable<T>, System.IEquatable<T>
    {
        // Example: 1.5 with unit "A" and two places gives "1.50 A", using the current culture's
        // decimal separator.
        return string.Join(" ", data.Value.ToString("F" + decimalPlaces, System.Globalization.CultureInfo.CurrentCulture), data.Unit);
    }

    /// <summary>
    /// Used for position values, which carry no unit.
    /// </summary>
    private string GetValueString(double number, int decimalPlaces = 2)
    {
        return number.ToString("F" + decimalPlaces);
    }

    /// <summary>
    /// Gets the translated value for the specified key.
    /// </summary>
    /// <param name="key">The key of value.</param>
    /// <returns>The translated string with the specified <paramref name="key"/>.</returns>
    private string Translate(string key)
    {
        return TranslationEngine.Engine.TranslateString(key);
    }
}
