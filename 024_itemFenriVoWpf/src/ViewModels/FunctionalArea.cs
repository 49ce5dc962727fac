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
    private bool _isEnabled = true;
    private bool _isLocked;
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

    /// <summary>
    /// A disabled area cannot be shown.
    /// </summary>
    public bool IsEnabled
    {
      get => _isEnabled;
      set
      {
        _isEnabled = value;
        OnPropertyChanged(() => IsEnabled);
      }
    }

    /// <summary>
    /// A locked area is shown only once the user unlocks it.
    /// </summary>
    public bool IsLocked
    {
      get => _isLocked;
      set
      {
        _isLocked = value;
        OnPropertyChanged(() => IsLocked);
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
