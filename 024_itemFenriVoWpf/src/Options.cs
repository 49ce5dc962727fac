using TriniDat.AFW.Shared;

namespace item.FenriVo.Wpf
{
    /// <summary>
    /// The tool's modes: expert mode shows the expert pages, god mode makes every page available
    /// and skips validation.
    /// </summary>
    public class Options : WpfModel
    {
        private bool _isExpertModeActive;
        private bool _isGodModeActive;

        public bool IsExpertModeActive
        {
            get { return _isExpertModeActive; }
            set
            {
                _isExpertModeActive = value;
                OnPropertyChanged(() => IsExpertModeActive);
            }
        }

        public bool IsGodModeActive
        {
            get { return _isGodModeActive; }
            set
            {
                _isGodModeActive = value;
                OnPropertyChanged(() => IsGodModeActive);
            }
        }
    }
}
