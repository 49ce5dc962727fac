/*
 * Base for one wizard step that holds its validation state, whether its tab can be selected or
 * shown, and a Finished event. Derived pages override ValidateData, ApplyData and Reset, and call
 * OnFinished to tell the owning group.
 */
using System;
using System.Windows.Controls;
using System.Linq.Expressions;

using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels
{
  public abstract class WizardPage : FunctionalPage
  {
    private bool _isValidated;
    private bool _isSelectable;
    private bool _isVisibleTabItem;

    public event EventHandler Finished;

    public bool IsValidated
    {
      get => _isValidated;
      set
      {
        _isValidated = value;
        OnPropertyChanged(() => IsValidated);
      }
    }

    public bool IsLastItem { get; set; }

    public virtual bool IsSelectable
    {
      get => _isSelectable;
      set
      {
        _isSelectable = value;
        OnPropertyChanged(() => IsSelectable);
      }
    }

    public virtual bool IsVisibleTabItem
    {
      get => _isVisibleTabItem;
      set
      {
        _isVisibleTabItem = value;
        OnPropertyChanged(() => IsVisibleTabItem);
      }
    }

    public WizardPage(object model) : base(model)
    {
      // Tabs start visible, while a new page starts unselectable and unvalidated.
      IsVisibleTabItem = true;
    }
    public virtual void ValidateData() { }

    public virtual void ApplyData() { }

    public virtual void Reset()
    {
      // This only clears validation. The group works out selectability from it after resetting all
      // pages.
      IsValidated = false;
    }

    protected virtual void OnFinished()
    {
      Finished?.Invoke(this, EventArgs.Empty);
    }
  }
}
