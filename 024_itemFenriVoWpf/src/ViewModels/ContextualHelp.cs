using System.Windows.Documents;
using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf.Windows;

namespace item.FenriVo.Wpf.ViewModels
{
    /// <summary>
    /// The offline help window's content: the help document of the selected page, and where the
    /// window stood when last shown.
    /// </summary>
    public class ContextualHelp : WpfModel
    {
        private FlowDocument _helpDocument;

        public FlowDocument HelpDocument
        {
            get { return _helpDocument; }
            private set
            {
                _helpDocument = value;
                OnPropertyChanged(() => HelpDocument);
            }
        }

        public WindowPosition WindowPosition { get; set; }

        public void SetHelpDocument(FlowDocument helpDocument)
        {
            HelpDocument = helpDocument;
        }
    }
}
