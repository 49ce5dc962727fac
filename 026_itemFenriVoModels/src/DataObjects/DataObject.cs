using System.ComponentModel;

namespace item.FenriVo.Models.DataObjects
{
    /// <summary>
    /// A value the tool shows and edits; HasChanged marks a user edit that is still to be written to
    /// the controller, while edits made during a refresh from the controller (IsRefreshing) are not.
    /// </summary>
    public abstract class DataObject : INotifyPropertyChanged
    {
        private bool _hasChanged;

        public event PropertyChangedEventHandler PropertyChanged;

        public bool HasChanged
        {
            get { return _hasChanged; }
            set
            {
                if (_hasChanged != value)
                {
                    _hasChanged = value;
                    OnPropertyChanged(nameof(HasChanged));
                }
            }
        }

        public bool IsRefreshing { get; set; }

        protected void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        protected void SetValue<T>(ref T field, T value, string propertyName)
        {
            if (Equals(field, value))
                return;
            field = value;
            if (!IsRefreshing)
                HasChanged = true;
            OnPropertyChanged(propertyName);
        }
    }
}
