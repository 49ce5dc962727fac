/*
 * Drives the basic-configuration step of the initial-operation wizard around a nested component
 * selection view model. Each property change on the selection model's current product data re-runs
 * ValidateData, which sets IsValidated and HasRequiredSelectionOrExpert from the nested view model
 * and the mode options. SaveCommand runs ApplyComponents. That method asks the service to apply
 * the selection only when nothing is applied yet, then marks the configuration saved, re-validates
 * and finishes the page. OnActivated and Reset read and clear the IsConfigurationSaved and
 * ImdFileName state.
 */
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew
{
    public class ComponentSelection : WizardPage
    {
        public Wpf.ViewModels.ComponentSelection SelectionViewModel { get; private set; }

        private bool _HasRequiredSelectionOrExpert;
        public bool HasRequiredSelectionOrExpert
        {
            get { return _HasRequiredSelectionOrExpert; }
            set
            {
                _HasRequiredSelectionOrExpert = value;
                OnPropertyChanged(() => HasRequiredSelectionOrExpert);
            }
        }

        private bool _isConfigurationSaved;
        public bool IsConfigurationSaved
        {
            get { return _isConfigurationSaved; }
            private set
            {
                _isConfigurationSaved = value;
                OnPropertyChanged(() => IsConfigurationSaved);
            }
        }

        public string ImdFileName { get; set; }

        private readonly IServiceInterface _service;

        public ICommand SaveCommand { get; } = new RoutedCommand();

        public ComponentSelection(IServiceInterface service) : base(null)
        {
            // service
            _service = service;

            // view models
            this.SelectionViewModel = new Wpf.ViewModels.ComponentSelection(service);

            this.Title = new TranslatedString("Title_BasicConfiguration");
            this.HelpSearchKey = "Help_ComponentSelection";

            this.InitializeCommandBindings();

            //OnProductData Modified
            this.SelectionViewModel.Model.CurrentProductData.PropertyChanged += ProductDataChanged;
        }

        private void InitializeCommandBindings()
        {
            CommandHandler.Register(SaveCommand, () => ApplyComponents());
        }

        private void ProductDataChanged(object sender, PropertyChangedEventArgs e)
        {
            ValidateData();
        }

        /// <summary>
        /// Validates the input data.
        /// </summary>
        public override void ValidateData()
        {
            // The page is valid when the required components are chosen and already applied, or in
            // god mode whatever the selection. For example, a full selection that has not been
            // applied yet leaves the page invalid.
            this.IsValidated = (this.SelectionViewModel.HasRequiredSelection &&
                    this.SelectionViewModel.HasAppliedComponents) || Options.IsGodModeActive;

            // Unlike IsValidated, this ignores whether components were applied, and expert mode
            // lets it pass without any selection.
            this.HasRequiredSelectionOrExpert = SelectionViewModel.HasRequiredSelection || Options.IsExpertModeActive;
        }

        /// <summary>
        /// Resets the page to its initial values.
        /// </summary>
        public override void Reset()
        {
            this.IsConfigurationSaved = false;
            this.ImdFileName = null;
            ValidateData();
        }

        public async void ApplyComponents()
        {
            // Skips the service call when components are already applied, so saving a second time
            // only repeats the steps below.
            if (!SelectionViewModel.HasAppliedComponents)
            {
                // ImdFileName is passed as it stands, which is null after Reset.
                await _service.ApplySelectedComponents(ImdFileName, this.SelectionViewModel.IsCantileverAxis);
            }

            IsConfigurationSaved = true;

            ValidateData();

            OnFinished();
        }

        protected override void OnActivated()
        {
            // Once the configuration is saved, returning to the page reloads the selection from
            // current data instead of clearing it.
            if (IsConfigurationSaved)
            {
                SelectionViewModel.ResetToCurrentData();
                return;
            }

            // With no saved configuration and no file name, each of the four selection values is
            // set back to zero when the page opens.
            if (ImdFileName is null)
            {
                SelectionViewModel.Model.SelectedLinearUnit.Value = 0;
                SelectionViewModel.Model.SelectedMotor.Value = 0;
                SelectionViewModel.Model.SelectedGearBox.Value = 0;
                SelectionViewModel.Model.SelectedLimitSwitch.Value = 0;
            }
        }
    }
}
