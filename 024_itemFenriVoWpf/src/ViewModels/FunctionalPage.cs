/*
 * Base for pages in a functional group that decides whether each page is shown, based on its
 * availability, its visibility mode and the global option flags. Changes to IsAvailable,
 * VisibilityMode or the relevant options all lead to RefreshVisibility, which writes IsVisible. It
 * also turns IsActive changes into OnActivated or OnDeactivated calls for derived pages.
 */
using System;
using System.Linq.Expressions;

using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels
{
  public abstract class FunctionalPage : FunctionalArea
  {
    private string _helpSearchKey;
    private string _helpResource;
    private bool _isAvailable = true;
    private bool _isVisible = true;
    private VisibilityMode _visibilityMode;

    internal FunctionalGroup Group { get; set; }

    internal string HelpSearchKey
    {
      get => _helpSearchKey;
      set
      {
        _helpSearchKey = value;
        OnPropertyChanged(() => HelpSearchKey);
      }
    }

    internal string HelpResource
    {
      get => _helpResource; 
      set
      {
        _helpResource = value;
        OnPropertyChanged(() => HelpResource);
      }
    }

    public bool IsAvailable
    {
      // God mode makes a page available whatever the stored flag says. With null Options, only the
      // stored flag counts.
      get => _isAvailable || Options?.IsGodModeActive == true;
      protected set
      { 
        // Compares the old value with the new one and notifies only on a real change.
        if (_isAvailable != (_isAvailable = value))
        {
          OnPropertyChanged(() => IsAvailable);
        }
      }
    }

    public bool IsVisible
    {
      get => _isVisible;
      protected set
      {
        _isVisible = value;
        OnPropertyChanged(() => IsVisible);
      }
    }

    public bool HasHorizontalScrollBar { get; set; }

    public bool HasVerticalScrollBar { get; set; } = true;

    public VisibilityMode VisibilityMode
    {
      get => _visibilityMode;
      protected set
      {
        _visibilityMode = value;
        OnPropertyChanged(() => VisibilityMode);
      }
    }

    public FunctionalPage(object model) : base(model) { }

    protected virtual void OnActivated() { }

    protected virtual void OnDeactivated() { }

    protected override void OnPropertyChanged(PropertyName property)
    {
      base.OnPropertyChanged(property);

      if (property.Equals(() => IsAvailable) || property.Equals(() => VisibilityMode))
      {
        RefreshVisibility();
      }

      if (property.Equals(() => IsActive))
      {
        if (IsActive)
        {
          OnActivated();
        }
        else
        {
          OnDeactivated();
        }
      }
    }

    protected override void OnOptionChanged(PropertyName property)
    {
      base.OnOptionChanged(property);

      if (property.Equals(() => Options.IsGodModeActive))
      {
        // The getter already folds in god mode, so a notification is enough, and it reaches
        // RefreshVisibility through the override.
        OnPropertyChanged(() => IsAvailable);
      }
      else if (property.Equals(() => Options.IsExpertModeActive))
      {
        RefreshVisibility();
      }
    }

    private void RefreshVisibility()
    {
      IsVisible = IsAvailable;

      // In god mode, with null Options, or with DontCare, visibility equals availability.
      // Otherwise Expert pages show only in expert mode and Simple pages only outside it.
      if (Options?.IsGodModeActive == false && VisibilityMode != VisibilityMode.DontCare)
      {
        IsVisible &= (Options.IsExpertModeActive && VisibilityMode == VisibilityMode.Expert) ||
                     (!Options.IsExpertModeActive && VisibilityMode == VisibilityMode.Simple);
      }
    }
  }
}
