/*
 * A WPF user control that passes its capture and done button clicks to callbacks given at
 * construction. It exposes the caption, the button texts and whether the done button is enabled as
 * properties, so the host decides what each click does.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    public delegate void OnCaptureClick();
    public delegate void OnDoneClick();

    public partial class TakeScreenshotWindow : UserControl
    {
        OnCaptureClick m_captureClickCallback;
        OnDoneClick m_doneClickCallback;

        /// <summary>
        /// Each callback is kept as given and called directly by its click handler, so it must be
        /// non-null before its button is clicked.
        /// </summary>
        public TakeScreenshotWindow(OnCaptureClick captureClickCallback, OnDoneClick doneClickCalback)
        {
            m_captureClickCallback = captureClickCallback;
            m_doneClickCallback = doneClickCalback;

            InitializeComponent();
        }

        private void OnCaptureButton_Click(object sender, RoutedEventArgs e)
        {
            m_captureClickCallback();
        }

        private void OnDoneButton_Click(object sender, RoutedEventArgs e)
        {
            m_doneClickCallback();
        }

        public string Caption
        {
            // The as cast yields null when the label holds content that is not a string.
            get { return m_caption.Content as String; }
            set { m_caption.Content = value; }
        }

        public bool IsDoneButtonEnabled
        {
            get { return m_doneButton.IsEnabled; }
            set { m_doneButton.IsEnabled = value; }
        }

        public string CaptureButtonText
        {
            get { return m_captureButton.Content as String; }
            set { m_captureButton.Content = value; }
        }

        public string DoneButtonText
        {
            get { return m_doneButton.Content as String; }
            set { m_doneButton.Content = value; }
        }
    }
}
