/*
 * Lets the user choose which inputs may unlock the controller, and stores that choice in the model
 * on save. There are two fixed option lists. The list shown and the default selection depend on
 * whether the product's controller series is "BL", and both are refreshed whenever product data
 * changes. The selection stays in the view model until SaveSettings copies it into
 * Model.UnlockSelector and finishes the page. If the model value later changes to something that
 * differs from the selection, IsValidated is cleared.
 */
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Models.InitialOperationNew;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using System.Collections.Generic;
using System.Windows.Input;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew
{
    public class ControllerEnableSettings : WizardPage
    {
        public new Models.InitialOperationNew.ControllerEnableSettings Model => (Models.InitialOperationNew.ControllerEnableSettings)base.Model;

        /// <summary>
        /// Points at either ListBLSeries or ListCSeries itself, not at a copy; SwitchDropdownList
        /// raises the change notification.
        /// </summary>
        public IEnumerable<ComboBoxEntry<uint>> UnlockSelector { get; private set; }

        private uint _UnlockSelection;
        public uint UnlockSelection
        {
            get { return _UnlockSelection; }
            set
            {
                // There is no equality check, so every assignment raises PropertyChanged.
                _UnlockSelection = value;
                OnPropertyChanged(() => UnlockSelection);
            }
        }

        public ICommand SaveCommand { get; } = new RoutedCommand();

        private readonly IServiceInterface _service;

        private List<ComboBoxEntryUint> ListCSeries;
        private List<ComboBoxEntryUint> ListBLSeries;

        public ControllerEnableSettings(IServiceInterface service) : base(service.GetControllerEnableSettings())
        {
            _service = service;
            Title = new TranslatedString("Title_Settings");
            HelpSearchKey = "Help_RegulatorUnlockSetup";

            // The lists must exist before SwitchDropdownList picks one of them below.
            CreateDropdownLists();
            CommandHandler.Register(SaveCommand, SaveSettings);

            Model.UnlockSelector.PropertyChanged += UnlockSelector_PropertyChanged;
            Model.ProductData.PropertyChanged += ProductData_PropertyChanged;

            SwitchDropdownList();
            // The default is set after the list is chosen so that it belongs to the entries shown.
            SetDefaultValue();
        }

        private void SetDefaultValue()
        {
            // Example: series "BL" gives 17, the Text_OnlyPC entry, which exists only in the BL
            // list. A null controller or any other series gives 1, the Text_Din5AndPC entry, which
            // is present in both lists.
            if (Model.ProductData.Controller != null && Model.ProductData.Controller.Series == "BL")
            {
                // Writes the backing field directly, so no PropertyChanged is raised from here.
                _UnlockSelection = 17; //Only PC
            }
            else
            {
                _UnlockSelection = 1; //DIN5 and PC
            }
        }

        private void CreateDropdownLists()
        {
            // The numbers are the values written to Model.UnlockSelector. The BL list holds the
            // same four entries as the C list plus five more.
            ListBLSeries = new List<ComboBoxEntryUint>
            {
                new ComboBoxEntryUint(new TranslatedString("Text_OnlyDin5"), 0),
                new ComboBoxEntryUint(new TranslatedString("Text_Din5AndPC"), 1),
                new ComboBoxEntryUint(new TranslatedString("Text_Din5AndCANBUS"), 2),
                new ComboBoxEntryUint(new TranslatedString("Text_Din5AndProfibus"), 3),
                new ComboBoxEntryUint(new TranslatedString("Text_Din5AndEtherCAT"), 8),
                new ComboBoxEntryUint(new TranslatedString("Text_OnlyPC"), 17),
                new ComboBoxEntryUint(new TranslatedString("Text_OnlyCANBUS"), 18),
                new ComboBoxEntryUint(new TranslatedString("Text_OnlyProfibus"), 19),
                new ComboBoxEntryUint(new TranslatedString("Text_OnlyEtherCAT"), 24)
            };

            ListCSeries = new List<ComboBoxEntryUint>
            {
                new ComboBoxEntryUint(new TranslatedString("Text_OnlyDin5"), 0),
                new ComboBoxEntryUint(new TranslatedString("Text_Din5AndPC"), 1),
                new ComboBoxEntryUint(new TranslatedString("Text_Din5AndCANBUS"), 2),
                new ComboBoxEntryUint(new TranslatedString("Text_Din5AndProfibus"), 3)
            };
        }

        private  void SaveSettings()
        {
            // The model is written only here; until then the selection is view-model state alone.
            Model.UnlockSelector.Value = UnlockSelection;
            IsValidated = true;
            OnFinished();
        }

        private void UnlockSelector_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // If the model value changes to anything other than the current selection, the page
            // counts as not validated until it is saved again. A change to an equal value keeps
            // IsValidated as it is.
            if (Model.UnlockSelector.Value != UnlockSelection)
            {
                IsValidated = false;
            }
        }

        public override void Reset()
        {
            // Only the validated flag is cleared; UnlockSelection and the model keep their values.
            IsValidated = false;
        }

        protected override void OnActivated()
        {
            // Every time the page is activated, the service is asked to deactivate all bus
            // systems.
            _service.DeactivateAllBusSystems();
        }

        private void ProductData_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Any product data property change picks the list again and resets the selection to
            // that series' default, replacing a choice that has not been saved.
            SwitchDropdownList();
            SetDefaultValue();
        }

        private void SwitchDropdownList()
        {
            if (Model.ProductData.Controller != null && Model.ProductData.Controller.Series == "BL")
            {
                UnlockSelector = ListBLSeries;
            }
            else
            {
                UnlockSelector = ListCSeries;
            }

            OnPropertyChanged(() => UnlockSelector);
            OnPropertyChanged(() => UnlockSelection);
        }
    }
}
