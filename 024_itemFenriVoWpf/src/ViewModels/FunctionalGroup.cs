/*
 * Holds the pages of one area and passes the group's active state to its selected page. Any page
 * added to Pages gets this group as its Group and is handed to OnPageAdded. A new selection
 * switches off the old page before the new one takes the group's state, and a later change of the
 * group's IsActive is pushed to whichever page is selected.
 */
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using item.FenriVo.Translation;
using TriniDat.AFW.Shared;

namespace item.FenriVo.Wpf.ViewModels
{
  /// <summary>
  /// An area made of pages; the selected page is active while the group is.
  /// </summary>
  public class FunctionalGroup : FunctionalArea
  {
    private FunctionalPage _selectedPage;

    public ObservableCollection<FunctionalPage> Pages { get; } = new ObservableCollection<FunctionalPage>();

    public FunctionalPage SelectedPage
    {
      get => _selectedPage;
      set
      {
        // The old page is switched off first, so it does not stay active after it loses the
        // selection.
        if (_selectedPage != null)
        {
          _selectedPage.IsActive = false;
        }
        _selectedPage = value;
        if (_selectedPage != null)
        {
          _selectedPage.IsActive = IsActive;
        }
        OnPropertyChanged(() => SelectedPage);
      }
    }

    public FunctionalGroup(object model) : base(model)
    {
      Pages.CollectionChanged += PagesChanged;
    }

    /// <summary>
    /// The pages pass through PagesChanged as they are added. The first page is selected, or none
    /// if the list is empty.
    /// </summary>
    public FunctionalGroup(TranslatedString title, params FunctionalPage[] pages) : this((object)null)
    {
      Title = title;
      foreach (var page in pages)
      {
        Pages.Add(page);
      }
      SelectedPage = Pages.Count > 0 ? Pages[0] : null;
    }

    protected virtual void OnPageAdded(FunctionalPage page) { }

    protected override void OnPropertyChanged(PropertyName property)
    {
      base.OnPropertyChanged(property);
      if (property.Equals(() => IsActive) && SelectedPage != null)
      {
        SelectedPage.IsActive = IsActive;
      }
    }

    private void PagesChanged(object sender, NotifyCollectionChangedEventArgs e)
    {
      // Removals and resets carry no new items, so only additions get an owner.
      if (e.NewItems == null)
      {
        return;
      }
      foreach (FunctionalPage page in e.NewItems)
      {
        page.Group = this;
        OnPageAdded(page);
      }
    }
  }
}
