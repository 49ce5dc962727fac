using System;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew
{
    /// <summary>
    /// The initial-operation wizard: welcome (reset, project file), connection, components,
    /// controller enable, motor and travel-range calibration, reference drive. A finished page
    /// leads to the next; the last one finishes the wizard.
    /// </summary>
    public class InitializationWizard : WizardGroup
    {
        private bool _isFinished;

        public bool IsFinished
        {
            get { return _isFinished; }
            private set
            {
                _isFinished = value;
                OnPropertyChanged(() => IsFinished);
            }
        }

        public InitializationWizard(WelcomePage welcome, Connection connection, ComponentSelection componentSelection,
            ControllerEnableSettings controllerEnableSettings, RegulatorCalibration regulatorCalibration,
            ExtentCalibration extentCalibration, ReferenceDriveSettings referenceDriveSettings)
            : base(null)
        {
            Title = new TranslatedString("Title_InitialOperation");
            Pages.Add(welcome);
            Pages.Add(connection);
            Pages.Add(componentSelection);
            Pages.Add(controllerEnableSettings);
            Pages.Add(regulatorCalibration);
            Pages.Add(extentCalibration);
            Pages.Add(referenceDriveSettings);
            referenceDriveSettings.IsLastItem = true;
            Restart();
        }

        /// <summary>
        /// Starts the wizard again at its first page.
        /// </summary>
        public void Reset()
        {
            IsFinished = false;
            Restart();
        }

        /// <summary>
        /// The welcome page hands the chosen project file on to the component selection.
        /// </summary>
        protected override void PageFinished(object sender, EventArgs e)
        {
            var page = (WizardPage)sender;

            if (page is WelcomePage welcome)
            {
                foreach (var selection in Pages)
                {
                    if (selection is ComponentSelection componentSelection)
                        componentSelection.ImdFileName = welcome.ImdFileName;
                }
            }

            if (page.IsLastItem)
            {
                IsFinished = true;
                return;
            }

            var next = GetNextWizardPage();
            next.IsSelectable = true;
            SelectedPage = next;
        }
    }
}
