/*
 * Adds screenshot placeholders to a report and later captures their images from the current
 * process's window. Each run of EmbedScreenshotToReport appends a ReportImage section that points
 * to a PNG path not yet written, queues that path for deletion, and records a ScreenshotParameters
 * entry in ReportData.EndActionData. The first run also registers ShowTakeScreenshotWindow as the
 * end action. That window walks the queued entries in order: each capture grabs the screen area of
 * the cached MDIClient child window, saves it to a temporary PNG and moves it to the front entry's
 * destination, and Done or Next drops that entry. The window handle is looked up once and kept in
 * a static field shared by all instances.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
	/// <summary>
	/// Pairs a report image path with the caption shown while that image is being captured.
	/// </summary>
	internal class ScreenshotParameters
	{
		public ScreenshotParameters(string destinationFilename, string caption)
		{
			DestinationFilename = destinationFilename;
			Caption = caption;
		}

		public string DestinationFilename { get; private set; }
		public string Caption { get; private set; }
	}

	public class EmbedScreenshot : VisualScriptElement
	{
		// Constants
		private const string ChildWindowClassName = "MDIClient";

		// Member variables
		private string m_screenshotCaption;
		/// <summary>
		/// Static, so the handle found by the first run is reused by every instance. It stays zero
		/// if no MDIClient child was found, and in that case the next run retries the lookup.
		/// </summary>
		private static IntPtr sm_structureViewImageHandle;

		// These properties are set only during the "end action".
		private Window m_window;
		private List<ScreenshotParameters> m_screenshotParameters;
		private TakeScreenshotWindow m_view;

		private static readonly KeyValuePair<String, String> sm_detailsText = new KeyValuePair<string, string>("Image Caption", "");

		// Constructors
		public EmbedScreenshot()
		{
			CategorizationTag = "Reporting";
		}

		public EmbedScreenshot(IVisualScriptElementRuntimeHost host)
		{
		}

		#region Execute Method
		[ActionPackExecuteMethod]
		public ReportData EmbedScreenshotToReport(ReportData data)
		{
			if (data == null)
				throw (new ArgumentNullException("data"));

			if (sm_structureViewImageHandle == IntPtr.Zero)
			{
				Process currentProcess = Process.GetCurrentProcess();

				// At most 100 children of the main window are scanned, and only direct children.
				List<IntPtr> childWindowHandles = GetAllChildrenWindowHandles(currentProcess.MainWindowHandle, 100);
				sm_structureViewImageHandle = GetWindowHandleOfStructureImages(childWindowHandles);
			}

			// All screenshot elements in one report share the list: the first creates it and
			// registers the end action, and later ones append to it.
			if (data.EndAction == null)
			{
				data.EndAction = ShowTakeScreenshotWindow;
				data.EndActionData = new List<ScreenshotParameters>();
			}
			var params_ = data.EndActionData as List<ScreenshotParameters>;
			var reportImage = new ReportImage();
			reportImage.Caption = m_screenshotCaption;
			// The entry count keeps names distinct within a report; for example, the third
			// screenshot gets a random name ending in _2.png inside data.Path.
			reportImage.PngFilepath = Path.Combine(data.Path, Path.GetRandomFileName() + "_" + params_.Count + ".png");

			// A very large image will cause trouble in OpenXML and PDF images,
			// since the current code does not handle image fitting.
			reportImage.Width = 800;
			data.FilesToDelete.Add(reportImage.PngFilepath);
			// The PNG is written only later by the capture window, so when this method returns the
			// section refers to a file that does not exist yet.
			params_.Add(new ScreenshotParameters(reportImage.PngFilepath, m_screenshotCaption));

			var section = new ReportSection();
			section.Items.Add(reportImage);
			data.ReportDocument.Sections.Add(section);

			return data;
		}

		/// <summary>
		/// Only ArgumentException is caught, which covers the missing-handle case; the error is
		/// traced and OnScreenshotCapture still switches the view to Re-Capture.
		/// </summary>
		public void TakeScreenshot()
		{
			try
			{
				string tempPngPath = CaptureScreenshotFromEclipse();

				CopyScreenshotToReportLocation(tempPngPath);
			}
			catch (ArgumentException ex)
			{
				Trace.Write("\nError in ReportEmbedScreenshot: " + ex.Message);
			}
		}

		public string CaptureScreenshotFromEclipse()
		{
			string tempPngPath;
			if (sm_structureViewImageHandle != IntPtr.Zero)
			{
				var rect = default(NativeMethods.User32.Rect);
				NativeMethods.User32.GetWindowRect(sm_structureViewImageHandle, ref rect);
				// Sizes are clamped to at least 16 pixels; for example, a 10x500 rectangle
				// captures 16x500.
				int width = Math.Max(rect.right - rect.left, 16);
				int height = Math.Max(rect.bottom - rect.top, 16);

				using (var screenCapture = new Bitmap(width, height, PixelFormat.Format32bppArgb))
				{
					using (var g = Graphics.FromImage(screenCapture))
					{
						// CopyFromScreen copies whatever is visible at those screen coordinates,
						// so any overlapping windows appear in the image.
						g.CopyFromScreen(rect.left, rect.top, 0, 0, new System.Drawing.Size(width, height), CopyPixelOperation.SourceCopy);
					}

					// Save to a temporary PNG file
					tempPngPath = Path.GetTempFileName();
					screenCapture.Save(tempPngPath, ImageFormat.Png);
				}
			}
			else
			{
				throw (new ArgumentException("Cannot find the right window handle in Eclipse to take the screenshot."));
			}

			return tempPngPath;
		}

		/// <summary>
		/// Runs as the end action with a window supplied by the host. endActionData is the list
		/// built by EmbedScreenshotToReport.
		/// </summary>
		internal void ShowTakeScreenshotWindow(Window wnd, object endActionData)
		{
			m_window = wnd;
			m_view = new TakeScreenshotWindow(OnScreenshotCapture, OnScreenshotDone);
			m_window.Content = m_view;

			PositionScreenshotWindow();

			// Must be set before UpdateCaptionForNextScreenshot reads its first entry; an empty
			// list would throw there.
			m_screenshotParameters = endActionData as List<ScreenshotParameters>;

			UpdateCaptionForNextScreenshot();
		}

		private void PositionScreenshotWindow()
		{
			// Returns early when the view has no explicit width (NaN) or its width is near zero.
			if (double.IsNaN(m_view.Width) || Math.Abs(m_view.Width) < 0.1)
				return;

			// Position the window near the top left corner of the screen
			NativeMethods.User32.Rect rect = default(NativeMethods.User32.Rect);
			// The window moves to 32,32 only when the handle is known and GetWindowRect succeeds.
			if (sm_structureViewImageHandle != IntPtr.Zero &&
				NativeMethods.User32.GetWindowRect(sm_structureViewImageHandle, ref rect))
			{
				m_window.Left = 32;
				m_window.Top = 32;
			}
		}

		private void OnScreenshotCapture()
		{
			TakeScreenshot();
			m_view.IsDoneButtonEnabled = true;
			m_view.CaptureButtonText = "Re-Capture";
		}

		/// <summary>
		/// RemoveAt(0) drops the entry whose capture just finished, so the head of the list is
		/// always the current screenshot.
		/// </summary>
		private void OnScreenshotDone()
		{
			// Only move to the next caption if there's more screenshots to come
			m_screenshotParameters.RemoveAt(0);

			if (!m_screenshotParameters.Any())
			{
				m_window.Close();
				return;
			}

			UpdateCaptionForNextScreenshot();
		}

		private void UpdateCaptionForNextScreenshot()
		{
			m_view.Caption = m_screenshotParameters.First().Caption;
			// Done stays disabled until a capture has run for this entry.
			m_view.IsDoneButtonEnabled = false;
			m_view.CaptureButtonText = "Capture";
			// Shows Done when the current entry is the last one; for example, with 3 entries left
			// it shows Next.
			m_view.DoneButtonText = m_screenshotParameters.Count == 1 ? "Done" : "Next";
		}

		/// <summary>
		/// Moves rather than copies, so the temporary file is gone afterwards. On Re-Capture the
		/// destination already exists and is deleted first, because File.Move does not overwrite.
		/// </summary>
		private void CopyScreenshotToReportLocation(string pngPath)
		{
			if (pngPath == null)
				throw (new ArgumentNullException("pngPath"));

			if (!File.Exists(pngPath))
				return;

			// Move to a permanent PNG filename
			string permPngPath = m_screenshotParameters.First().DestinationFilename;

			if (!Directory.Exists(Path.GetDirectoryName(permPngPath)))
				Directory.CreateDirectory(Path.GetDirectoryName(permPngPath));

			if (File.Exists(permPngPath))
				File.Delete(permPngPath);

			File.Move(pngPath, permPngPath);
		}

		/// <summary>
		/// Returns the first child whose window class equals MDIClient, ignoring case, or
		/// IntPtr.Zero if none matches.
		/// </summary>
		private static IntPtr GetWindowHandleOfStructureImages(List<IntPtr> childWindows)
		{
			foreach (IntPtr hwnd in childWindows)
			{
				var className = new System.Text.StringBuilder(256);
				// GetClassName returns 0 on failure, and such windows are skipped.
				int result = NativeMethods.GetClassName(hwnd, className, className.Capacity);
				if (result != 0 && String.Compare(className.ToString(), ChildWindowClassName, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
				{
					return hwnd;
				}
			}

			return IntPtr.Zero;
		}

		/// <summary>
		/// Walks the sibling chain by passing each result back as hwndChildAfter, stopping when
		/// FindWindowEx returns zero or when maxCount handles have been collected.
		/// </summary>
		private static List<IntPtr> GetAllChildrenWindowHandles(IntPtr hParent, int maxCount)
		{
			var result = new List<IntPtr>();
			IntPtr prevChild = IntPtr.Zero;
			for (int ct = 0; ct < maxCount; ct++)
			{
				IntPtr hChild = NativeMethods.FindWindowEx(hParent, prevChild, null, null);
				if (hChild == IntPtr.Zero)
					break;

				result.Add(hChild);
				prevChild = hChild;
			}
			return result;
		}
		#endregion

		public override string DisplayName => "Embed Screenshot";

		public override bool RequiresDetailedView => true;

		public override void SetDetailsText(string text)
		{
			m_screenshotCaption = text;
		}

		public override KeyValuePair<string, string> DetailsText => sm_detailsText;
	}
}
