/*
 * Runs a motor calibration movement from a wizard page and reports how it ended. Starting asks for
 * a movement warning, subscribes OnMotorCalibrationMovement to the model's movement status and
 * sends the MotorCalibration command. The handler turns the final status and the IdentMOK status
 * into MotorCalibrationState and an error text, saves the null point in the encoder on success,
 * then detaches. Controller changes in the product data update IsC3 and IsBLSeries. The page
 * validates after SaveCommand runs OnFinished, or at once in god mode.
 */
using item.ControllerCore;
using item.FenriVo.Models.InitialOperationNew;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using static item.FenriVo.Translation.TranslationEngine;
using JetBrains.Annotations;
using System.ComponentModel;
using System.Linq.Expressions;
using System.Windows.Input;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew
{
    public class RegulatorCalibration : WizardPage
    {
        private readonly IServiceInterface _service;

        /// <summary>
        /// Exposed as MotorCalibrationState: Idle after Reset, InProgress while running, then
        /// Finalized or Aborted.
        /// </summary>
        private CalibrationState _motorState;

        private string _errorMessage;

        /// <summary>
        /// Cleared by each movement status update and by Reset, and set only by OnFinished.
        /// </summary>
        private bool _isConfigurationSaved;

        private bool _isC3;

        private bool _isBLSeries;

        public DrivePrerequisites DrivePrerequisites { get; }

        public CalibrationState MotorCalibrationState
        {
            get => _motorState;
            private set
            {
                if (_motorState != value)
                {
                    _motorState = value;
                    OnPropertyChanged(() => MotorCalibrationState);
                }
            }
        }

        public string ErrorMessage
        {
            get => _errorMessage;
            private set
            {
                if (_errorMessage != value)
                {
                    _errorMessage = value;
                    OnPropertyChanged(() => ErrorMessage);
                }
            }
        }

        public bool IsConfigurationSaved
        {
            get => _isConfigurationSaved;

            set
            {
                _isConfigurationSaved = value;
                OnPropertyChanged(() => IsConfigurationSaved);
            }
        }

        public new item.FenriVo.Models.InitialOperationNew.RegulatorCalibration Model => (item.FenriVo.Models.InitialOperationNew.RegulatorCalibration)base.Model;

        /// <summary>
        /// Raises a notification on every assignment, even an unchanged one, unlike IsBLSeries.
        /// </summary>
        public bool IsC3
        {
            get => _isC3;
            private set
            {
                _isC3 = value;
                OnPropertyChanged(() => IsC3);
            }
        }

        public bool IsBLSeries
        {
            get => _isBLSeries;
            private set
            {
                if (_isBLSeries != value)
                {
                    _isBLSeries = value;
                    OnPropertyChanged(() => IsBLSeries);
                }
            }
        }

        public ICommand SaveCommand { get; } = new RoutedCommand();

        private static readonly ICommand AutomaticRegulationCommand = ViewModel.GetResource<ICommand>("ApplyAutomaticRegulationCommand");

        private static readonly ICommand CancelRegulationCommand = ViewModel.GetResource<ICommand>("CancelAutomaticRegulationCommand");

        public RegulatorCalibration([NotNull] IServiceInterface service, [NotNull] DrivePrerequisites prerequisites) : base(service.GetRegulatorCalibrationNew())
        {
            Title = new TranslatedString("Title_Calibration");
            HelpSearchKey = "Help_RegulatorCalibration";
            HelpResource = "InitialOperatioRegulatorCalibrationHelp";
            InitializeCommandBindings();

            _service = service;
            DrivePrerequisites = prerequisites;

            // The series flags change only when the product data reports a Controller change.
            // Until then both stay false.
            Model.ProductData.PropertyChanged += RefreshControllerType;
        }

        private void InitializeCommandBindings()
        {
            // Start is allowed only while no calibration is reported in progress and bit 0 of the
            // prerequisites' status word is set.
            CommandHandler.Register(AutomaticRegulationCommand, () => Model.MovementStatus.Value != (int)CalibrationState.InProgress && DrivePrerequisites.Model.StatusWord.Values[0], StartMotorCalibration);
            CommandHandler.Register(CancelRegulationCommand, CancelCalibration);
            CommandHandler.Register(SaveCommand, () => OnFinished());
        }

        private void RefreshControllerType(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyEquals(() => Model.ProductData.Controller))
            {
                // A null controller makes both flags false. Series is compared as exact text.
                IsC3 = Model.ProductData.Controller?.Series == "C3";
                IsBLSeries = Model.ProductData.Controller?.Series == "BL";
            }
        }

        /// <summary>
        /// This is async void and the command does not await it, so the outcome of the send shows
        /// only through MotorCalibrationState.
        /// </summary>
        public async void StartMotorCalibration()
        {
            if (Application.ShowMovementWarning() == MessageResult.Accept)
            {
                // Subscribing before sending means the first status change from the drive is
                // handled.
                Model.MovementStatus.PropertyChanged += OnMotorCalibrationMovement;
                MotorCalibrationState = CalibrationState.InProgress;

                var result = await _service.SendMovementCommand(MovementMode.MotorCalibration, 0, 0, 0);

                if (result != LogErrorCodes.NoError)
                {
                    // The handler stays subscribed after a failed send. It still ends the run on
                    // the next status change.
                    MotorCalibrationState = CalibrationState.Aborted;
                }
            }
        }
        #region EventHandlers

        /// <summary>
        /// This is async void because the Finalized case awaits SaveNullPointInEncoder. The state
        /// is already Finalized before that save, and the steps after the switch run only once it
        /// completes.
        /// </summary>
        private async void OnMotorCalibrationMovement(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName != nameof(Model.MovementStatus.Value))
            {
                return;
            }

            // Each update clears the last error and the saved flag, so a new result must be saved
            // again.
            ErrorMessage = string.Empty;
            IsConfigurationSaved = false;

            // In-progress updates return early and keep the handler attached.
            if (Model.MovementStatus.Value == (int)CalibrationState.InProgress)
            {
                MotorCalibrationState = CalibrationState.InProgress;
                return;
            }

            switch (Model.MovementStatus.Value)
            {
                case (int)CalibrationState.Finalized:
                    MotorCalibrationState = CalibrationState.Finalized;
                    await _service.SaveNullPointInEncoder();
                    break;

                case (int)CalibrationState.Aborted:
                    {
                        var errorType = TranslationEngine.Engine.TranslateString("Label_LastError");
                        var errorMessage = TranslationEngine.Engine.TranslateString("Title_StoppedByUser");
                        // IMOK is printed as four upper-case hex digits, for example 0x2A05.
                        ErrorMessage = string.Format("{0}: {1} [MOVS={2}][IMOK=0x{3:X4}]", errorType, errorMessage, Model.MovementStatus.Value, Model.IdentMOKStatus.Value);
                    }

                    break;

                case (int)CalibrationState.Error:
                    {
                        // Keeps only the high byte of the IdentMOK status. Example: 0x2013 &
                        // 0xFF00 gives 0x2000, which is treated as finished, while 0x3013 gives
                        // 0x3000 and shows the service's IdentMOKError text.
                        int errorId = Model.IdentMOKStatus.Value & 0xFF00;

                        if (errorId != 0x2000)
                        {
                            var errorType = TranslationEngine.Engine.TranslateString("Label_LastError");

                            ErrorMessage = string.Format(
                                "{0}: {1} [MOVS={2}][IMOK=0x{3:X4}]",
                                errorType,
                                _service.IdentMOKError,
                                Model.MovementStatus.Value,
                                Model.IdentMOKStatus.Value);
                        }
                        else
                        {
                            // Automatic current loop regulation is not really an error.
                            MotorCalibrationState = CalibrationState.Finalized;
                        }
                    }
                    break;

                // Both limit errors share the clearance message. Any status not listed falls to
                // the default text.
                case (int)MovementErrors.HardLimit:
                case (int)MovementErrors.SoflLimit:
                    {
                        var errorType = TranslationEngine.Engine.TranslateString("Label_LastError");
                        var errorMessage = TranslationEngine.Engine.TranslateString("Title_ClearanceError");
                        ErrorMessage = string.Format("{0}: {1} [MOVS={2}][IMOK=0x{3:X4}]", errorType, errorMessage, Model.MovementStatus.Value, Model.IdentMOKStatus.Value);
                    }

                    break;

                default:
                    {
                        var errorMessage = TranslationEngine.Engine.TranslateString("Error_UnknownError");
                        ErrorMessage = string.Format("{0} [MOVS={1}][IMOK=0x{2:X4}]", errorMessage, Model.MovementStatus.Value, Model.IdentMOKStatus.Value);
                    }

                    break;
            }

            // An error text does not end the run by itself; any end that is not Finalized becomes
            // Aborted here.
            if (MotorCalibrationState != CalibrationState.Finalized)
            {
                MotorCalibrationState = CalibrationState.Aborted;
            }

            // Detaches, so later status changes no longer reach this handler until the next start.
            Model.MovementStatus.PropertyChanged -= OnMotorCalibrationMovement;
            // Makes WPF re-evaluate CanExecute so the start command can be enabled again.
            CommandManager.InvalidateRequerySuggested();

            // Because the saved flag was just cleared, this leaves the page unvalidated unless god
            // mode is on.
            ValidateData();
        }

        #endregion

        /// <summary>
        /// Sends NoMovement without awaiting it. Any status that follows is reported by the
        /// movement handler while it is attached.
        /// </summary>
        public void CancelCalibration()
        {
            _service.SendMovementCommand(MovementMode.NoMovement, 0, 0, 0);
        }

        #region Overridden base methods

        public override void ValidateData()
        {
            // The saved result or god mode is enough. The calibration state itself is not checked.
            IsValidated = IsConfigurationSaved || Options.IsGodModeActive;
        }

        public override void Reset()
        {
            MotorCalibrationState = CalibrationState.Idle;
            IsConfigurationSaved = false;

            ValidateData();
        }

        /// <summary>
        /// Bus systems are turned off on every activation of the page.
        /// </summary>
        protected override void OnActivated()
        {
            _service.DeactivateAllBusSystems();
        }

        /// <summary>
        /// SaveCommand ends here: the saved flag is set first, then the page is validated, then the
        /// base class finishes.
        /// </summary>
        protected override void OnFinished()
        {
            IsConfigurationSaved = true;
            ValidateData();
            base.OnFinished();
        }

        #endregion
    }
}
