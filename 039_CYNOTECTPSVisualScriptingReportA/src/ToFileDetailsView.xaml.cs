using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Controls;
using System.Windows.Media;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    public partial class ToFileDetailsView : INotifyPropertyChanged
    {
        private string m_folderPath = "";
        private string m_fileNamePrefix = "";


        public ToFileDetailsView()
        {
            InitializeComponent();
            m_invalidFileNameCharacters = Path.GetInvalidFileNameChars();
            SetAllInvalidFolderNameCharacters();
        }

        private void SetAllInvalidFolderNameCharacters()
        {
            char[] invalidPathCharacters = Path.GetInvalidPathChars();
            char[] additionalCharacters = { '*', '/', '?' };

            m_invalidFolderNameCharacters = new char[invalidPathCharacters.Length + additionalCharacters.Length];
            Array.Copy(invalidPathCharacters, m_invalidFolderNameCharacters, invalidPathCharacters.Length);
            Array.Copy(additionalCharacters, 0, m_invalidFolderNameCharacters, invalidPathCharacters.Length, additionalCharacters.Length);
        }

        private void BrowseFolderButtonClick(object sender, System.Windows.RoutedEventArgs e)
        {
            var selectedPath = GetDestinationDir();
            if (selectedPath != "")
                FolderPath = selectedPath;
        }

        private static string sm_previousFolder;

        private static string GetDestinationDir()
        {
            if (sm_previousFolder == null)
                sm_previousFolder =  System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);

            using (var fbd = new System.Windows.Forms.FolderBrowserDialog())
            {
                fbd.SelectedPath = sm_previousFolder;
                var result = fbd.ShowDialog();
                if (result != System.Windows.Forms.DialogResult.OK)
                {
                    return string.Empty;
                }
#if DEBUG
                Debug.Assert(fbd.SelectedPath != null, "fbd.SelectedPath != null");
#endif
                sm_previousFolder = fbd.SelectedPath;
                return fbd.SelectedPath;
            }
        }

        public string FolderPath
        {
            get { return m_folderPath; }
            set
            {
                m_folderPath = value;
                OnPropertyChanged();
                
            }
        }

        public string FileNamePrefix
        {
            get { return m_fileNamePrefix; }
            set
            {
                m_fileNamePrefix = value;
                OnPropertyChanged();
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
        }
 
        private readonly char[] m_invalidFileNameCharacters;
        private char[] m_invalidFolderNameCharacters;

        private bool IsFileNameValid(string filename)
        {
            return m_invalidFileNameCharacters.All(a => !filename.Contains(a));
        }
 
        private bool IsFolderPathValid(string path)
        {
            return m_invalidFolderNameCharacters.All(a => !path.Contains(a));
        }

        private void Prefix_OnTextChanged(object sender, TextChangedEventArgs e)
        {
            var tb = sender as TextBox;

            if (tb == null)
                return;

            tb.Background = IsFileNameValid(tb.Text) ? Brushes.White : Brushes.Red;

        }

        private void FolderPathTextBox_OnTextChanged(object sender, TextChangedEventArgs e)
        {
            var tb = sender as TextBox;

            if (tb == null)
                return;

            var isValid = IsFolderPathValid(tb.Text);

            tb.Background = isValid ? Brushes.White : Brushes.Red;
        }
    }
}
