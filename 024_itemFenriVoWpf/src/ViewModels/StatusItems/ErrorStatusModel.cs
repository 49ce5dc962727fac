using System.ComponentModel;
using item.FenriVo.Models;
using item.FenriVo.Services;
using TriniDat.AFW.Shared;

namespace item.FenriVo.Wpf.ViewModels.StatusItems
{
    /// <summary>
    /// The error state for the status bar: the drive reports an error through status word bit 3.
    /// </summary>
    public class ErrorStatusModel : WpfModel
    {
        private readonly StatusModel _model;

        public ErrorStatusModel(StatusModel model, IServiceInterface service)
        {
            _model = model;
            _model.StatusWord.PropertyChanged += OnStatusWordChanged;
        }

        public bool HasError => _model.StatusWord.Values[3];

        private void OnStatusWordChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged(() => HasError);
        }
    }
}
