/*
 * Adds an image to a report in two stages. At design time, AddImageDesignTimeDetails shows a WPF
 * form with a path box, browse button, caption box and header checkbox. Reading its Data loads the
 * chosen file, re-encodes it as PNG bytes and stores them with the caption and flag in an
 * XML-serializable AddImageDetailsData. At run time, Execute decodes those bytes, writes a JPEG
 * into the report folder under a name from a static counter, and appends a new section holding one
 * ReportImage to the document in the ReportData it returns.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Xml.Serialization;
using CYNOTEC.TPS.VisualScripting.ElementInterface;


namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    public class EmbedImage : VisualScriptElement
    {
        public EmbedImage()
        {
            CategorizationTag = "Reporting";
        }

       /// <summary>
       /// This constructor ignores the host and leaves CategorizationTag unset.
       /// </summary>
       public EmbedImage(IVisualScriptElementRuntimeHost host)
        {
        }

        /// <summary>
        /// Execute reads the Data getter four times, and each read reloads and re-encodes the file
        /// when a path is set. Data must not be null here, or the cast yields null and
        /// dereferencing it throws.
        /// </summary>
        private readonly AddImageDesignTimeDetails m_designTimeDetails = new AddImageDesignTimeDetails();
        /// <summary>
        /// Static and never reset, so numbering continues across reports in one process: the first
        /// image is image_0.jpg, the next image_1.jpg, even in another folder.
        /// </summary>
        private static int sm_imageCounter = 0;

        [ActionPackExecuteMethod]
        public ReportData Execute(ReportData reportData)
        {
            if (reportData == null)
            {
                throw new ArgumentNullException("reportData");
            }

            Image image;
            using (var memoryStream = new MemoryStream(((AddImageDetailsData)m_designTimeDetails.Data).ImageInBytes))
            {
                using (var sourceImage = Image.FromStream(memoryStream))
                {
                    // Copying into a new Bitmap detaches the image from the memory stream, which
                    // GDI+ otherwise needs open for the image's lifetime. That lets the stream be
                    // disposed before Save.
                    image = new Bitmap(sourceImage);
                }
            }

            // E.g. Path "C:\Reports" with the counter at 3 gives "C:\Reports\image_3.jpg"; the
            // counter is bumped even if Save then fails.
            var relativeFilepath = string.Format(@"{0}\image_{1}.jpg", reportData.Path, sm_imageCounter);
            sm_imageCounter++;

            // The finally block disposes the bitmap even when Save throws. The exception still
            // propagates, so no section is added for that image.
            try
            {
                image.Save(relativeFilepath, ImageFormat.Jpeg);
            }
            finally
            {
                image.Dispose();
            }

            var reportImage = new ReportImage
                {
                    Caption = ((AddImageDetailsData)m_designTimeDetails.Data).Caption,
                    PngFilepath = relativeFilepath,
                    InsertToHeader = ((AddImageDetailsData)m_designTimeDetails.Data).InsertImageToHeader
                };

            // Each image gets its own section appended after the existing ones, so the order in
            // which elements execute sets the order in the document.
            var reportSection = new ReportSection();
            reportSection.Items.Add(reportImage);

            reportData.ReportDocument.Sections.Add(reportSection);

            return reportData;
        }

        public override IDesignTimeDetails DesignTimeDetails
        {
            get { return m_designTimeDetails; }
        }

        public override string DisplayName
        {
            get { return "Embed Image"; }
        }

        public override bool RequiresDetailedView
        {
            get { return true; }
        }
    }

    /// <summary>
    /// Builds the editor form and maps between its controls and the single m_data object. That
    /// object is mutated and returned by the Data getter, so every caller receives the same
    /// instance.
    /// </summary>
    public class AddImageDesignTimeDetails : IDesignTimeDetails
    {
        private readonly AddImageDetailsData m_data = new AddImageDetailsData();

        private readonly System.Windows.Controls.TextBox m_pathTextBox =
           new System.Windows.Controls.TextBox();

       private readonly System.Windows.Controls.Button m_browseFileButton =
           new System.Windows.Controls.Button();

        private readonly System.Windows.Controls.TextBox m_imageCaptionTextBox =
            new System.Windows.Controls.TextBox();

        private readonly System.Windows.Controls.CheckBox m_checkBox =
            new System.Windows.Controls.CheckBox();

        private readonly System.Windows.Media.SolidColorBrush m_brushDarkText =
            new System.Windows.Media.SolidColorBrush(new System.Windows.Media.Color { A = 255, R = 57, G = 74, B = 89 });

        /// <summary>
        /// The grid uses Auto, star and Auto columns so the text boxes stretch between the labels
        /// and the fixed 100-pixel browse button.
        /// </summary>
        public AddImageDesignTimeDetails()
        {
            var userControl = new System.Windows.Controls.UserControl();
            userControl.MinWidth = 500;

            var mainGrid = new System.Windows.Controls.Grid();

            //define grid rows
            var row1 = new System.Windows.Controls.RowDefinition();
            var row2 = new System.Windows.Controls.RowDefinition();
            var row3 = new System.Windows.Controls.RowDefinition();

            row1.Height = System.Windows.GridLength.Auto;
            row2.Height = System.Windows.GridLength.Auto;
            row3.Height = System.Windows.GridLength.Auto;

            mainGrid.RowDefinitions.Add(row1);
            mainGrid.RowDefinitions.Add(row2);
            mainGrid.RowDefinitions.Add(row3);

            //define grid columns
            var column1 = new System.Windows.Controls.ColumnDefinition();
            var column2 = new System.Windows.Controls.ColumnDefinition();
            var column3 = new System.Windows.Controls.ColumnDefinition();

            column1.Width = System.Windows.GridLength.Auto;
            column2.Width = new System.Windows.GridLength(1, System.Windows.GridUnitType.Star);
            column3.Width = System.Windows.GridLength.Auto;

            mainGrid.ColumnDefinitions.Add(column1);
            mainGrid.ColumnDefinitions.Add(column2);
            mainGrid.ColumnDefinitions.Add(column3);

            var filepathLabel = new System.Windows.Controls.Label();
            filepathLabel.Content = "File path to the image";
            filepathLabel.Margin = new System.Windows.Thickness(0, 0, 4, 8);
            filepathLabel.Foreground = m_brushDarkText;
            mainGrid.Children.Add(filepathLabel);
            System.Windows.Controls.Grid.SetColumn(filepathLabel, 0);
            System.Windows.Controls.Grid.SetRow(filepathLabel, 0);

            m_pathTextBox.Text = string.Empty;
            m_pathTextBox.Height = 26;
            m_pathTextBox.Margin = new System.Windows.Thickness(0, 0, 0, 8);
            mainGrid.Children.Add(m_pathTextBox);
            System.Windows.Controls.Grid.SetColumn(m_pathTextBox, 1);
            System.Windows.Controls.Grid.SetRow(m_pathTextBox, 0);

            m_browseFileButton.Content = "Browse...";
            m_browseFileButton.Height = 26;
            m_browseFileButton.Width = 100;
            m_browseFileButton.Margin = new System.Windows.Thickness(4, 0, 0, 8);
            m_browseFileButton.HorizontalAlignment = System.Windows.HorizontalAlignment.Left ;
            // The shared button style is looked up only when a WPF Application exists and defines
            // "VScr_ButtonStyle"; otherwise the default style stays.
            if (System.Windows.Application.Current != null)
            {
                var style = System.Windows.Application.Current.TryFindResource("VScr_ButtonStyle");
                if (style != null)
                {
                    m_browseFileButton.Style = (System.Windows.Style)style;
                }
            }
            m_browseFileButton.Click += BrowseFileButtonClick;
            mainGrid.Children.Add(m_browseFileButton);
            System.Windows.Controls.Grid.SetColumn(m_browseFileButton, 2);
            System.Windows.Controls.Grid.SetRow(m_browseFileButton, 0);

            var captionLabel = new System.Windows.Controls.Label();
            captionLabel.Content = "Image captions";
            captionLabel.Margin = new System.Windows.Thickness(0, 0, 4, 0);
            captionLabel.Foreground = m_brushDarkText;
            mainGrid.Children.Add(captionLabel);
            System.Windows.Controls.Grid.SetColumn(captionLabel, 0);
            System.Windows.Controls.Grid.SetRow(captionLabel, 1);

            m_imageCaptionTextBox.Height = 26;
            mainGrid.Children.Add(m_imageCaptionTextBox);
            System.Windows.Controls.Grid.SetColumn(m_imageCaptionTextBox, 1);
            System.Windows.Controls.Grid.SetRow(m_imageCaptionTextBox, 1);


            var insertToHeaderLabel = new System.Windows.Controls.Label();
            insertToHeaderLabel.Content = "Insert image to the header";
            insertToHeaderLabel.Margin = new System.Windows.Thickness(0, 6, 4, 0);
            insertToHeaderLabel.VerticalAlignment = System.Windows.VerticalAlignment.Center;
            insertToHeaderLabel.Foreground = m_brushDarkText;
            mainGrid.Children.Add(insertToHeaderLabel);
            System.Windows.Controls.Grid.SetColumn(insertToHeaderLabel, 0);
            System.Windows.Controls.Grid.SetRow(insertToHeaderLabel, 3);

            m_checkBox.Margin = new System.Windows.Thickness(0, 8, 0, 0);
            m_checkBox.VerticalAlignment = System.Windows.VerticalAlignment.Center;
            mainGrid.Children.Add(m_checkBox);
            System.Windows.Controls.Grid.SetColumn(m_checkBox, 1);
            System.Windows.Controls.Grid.SetRow(m_checkBox, 3);

            userControl.Content = mainGrid;
            View = userControl;
        }

        /// <summary>
        /// Files over 1024*1024*10 = 10,485,760 bytes are rejected with a message, and the path box
        /// keeps its previous text; e.g. a 12 MB file never reaches the text box.
        /// </summary>
        private void BrowseFileButtonClick(object sender, System.Windows.RoutedEventArgs e)
        {
            Microsoft.Win32.OpenFileDialog openFileDialog;
            bool? userClickedOpen;
            ShowOpenDialog(out openFileDialog, out userClickedOpen);

            // The dialog result is a bool?, so both false and null count as not opened.
            if (userClickedOpen == true)
            {
                var fileInfo = new FileInfo(openFileDialog.FileName);
                if (fileInfo.Length > 1024 * 1024 * 10)
                {
                    System.Windows.MessageBox.Show("The size of the file exceeds the limit of " + 10 + " MB");
                    return;
                }

                m_pathTextBox.Text = openFileDialog.FileName;
            }
        }

        /// <summary>
        /// The filter offers only .png, .jpg and .jpeg files, though the path box also accepts
        /// typed paths.
        /// </summary>
        private static void ShowOpenDialog(out Microsoft.Win32.OpenFileDialog openFileDialog, out bool? userClickedOpen)
        {
            openFileDialog = new Microsoft.Win32.OpenFileDialog
            {
                Filter = "Image|*.png;*.jpg;*.jpeg",
                Title = "Select Image to be added to the document."
            };
            userClickedOpen = openFileDialog.ShowDialog();
        }

        public object Data
        {
            get
            {
                // An empty or whitespace path falls back to the stored image bytes, or yields null
                // when there are none.
                if (string.IsNullOrWhiteSpace(m_pathTextBox.Text))
                {
                    return StoredDataOrNull();
                }

                // If the file cannot be loaded, the previously stored bytes are used instead. A
                // saved element whose source file later moved therefore still has its image.
                var image = GetImage();
                if (image == null)
                {
                    return StoredDataOrNull();
                }

                using (var outputStream = new MemoryStream())
                {
                    try
                    {
                        // Whatever the source format, the stored bytes are PNG-encoded.
                        image.Save(outputStream, ImageFormat.Png);
                        m_data.ImageInBytes = outputStream.ToArray();
                    }
                    finally
                    {
                        image.Dispose();
                    }
                }

                // A new non-three-state CheckBox starts as false, so IsChecked has a value here.
                m_data.InsertImageToHeader = m_checkBox.IsChecked.Value;
                m_data.ImagePath = m_pathTextBox.Text;
                m_data.Caption = m_imageCaptionTextBox.Text;
                return m_data;
            }
            set
            {
                // Null throws ArgumentNullException and any other type throws
                // InvalidCastException. Valid data is copied field by field into m_data rather
                // than kept by reference, then pushed into the controls.
                if (value == null)
                {
                    throw new ArgumentNullException("value cannot be null.");
                }

                var data = value as AddImageDetailsData;
                if (data != null)
                {
                    m_data.ImageInBytes = data.ImageInBytes;
                    m_data.ImagePath = data.ImagePath;
                    m_data.Caption = data.Caption;

                    m_pathTextBox.Text = m_data.ImagePath;
                    m_imageCaptionTextBox.Text = m_data.Caption;
                    m_checkBox.IsChecked = data.InsertImageToHeader;

                    m_data.InsertImageToHeader = data.InsertImageToHeader;
                    m_checkBox.IsChecked = m_data.InsertImageToHeader;
                }
                else
                {
                    throw new InvalidCastException("value cannot be casted to AddImageDetailsData.");
                }
            }
        }

        /// <summary>
        /// Keeps the previously stored bytes and ImagePath and refreshes only the flag and caption
        /// from the controls. It returns null if no image bytes were ever stored.
        /// </summary>
        private object StoredDataOrNull()
        {
            if (m_data.ImageInBytes == null)
            {
                return null;
            }

            m_data.InsertImageToHeader = m_checkBox.IsChecked.Value;
            m_data.Caption = m_imageCaptionTextBox.Text;
            return m_data;
        }

        /// <summary>
        /// Returns null when Image.FromFile throws FileNotFoundException, OutOfMemoryException
        /// (which GDI+ raises for unreadable image data) or ArgumentException. Any other exception
        /// propagates to the caller. The caller owns and must dispose the returned image.
        /// </summary>
        private Image GetImage()
        {
            Image image;
            try
            {
                image = Image.FromFile(m_pathTextBox.Text);
            }
            catch (FileNotFoundException)
            {
                return null;
            }
            catch (OutOfMemoryException)
            {
                return null;
            }
            catch (ArgumentException)
            {
                return null;
            }

            return image;
        }

        public System.Windows.Controls.UserControl View { get; set; }
        public Type[] IncomingType { get; set; }
        public CYNOTEC.TPS.Common.Model.Types.DoseValue.DoseUnit EclipseDoseUnit { get; set; }

        /// <summary>
        /// Content always counts as valid, and SaveChanges and DiscardChanges do nothing. Control
        /// values therefore reach m_data only through the Data getter.
        /// </summary>
        public bool IsContentValid
        {
            get { return true; }
        }

        public void SaveChanges()
        {
        }
        public void DiscardChanges()
        {
        }
        public Type DataType
        {
            get { return typeof(AddImageDetailsData); }
        }
    }

    /// <summary>
    /// XmlSerializer needs the public parameterless constructor below; it writes the byte array as
    /// base64 text under a "DetailsData" root element.
    /// </summary>
    [Serializable]
    [XmlRoot("DetailsData")]
    public class AddImageDetailsData
    {
        public AddImageDetailsData()
        {

        }

        public string ImagePath { get; set; }

        public byte[] ImageInBytes { get; set; }

        public bool InsertImageToHeader { get; set; }

        public string Caption { get; set; }
    }
}
