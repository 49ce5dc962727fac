/*
 * Exposes the drive's enable and movement flags, read live from the shared status model. A change
 * of either the status word or the movement status re-raises both properties, because the handler
 * cannot tell which flag a given notification affects.
 */
using System.ComponentModel;
using item.FenriVo.Models;
using TriniDat.AFW.Shared;

namespace item.FenriVo.Wpf.ViewModels.StatusItems
{
    /// <summary>
    /// The drive's operating state for the status bar: enabled (status word bit 12) and moving
    /// (MovementStatus 1).
    /// </summary>
    public class OperationStatus : WpfModel
    {
        private readonly StatusModel _model;

        public OperationStatus(StatusModel model)
        {
            _model = model;
            _model.StatusWord.PropertyChanged += OnModelChanged;
            _model.MovementStatus.PropertyChanged += OnModelChanged;
        }

        public bool IsEnabled => _model.StatusWord.Values[12];

        public bool IsMoving => _model.MovementStatus.Value == 1;

        private void OnModelChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged(() => IsEnabled);
            OnPropertyChanged(() => IsMoving);
        }
    }
}
