/*
 * Adds PDF documents to a report as a visual-script step. At run time Execute reads the settings
 * held by the nested design-time object and appends one report section per chosen PDF to the
 * incoming ReportData. The nested EmbedDocDesingTimeDetails builds a WPF settings view whose radio
 * buttons and check box write directly into one EmbedPdfDetails instance, and its Data getter
 * copies the two path text boxes into that instance before returning it. EmbedMethod selects one
 * of three paths: ask the user with an open dialog, use a fixed file, or take every matching PDF
 * from a folder. When post-handling is Delete, each embedded path is also queued on
 * ReportData.FilesToDelete.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Xml.Serialization;
using Microsoft.Win32;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using Process = System.Diagnostics.Process;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
	public class EmbedPdf : VisualScriptElement
	{
		#region Class Members
		/// <summary>
		/// Created lazily by the DesignTimeDetails getter. Execute and the embedding helpers read
		/// their settings from its Data property, so that getter has to have run before Execute is
		/// called.
		/// </summary>
		private EmbedDocDesingTimeDetails m_embedDocDesignTimeDetails;
		#endregion

		#region Constructors
		/// <summary>
		/// Only this parameterless constructor sets CategorizationTag; the overload taking a
		/// runtime host sets nothing.
		/// </summary>
		public EmbedPdf()
		{
			CategorizationTag = "Reporting";
		}

		public EmbedPdf(IVisualScriptElementRuntimeHost host)
		{
		}
		#endregion

		#region Execute Method
		/// <summary>
		/// Returns the same ReportData instance it was given, with sections appended. Reading Data
		/// here also refreshes the stored paths from the text boxes.
		/// </summary>
		[ActionPackExecuteMethod]
		public ReportData Execute(ReportData reportData)
		{
			if (m_embedDocDesignTimeDetails.Data != null)
			{
				EmbedDocuments(reportData);
			}

			return reportData;
		}

		private void EmbedDocuments(ReportData reportData)
		{
			// The as cast yields the same EmbedPdfDetails instance that the design-time object
			// keeps, so EmbedMethod is whatever the radio buttons or the Data setter last stored.
			EmbedPdfDetails details = (m_embedDocDesignTimeDetails.Data as EmbedPdfDetails);

			// An EmbedMethod value outside these three cases embeds nothing and leaves reportData
			// unchanged.
			switch (details.EmbedMethod)
			{
				case EmbedPdfDetails.EmbedMethods.DetermineRuntime:
					EmbedRuntimeUserSpecifiedDocument(reportData);
					break;
				case EmbedPdfDetails.EmbedMethods.SpecificFile:
					EmbedUserSpecifiedDocument(reportData);
					break;
				case EmbedPdfDetails.EmbedMethods.AllDocsFromDir:
					EmbedMultipleDocumentsFromDir(reportData);
					break;
			}
		}

		private void EmbedMultipleDocumentsFromDir(ReportData reportData)
		{
			// Each returned path becomes its own section, in the order Directory.GetFiles gives
			// them. A folder with no matching files adds no sections.
			string[] pdfFilePaths = GetPdfFilePaths();

			foreach (string filePath in pdfFilePaths)
			{
				EmbedDoc(reportData, filePath);
			}
		}

		private void EmbedUserSpecifiedDocument(ReportData reportData)
		{
			// Uses the path as typed or browsed at design time. It is not checked for existence
			// here, so the section records whatever text was entered.
			EmbedDoc(reportData, (m_embedDocDesignTimeDetails.Data as EmbedPdfDetails).SpecificFilePath);
		}

		/// <summary>
		/// Shows an open-file dialog while the script executes. A cancelled or closed dialog (null
		/// or false result) embeds nothing.
		/// </summary>
		private void EmbedRuntimeUserSpecifiedDocument(ReportData reportData)
		{
			OpenFileDialog openFileDialog;
			bool? userClickedOpen;

			ShowOpenDialog(out openFileDialog, out userClickedOpen);

			if ((userClickedOpen != null) && (userClickedOpen == true))
			{
				EmbedDoc(reportData, openFileDialog.FileName);
			}
		}

		private string[] GetPdfFilePaths()
		{
			EmbedPdfDetails details = (m_embedDocDesignTimeDetails.Data as EmbedPdfDetails);
			// With the flag set, only PDFs named after the current process id are taken; for
			// example, process 4120 gives the pattern eclipse-4120-*.pdf. Otherwise every *.pdf
			// file matches, and with a three-letter extension Directory.GetFiles also matches
			// longer extensions that begin with pdf.
			string searchPattern = details.EmbedOnlyEclipsePdfReports ? string.Format("eclipse-{0}-*.pdf", Process.GetCurrentProcess().Id) : "*.pdf";
			// Directory.GetFiles throws if the folder path is empty, missing or invalid, and that
			// exception propagates out of Execute.
			return Directory.GetFiles(details.AllPdfsFromDirPath, searchPattern);
		}

		/// <summary>
		/// Each PDF gets a new ReportSection holding a single ReportEmbedPdfDocument that stores
		/// only the path; the file itself is not opened here.
		/// </summary>
		private void EmbedDoc(ReportData reportData, string filePath)
		{
			ReportEmbedPdfDocument embedPdf = new ReportEmbedPdfDocument();
			embedPdf.Path = filePath;

			EmbedPdfDetails embedDetails = (m_embedDocDesignTimeDetails.Data as EmbedPdfDetails);

			// Deletion is only queued on ReportData.FilesToDelete; nothing is removed here. A path
			// that is embedded twice is added to the list twice.
			if (embedDetails.EmbeddedPdfPostHandling == EmbedPdfDetails.EmbeddedPdfPostHandlings.Delete)
			{
				reportData.FilesToDelete.Add(filePath);
			}

			ReportSection section = new ReportSection();
			section.Items.Add(embedPdf);
			reportData.ReportDocument.Sections.Add(section);
		}

		/// <summary>
		/// Restricts the dialog to .pdf files. ShowDialog blocks until the user closes it, and its
		/// nullable result is passed back through the out parameter.
		/// </summary>
		private void ShowOpenDialog(out OpenFileDialog openFileDialog, out bool? userClickedOpen)
		{
			openFileDialog = new OpenFileDialog();
			openFileDialog.Filter = "PDF|*.pdf";
			openFileDialog.Title = "Select the PDF document to be embedded to the report.";

			userClickedOpen = openFileDialog.ShowDialog();
		}

		#endregion

		#region Element Override Members

		/// <summary>
		/// Creates the design-time details on first access and returns the same instance
		/// afterwards, so the settings view and Execute share one EmbedPdfDetails.
		/// </summary>
		public override IDesignTimeDetails DesignTimeDetails
		{
			get
			{
				if (m_embedDocDesignTimeDetails == null)
				{
					m_embedDocDesignTimeDetails = new EmbedDocDesingTimeDetails();
				}

				return m_embedDocDesignTimeDetails;
			}
		}

		public override string DisplayName
		{
			get { return "Embed PDF"; }
		}

		public override bool RequiresDetailedView
		{
			get { return true; }
		}
		#endregion

		#region ReportEmbedPdfDetailsDesingTimeDetails class
		/// <summary>
		/// Holds the WPF settings view and the EmbedPdfDetails it edits. Control event handlers
		/// update m_data immediately, while the two paths live in text boxes and are copied into
		/// m_data only when Data is read.
		/// </summary>
		public class EmbedDocDesingTimeDetails : IDesignTimeDetails
		{
			/// <summary>
			/// Created in InitDocEmbedMethodPanel rather than at declaration, so it is null until
			/// the constructor has built that panel.
			/// </summary>
			private CheckBox m_embedOnlyEclipseReports;
			/// <summary>
			/// The single settings object that Data returns. Because the field is readonly, the
			/// Data setter copies fields into it instead of replacing it.
			/// </summary>
			private readonly EmbedPdfDetails m_data = new EmbedPdfDetails();
			private readonly SolidColorBrush m_brushLightPanelBackground = new SolidColorBrush(new Color() { A = 255, R = 234, G = 235, B = 236 });
			private readonly SolidColorBrush m_brushPanelBackground = new SolidColorBrush(new Color() { A = 255, R = 57, G = 74, B = 89 });
			private readonly SolidColorBrush m_brushDarkText = new SolidColorBrush(new Color() { A = 255, R = 57, G = 74, B = 89 });
			private readonly SolidColorBrush m_brushLightText = new SolidColorBrush(new Color() { A = 255, R = 234, G = 235, B = 236 });

			private readonly RadioButton m_runtimeMethodRadioButton = new RadioButton();
			private readonly RadioButton m_specificFileMethodRadioButton = new RadioButton();
			private readonly RadioButton m_specificFolderMethodRadioButton = new RadioButton();

			/// <summary>
			/// Checked by default, matching the DoNothing default that the constructor writes into
			/// m_data.
			/// </summary>
			private readonly RadioButton m_doNothingPostHandlingRadioButton = new RadioButton() { Content = "Do Nothing", IsChecked = true };
			private readonly RadioButton m_deletePostHandlingRadioButton = new RadioButton() { Content = "Delete the embedded PDFs)" };

			private readonly TextBox m_specificFilePathTextBox = new TextBox() { Width = 400d };
			private readonly TextBox m_specificFolderPathTextBox = new TextBox() { Width = 400d };

			/// <summary>
			/// Both path panels start disabled; EmbedDocumentMethodRadiobutton_Checked enables the
			/// one that belongs to the chosen method.
			/// </summary>
			private readonly StackPanel m_specificFilePanel = new StackPanel() { Orientation = Orientation.Horizontal, IsEnabled = false };
			private readonly StackPanel m_specificFolderPanel = new StackPanel() { Orientation = Orientation.Horizontal, IsEnabled = false };

			public EmbedDocDesingTimeDetails()
			{
				// The defaults are written here because the runtime radio button and the Do
				// Nothing button are checked before their Checked handlers are attached, so no
				// event stores these values.
				m_data.EmbeddedPdfPostHandling = EmbedPdfDetails.EmbeddedPdfPostHandlings.DoNothing;
				m_data.EmbedMethod = EmbedPdfDetails.EmbedMethods.DetermineRuntime;

				View = new UserControl();

				StackPanel mainPanel = new StackPanel();

				#region RTDocumentSelectionPanel
				StackPanel embedDocMethodStackPanel = InitDocEmbedMethodPanel();

				GroupBox embedDocumentMethodGroupBox = new GroupBox();
				embedDocumentMethodGroupBox.Header = "Document Embedding Method Options";
				embedDocumentMethodGroupBox.Content = embedDocMethodStackPanel;
				embedDocumentMethodGroupBox.Margin = new System.Windows.Thickness(0, 0, 0, 8);
				#endregion

				#region PostHandlingPanel
				StackPanel postHandlingPanel = InitPostHandlingPanel();

				GroupBox postHandlingGroupBox = new GroupBox();
				postHandlingGroupBox.Header = "Process Files after Script Execution";
				postHandlingGroupBox.Content = postHandlingPanel;
				#endregion

				#region Add to parent panel
				mainPanel.Children.Add(embedDocumentMethodGroupBox);
				mainPanel.Children.Add(postHandlingGroupBox);
				View.Content = mainPanel;
				#endregion
			}

			private StackPanel InitPostHandlingPanel()
			{
				StackPanel panel = new StackPanel();

				// The handler is attached after IsChecked was already set in the field
				// initializer, so it fires only on later changes made by the user or by the Data
				// setter.
				m_doNothingPostHandlingRadioButton.Checked += PostHandlingRadioButtonSelectionChanged;
				m_doNothingPostHandlingRadioButton.Margin = new System.Windows.Thickness(0, 0, 0, 8);
				m_doNothingPostHandlingRadioButton.Foreground = m_brushLightText;

				m_deletePostHandlingRadioButton.Checked += PostHandlingRadioButtonSelectionChanged;
				m_deletePostHandlingRadioButton.Margin = new System.Windows.Thickness(0, 0, 0, 0);
				m_deletePostHandlingRadioButton.Foreground = m_brushLightText;

				panel.Children.Add(m_doNothingPostHandlingRadioButton);
				panel.Children.Add(m_deletePostHandlingRadioButton);

				return panel;
			}

			/// <summary>
			/// Only Checked is handled: WPF radio buttons sharing a parent panel uncheck each
			/// other, so the newly checked sender alone decides the value.
			/// </summary>
			private void PostHandlingRadioButtonSelectionChanged(object sender, RoutedEventArgs e)
			{
				if (sender == m_doNothingPostHandlingRadioButton)
				{
					m_data.EmbeddedPdfPostHandling = EmbedPdfDetails.EmbeddedPdfPostHandlings.DoNothing;
				}
				else if (sender == m_deletePostHandlingRadioButton)
				{
					m_data.EmbeddedPdfPostHandling = EmbedPdfDetails.EmbeddedPdfPostHandlings.Delete;
				}
			}

			/// <summary>
			/// The folder radio button sits directly in the returned panel, while its folder row
			/// and check box are grouped in a separate child panel. As a result all three method
			/// radio buttons share one parent and stay mutually exclusive.
			/// </summary>
			private StackPanel InitDocEmbedMethodPanel()
			{
				#region CurrentContextRadioButton
				m_runtimeMethodRadioButton.Content = "Select the file during script execution";
				m_runtimeMethodRadioButton.Foreground = m_brushLightText;
				m_runtimeMethodRadioButton.IsChecked = true;
				m_runtimeMethodRadioButton.Margin = new Thickness(0, 0, 0, 8);
				m_runtimeMethodRadioButton.Checked += EmbedDocumentMethodRadiobutton_Checked;
				#endregion

				#region SpecificFileRadioButton
				m_specificFileMethodRadioButton.Content = "Select file";
				m_specificFileMethodRadioButton.Checked += EmbedDocumentMethodRadiobutton_Checked;
				m_specificFileMethodRadioButton.Foreground = m_brushLightText;
				m_specificFileMethodRadioButton.Margin = new Thickness(0, 0, 0, 8);

				Label specificFileLabel = new Label();
				specificFileLabel.Content = "File";
				specificFileLabel.Width = 100d;
				specificFileLabel.HorizontalContentAlignment = HorizontalAlignment.Right;
				specificFileLabel.Margin = new Thickness(0, 0, 4, 0);
				specificFileLabel.Foreground = m_brushLightText;

				Button selectFileButton = new Button() { Content = "Browse..." };
				selectFileButton.Click += SelectFileButton_Click;
				selectFileButton.Width = 100d;
				selectFileButton.Height = 26d;
				selectFileButton.Margin = new Thickness(4, 0, 0, 0);

				m_specificFilePanel.Children.Add(specificFileLabel);
				m_specificFilePanel.Children.Add(m_specificFilePathTextBox);
				m_specificFilePanel.Children.Add(selectFileButton);
				m_specificFilePanel.Margin = new Thickness(0, 0, 0, 8);
				#endregion

				#region SpecificFolderRadioButton
				m_specificFolderMethodRadioButton.Content = "Select all files in folder";
				m_specificFolderMethodRadioButton.Checked += EmbedDocumentMethodRadiobutton_Checked;
				m_specificFolderMethodRadioButton.Foreground = m_brushLightText;
				m_specificFolderMethodRadioButton.Margin = new System.Windows.Thickness(0, 0, 0, 8);

				Label selectFolderLabel = new Label();
				selectFolderLabel.Content = "Folder";
				selectFolderLabel.Width = 100d;
				selectFolderLabel.HorizontalContentAlignment = HorizontalAlignment.Right;
				selectFolderLabel.Margin = new Thickness(0, 0, 4, 0);
				selectFolderLabel.Foreground = m_brushLightText;

				Button selectFolderButton = new Button() { Content = "Browse..." };
				selectFolderButton.Click += selectFolder_Click;
				selectFolderButton.Width = 100d;
				selectFolderButton.Height = 26d;
				selectFolderButton.Margin = new Thickness(4, 0, 0, 0);

				m_embedOnlyEclipseReports = new CheckBox();
				m_embedOnlyEclipseReports.Content = "Embed only Eclipse PDF reports";
				m_embedOnlyEclipseReports.Foreground = m_brushLightText;
				// Enabled only while the folder method is chosen; both the method handler and the
				// Data setter switch it.
				m_embedOnlyEclipseReports.IsEnabled = false;
				// The left margin of 104 equals the 100-wide label plus its 4-unit right margin,
				// which lines the check box up under the folder text box.
				m_embedOnlyEclipseReports.Margin = new Thickness(100 + 4, 5, 0, 0);
				m_embedOnlyEclipseReports.Checked += m_embedOnlyEclipseReports_Checked;
				m_embedOnlyEclipseReports.Unchecked += m_embedOnlyEclipseReports_Unchecked;

				m_specificFolderPanel.Children.Add(selectFolderLabel);
				m_specificFolderPanel.Children.Add(m_specificFolderPathTextBox);
				m_specificFolderPanel.Children.Add(selectFolderButton);

				StackPanel combinedPanel = new StackPanel();
				combinedPanel.Orientation = Orientation.Vertical;
				combinedPanel.Children.Add(m_specificFolderPanel);
				combinedPanel.Children.Add(m_embedOnlyEclipseReports);
				#endregion

				#region CombinedPanel
				return new StackPanel()
				{
					Background = new SolidColorBrush(Colors.Transparent),
					Children = { m_runtimeMethodRadioButton, m_specificFileMethodRadioButton, m_specificFilePanel, m_specificFolderMethodRadioButton, combinedPanel }
				};
				#endregion
			}

			/// <summary>
			/// Checked and Unchecked together keep EmbedOnlyEclipsePdfReports in step with the box.
			/// </summary>
			private void m_embedOnlyEclipseReports_Unchecked(object sender, RoutedEventArgs e)
			{
				m_data.EmbedOnlyEclipsePdfReports = false;
			}

			private void m_embedOnlyEclipseReports_Checked(object sender, RoutedEventArgs e)
			{
				m_data.EmbedOnlyEclipsePdfReports = true;
			}


			/// <summary>
			/// Writes the chosen folder into the text box only; m_data.AllPdfsFromDirPath picks it
			/// up the next time Data is read.
			/// </summary>
			private void selectFolder_Click(object sender, RoutedEventArgs e)
			{
				bool? userClickedOpen;
				string folderPath = FolderBrowserDialog(out userClickedOpen);

				if ((userClickedOpen != null) && (userClickedOpen == true))
				{
					m_specificFolderPathTextBox.Text = folderPath;
				}
			}

			/// <summary>
			/// Writes the chosen file into the text box only; m_data.SpecificFilePath picks it up
			/// the next time Data is read.
			/// </summary>
			private void SelectFileButton_Click(object sender, RoutedEventArgs e)
			{
				OpenFileDialog openFileDialog;
				bool? userClickedOpen;

				ShowOpenDialog(out openFileDialog, out userClickedOpen);

				if ((userClickedOpen != null) && (userClickedOpen == true))
				{
					m_specificFilePathTextBox.Text = openFileDialog.FileName;
				}
			}

			/// <summary>
			/// The using block disposes the Windows Forms dialog. The out flag is true only for an
			/// OK result, and SelectedPath is returned either way.
			/// </summary>
			private string FolderBrowserDialog(out bool? userClickedOpen)
			{
				using (var folderBrowserDialog = new System.Windows.Forms.FolderBrowserDialog())
				{
					folderBrowserDialog.Description = @"Select Location for your script project." + "\n" + "The source files files are stored to a 'Projects' subfolder and" + "\n" + "the runnable script in a 'Plugins' subfolder.";
					userClickedOpen = (folderBrowserDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK);
					return folderBrowserDialog.SelectedPath;
				}
			}

			private void ShowOpenDialog(out OpenFileDialog openFileDialog, out bool? userClickedOpen)
			{
				openFileDialog = new OpenFileDialog();
				openFileDialog.Filter = "PDF|*.pdf";
				openFileDialog.Title = "Select a PDF file to be embedded to the report document.";

				userClickedOpen = openFileDialog.ShowDialog();
			}

			/// <summary>
			/// Each branch sets both panels and the check box explicitly, so the enabled state
			/// follows only the most recently checked button. The runtime button falls into the
			/// final else branch.
			/// </summary>
			private void EmbedDocumentMethodRadiobutton_Checked(object sender, RoutedEventArgs e)
			{
				if (sender == m_specificFileMethodRadioButton)
				{
					m_specificFilePanel.IsEnabled = true;
					m_specificFolderPanel.IsEnabled = false;
					m_embedOnlyEclipseReports.IsEnabled = false;
					m_data.EmbedMethod = EmbedPdfDetails.EmbedMethods.SpecificFile;
				}
				else if (sender == m_specificFolderMethodRadioButton)
				{
					m_specificFolderPanel.IsEnabled = true;
					m_specificFilePanel.IsEnabled = false;
					m_data.EmbedMethod = EmbedPdfDetails.EmbedMethods.AllDocsFromDir;
					m_embedOnlyEclipseReports.IsEnabled = true;
				}
				else
				{
					m_specificFilePanel.IsEnabled = false;
					m_specificFolderPanel.IsEnabled = false;
					m_embedOnlyEclipseReports.IsEnabled = false;
					m_data.EmbedMethod = EmbedPdfDetails.EmbedMethods.DetermineRuntime;
				}
			}

			#region IDesignTimeDetails implementation
			public Type[] IncomingType { get; set; }

			public Type DataType
			{
				get { return typeof(EmbedPdfDetails); }
			}

			public CYNOTEC.TPS.Common.Model.Types.DoseValue.DoseUnit EclipseDoseUnit { get; set; }

			public UserControl View { get; set; }

			/// <summary>
			/// Both get and set go through m_data, so a caller holding the returned object sees
			/// later edits made through the view.
			/// </summary>
			public object Data
			{
				get
				{
					// The text boxes are the source of truth for the paths, so they overwrite
					// m_data on every read.
					m_data.AllPdfsFromDirPath = m_specificFolderPathTextBox.Text;
					m_data.SpecificFilePath = m_specificFilePathTextBox.Text;

					return m_data;
				}
				set
				{
					// The hard cast throws InvalidCastException for any other type. A null value
					// passes the cast and then fails on the next line with NullReferenceException.
					EmbedPdfDetails details = (EmbedPdfDetails)value;

					#region Post-Handling
					// m_data is set before IsChecked, so the Checked handler raised by IsChecked
					// writes back the same value.
					m_data.EmbeddedPdfPostHandling = details.EmbeddedPdfPostHandling;

					if (m_data.EmbeddedPdfPostHandling == EmbedPdfDetails.EmbeddedPdfPostHandlings.DoNothing)
					{
						m_doNothingPostHandlingRadioButton.IsChecked = true;
					}
					else if (m_data.EmbeddedPdfPostHandling == EmbedPdfDetails.EmbeddedPdfPostHandlings.Delete)
					{
						m_deletePostHandlingRadioButton.IsChecked = true;
					}
					#endregion

					#region Data Recovery
					// The paths are written to m_data and to the text boxes together; otherwise
					// the getter would overwrite m_data from the old text.
					m_data.AllPdfsFromDirPath = details.AllPdfsFromDirPath;
					m_specificFolderPathTextBox.Text = m_data.AllPdfsFromDirPath;
					m_data.SpecificFilePath = details.SpecificFilePath;
					m_specificFilePathTextBox.Text = m_data.SpecificFilePath;

					// Checking a method radio button raises
					// EmbedDocumentMethodRadiobutton_Checked, which enables the matching panel. If
					// that button is already checked, no event fires.
					m_data.EmbedMethod = details.EmbedMethod;

					if (m_data.EmbedMethod == EmbedPdfDetails.EmbedMethods.DetermineRuntime)
					{
						m_runtimeMethodRadioButton.IsChecked = true;
					}
					else if (m_data.EmbedMethod == EmbedPdfDetails.EmbedMethods.SpecificFile)
					{
						m_specificFileMethodRadioButton.IsChecked = true;
					}
					else if (m_data.EmbedMethod == EmbedPdfDetails.EmbedMethods.AllDocsFromDir)
					{
						m_specificFolderMethodRadioButton.IsChecked = true;
						// Enables the check box even when the folder button was already checked,
						// in which case setting IsChecked raises no Checked event.
						m_embedOnlyEclipseReports.IsEnabled = true;
					}

					// Only a true value is applied; setting IsChecked raises the Checked handler,
					// which stores true in m_data.
					if (details.EmbedOnlyEclipsePdfReports)
					{
						m_embedOnlyEclipseReports.IsChecked = true;
					}
					#endregion
				}
			}

			/// <summary>
			/// Always reports valid; no path is checked at design time.
			/// </summary>
			public bool IsContentValid
			{
				get
				{
					return true;
				}
			}

			/// <summary>
			/// Edits are already applied to m_data as they happen, so these two methods do nothing.
			/// </summary>
			public void SaveChanges()
			{
			}

			public void DiscardChanges()
			{
			}
			#endregion
		}
		#endregion

		#region EmbedPdfDetails class

		/// <summary>
		/// Serialized with XmlSerializer under the root element DetailsData, with enums written by
		/// name. Renaming a public property or enum member therefore changes the XML that is
		/// produced and read back.
		/// </summary>
		[Serializable]
		[XmlRoot("DetailsData")]
		public class EmbedPdfDetails
		{
			public bool EmbedOnlyEclipsePdfReports { get; set; }

			public enum EmbedMethods
			{
				DetermineRuntime,
				SpecificFile,
				AllDocsFromDir
			};

			public EmbedMethods EmbedMethod { get; set; }
			public string SpecificFilePath { get; set; }
			public string AllPdfsFromDirPath { get; set; }

			public enum EmbeddedPdfPostHandlings
			{
				DoNothing,
				Delete
			};

			public EmbeddedPdfPostHandlings EmbeddedPdfPostHandling { get; set; }
		}
		#endregion
	}
}
