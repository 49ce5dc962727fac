/*
 * Turns a functional group into a wizard whose pages are walked in order through the next and
 * previous commands registered at construction. When SelectedPage changes, the page being left is
 * unhooked and, if it is validated, applies its data before the new page becomes CurrentPage.
 * Moving to the next page is allowed only when the current page validates, and that check also
 * decides which later pages can be selected.
 */
using System.Windows.Input;
using System.Linq;
using System;

using System.Linq.Expressions;

using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels
{
  public class WizardGroup : FunctionalGroup
  {
    protected WizardPage CurrentPage { get; private set; }
    private static readonly ICommand NextPageCommand = GetResource<ICommand>("NextWizardPageCommand");
    private static readonly ICommand PreviousPageCommand = GetResource<ICommand>("PreviousWizardPageCommand");

    public WizardGroup(object model) : base(model)
    {
      InitializeCommandBindings();
    }

    private void InitializeCommandBindings()
    {
      CommandHandler.Register(NextPageCommand, NextWizardPageCanExecute, NextWizardPage);
      CommandHandler.Register(PreviousPageCommand, PreviousWizardPageCanExecute, PreviousWizardPage);
    }

    protected WizardPage GetPreviousWizardPage()
    {
      var index = Pages.IndexOf(SelectedPage);
      // Clamped at the first page. An unselected page gives IndexOf -1, which also clamps to index
      // 0.
      return (WizardPage)Pages[Math.Max(0, --index)];
    }

    protected WizardPage GetNextWizardPage()
    {
      var index = Pages.IndexOf(SelectedPage);
      // Clamped at the last page, so on the last page this returns that same page.
      return (WizardPage)Pages[Math.Min(Pages.Count - 1, ++index)];
    }

    protected override void OnPropertyChanged(PropertyName property)
    {
      if (property.Equals(() => SelectedPage))
      {
        if (CurrentPage != null)
        {
          CurrentPage.Finished -= PageFinished;
        }
        // This runs before CurrentPage is replaced, so it acts on the page being left.
        if (CurrentPage?.IsValidated == true)
        {
          CurrentPage.ApplyData();
        }
        CurrentPage = SelectedPage as WizardPage;
        if (CurrentPage != null)
        {
          CurrentPage.Finished += PageFinished;
        }
      }

      base.OnPropertyChanged(property);
    }

    protected virtual void PageFinished(object sender, EventArgs e) { }

    private bool PreviousWizardPageCanExecute()
    {
      return (SelectedPage != Pages.First());
    }

    protected void PreviousWizardPage()
    {
      var prevPage = GetPreviousWizardPage();
      SelectedPage = prevPage;
    }

    protected virtual bool NextWizardPageCanExecute()
    {
      var nextPage = GetNextWizardPage();

      // Disable subsequent wizard pages if current one is not validated
      // Enable the next one if current one is validated
      CurrentPage.ValidateData();
      // A failed validation locks every page after the current one. A passing validation unlocks
      // only the next page.
      if (!CurrentPage.IsValidated)
      {
        var currentIndex = Pages.IndexOf(CurrentPage);
        var remainingPages = Pages.Skip(currentIndex + 1);
        foreach (WizardPage page in remainingPages)
        {
          page.IsSelectable = false;
        }
      }
      else
      {
        nextPage.IsSelectable = true;
      }

      // On the last page, nextPage is the current page, so the Last check is what blocks moving
      // forward.
      return nextPage != null && CurrentPage != Pages.Last() && CurrentPage.IsValidated;
    }

    protected void NextWizardPage()
    {
      SelectedPage = GetNextWizardPage();
    }

    protected virtual void Restart()
    {
      foreach (WizardPage page in Pages)
      {
        page.Reset();
      }
      var previousPage = (WizardPage)Pages.First();
      foreach (WizardPage page in Pages.Skip(1))
      {
        // After all pages are reset, each page can be selected only if the page before it is still
        // validated.
        page.IsSelectable = previousPage.IsValidated;

        previousPage = page;
      }
      SelectedPage = Pages.First();
    }
  }
}
