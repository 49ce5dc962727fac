using System.ComponentModel;
using item.FenriVo.Translation;
using Ninject;
using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels
{
  /// <summary>
  /// An area of the tool (page, group or sidebar item) with a title; option changes reach it
  /// through OnOptionChanged.
  /// </summary>
  public abstract class FunctionalArea : ViewModel<object>
  {
    private bool _isActive;
    private TranslatedString _title;
    private Options _options;

    public FunctionalArea(object model) : base(model) { }

    public TranslatedString Title
    {
      get => _title;
      protected set
      {
        _title = value;
        OnPropertyChanged(() => Title);
      }
    }

    public bool IsActive
    {
      get => _isActive;
      set
      {
        if (_isActive != value)
        {
          _isActive = value;
          OnPropertyChanged(() => IsActive);
        }
      }
    }

    [Inject]
    public Options Options
    {
      get => _options;
      set
      {
        if (_options != null)
        {
          _options.PropertyChanged -= OptionsPropertyChanged;
        }
        _options = value;
        if (_options != null)
        {
          _options.PropertyChanged += OptionsPropertyChanged;
        }
      }
    }

    protected virtual void OnOptionChanged(PropertyName property) { }

    private void OptionsPropertyChanged(object sender, PropertyChangedEventArgs e)
    {
      OnOptionChanged(new PropertyName(e.PropertyName));
    }
  }
}
