/*
 * Runs a regulator-calibration movement from a wizard page and shows how it ended. The start
 * command asks for a movement warning, subscribes OnExtentCalibrationMovement to the model's
 * movement status and sends the movement command. The handler maps each status change to
 * ExtentCalibrationState and an error text, then detaches itself once the status leaves
 * InProgress. The page validates only after the save command runs OnFinished, or at once when the
 * god-mode option is on. Separately, every change of the usable distance rebuilds CompleteMessage.
 */
using item.ControllerCore;
using item.FenriVo.Models.InitialOperationNew;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using static item.FenriVo.Translation.TranslationEngine;
using JetBrains.Annotations;
using System.ComponentModel;
using System.Globalization;
using System.Linq.Expressions;
using System.Windows.Input;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew
{
    public class ExtentCalibration : WizardPage
    {
        private readonly IServiceInterface _service;
        /// <summary>
        /// State of the current run. It is exposed as ExtentCalibrationState: Idle after Reset,
        /// InProgress while running, then Finalized or Aborted.
        /// </summary>
        private CalibrationState _extentState;
        
        private string _errorMessage;
        private string _CompleteMessage;

        /// <summary>
        /// Set by OnFinished and cleared by Reset and by every movement status update. ValidateData
        /// reads it.
        /// </summary>
        private bool _isConfigurationSaved;

        public DrivePrerequisites DrivePrerequisites { get; }

        public CalibrationState ExtentCalibrationState
        {
            get => _extentState;
            private set
            {
                if (_extentState != value)
                {
                    _extentState = value;
                    OnPropertyChanged(() => ExtentCalibrationState);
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

        public string CompleteMessage
        {
            get => _CompleteMessage;
            private set
            {
                if (_CompleteMessage != value)
                {
                    _CompleteMessage = value;
                    OnPropertyChanged(() => CompleteMessage);
                }
            }
        }

        /// <summary>
        /// Unlike the other setters, this one raises the change notification even when the value is
        /// unchanged.
        /// </summary>
        public bool IsConfigurationSaved
        {
            get => _isConfigurationSaved;

            set
            {
                _isConfigurationSaved = value;
                OnPropertyChanged(() => IsConfigurationSaved);
            }
        }

        /// <summary>
        /// Casts the base model that the constructor received from GetRegulatorCalibrationNew.
        /// </summary>
        public new item.FenriVo.Models.InitialOperationNew.RegulatorCalibration Model => (item.FenriVo.Models.InitialOperationNew.RegulatorCalibration)base.Model;

        public ICommand SaveCommand { get; } = new RoutedCommand();

        /// <summary>
        /// Both commands are looked up once per type from shared resources. They are registered per
        /// instance in InitializeCommandBindings.
        /// </summary>
        private static readonly ICommand CancelRegulationCommand = ViewModel.GetResource<ICommand>("CancelAutomaticRegulationCommand");

        private static readonly ICommand StartDeviceCalibrationCommand = ViewModel.GetResource<ICommand>("StartDeviceCalibrationCommand");

        public ExtentCalibration([NotNull] IServiceInterface service, [NotNull] DrivePrerequisites prerequisites) 
            : base(service.GetRegulatorCalibrationNew())
        {
            Title = new TranslatedString("Title_ExtentCalibration");
            HelpSearchKey = "Help_ExtentCalibration";

            InitializeCommandBindings();

            _service = service;
            DrivePrerequisites = prerequisites;

            // From here on, each change of the usable distance value rebuilds CompleteMessage,
            // whether or not a calibration is running.
            Model.UsableDistance.PropertyChanged += OnUsableDistanceChanged;
        }

        private void InitializeCommandBindings()
        {
            // The start stays disabled while the drive reports a run in progress or while bit 0 of
            // the prerequisite status word is clear. InvalidateRequerySuggested in the movement
            // handler makes WPF check this again when a run ends.
            CommandHandler.Register(
                StartDeviceCalibrationCommand,
                () => Model.MovementStatus.Value != (int)CalibrationState.InProgress && DrivePrerequisites.Model.StatusWord.Values[0],
                StartExtentsCalibration);
            CommandHandler.Register(CancelRegulationCommand, CancelCalibration);
            CommandHandler.Register(SaveCommand, () => OnFinished());
        }

        /// <summary>
        /// This is async void, so the command does not await the send. A failure code only switches
        /// the state to Aborted.
        /// </summary>
        private async void StartExtentsCalibration()
        {
            if (Application.ShowMovementWarning() == MessageResult.Accept)
            {
                // Subscribing before sending means no status change caused by the command is
                // missed.
                Model.MovementStatus.PropertyChanged += OnExtentCalibrationMovement;
                ExtentCalibrationState = CalibrationState.InProgress;

                var result = await _service.SendMovementCommand(MovementMode.RegulatorCalibration, 0, 0, 0);

                if (result != LogErrorCodes.NoError)
                {
                    // The handler stays subscribed after a failed send. It still ends the run on
                    // the next status change.
                    ExtentCalibrationState = CalibrationState.Aborted;
                }
            }
        }

        /// <summary>
        /// Requests NoMovement without awaiting the result. Any status change that follows reaches
        /// OnExtentCalibrationMovement.
        /// </summary>
        public void CancelCalibration()
        {
            _service.SendMovementCommand(MovementMode.NoMovement, 0, 0, 0);
        }

        #region EventHandlers

        private void OnExtentCalibrationMovement(object sender, PropertyChangedEventArgs e)
        {
            // Only changes of the Value property of the movement status are handled.
            if (e.PropertyName != nameof(Model.MovementStatus.Value))
            {
                return;
            }

            // Each update clears the previous error and the saved flag, so a new result must be
            // saved again before the page validates.
            ErrorMessage = string.Empty;
            IsConfigurationSaved = false;

            // InProgress returns early and keeps the handler attached until a final status
            // arrives.
            if (Model.MovementStatus.Value == (int)CalibrationState.InProgress)
            {
                ExtentCalibrationState = CalibrationState.InProgress;
                return;
            }

            // The status is compared with both CalibrationState and MovementErrors constants cast
            // to int, and any other value gets the unknown-error text. Example: a status equal to
            // (int)MovementErrors.HardLimit gives the last-error label, the clearance text and
            // [MOVS=n].
            switch (Model.MovementStatus.Value)
            {
                case (int)CalibrationState.Finalized:
                    ExtentCalibrationState = CalibrationState.Finalized;
                    break;

                case (int)CalibrationState.Aborted:
                    {
                        var errorType = TranslationEngine.Engine.TranslateString("Label_LastError");
                        var errorMessage = TranslationEngine.Engine.TranslateString("Title_StoppedByUser");
                        ErrorMessage = string.Format("{0}: {1} [MOVS={2}]", errorType, errorMessage, Model.MovementStatus.Value, Model.IdentMOKStatus.Value);
                    }
                    break;

                case (int)CalibrationState.Error:
                    {
                        var errorMessage = TranslationEngine.Engine.TranslateString("Error_UnknownError");
                        ErrorMessage = string.Format("{0} [MOVS={1}]", errorMessage, Model.MovementStatus.Value);
                    }
                    break;

                case (int)MovementErrors.HardLimit:
                case (int)MovementErrors.SoflLimit:
                case (int)MovementErrors.ExternalSoftwareLimit:
                    {
                        var errorType = TranslationEngine.Engine.TranslateString("Label_LastError");
                        var errorMessage = TranslationEngine.Engine.TranslateString("Title_ClearanceError");
                        ErrorMessage = string.Format("{0}: {1} [MOVS={2}]", errorType, errorMessage, Model.MovementStatus.Value);
                    }
                    break;

                default:
                    {
                        var errorMessage = TranslationEngine.Engine.TranslateString("Error_UnknownError");
                        ErrorMessage = string.Format("{0} [MOVS={1}]", errorMessage, Model.MovementStatus.Value);
                    }
                    break;
            }

            // Every end that is not Finalized, including the cases that only set a message, leaves
            // the page in Aborted.
            if (ExtentCalibrationState != CalibrationState.Finalized)
            {
                ExtentCalibrationState = CalibrationState.Aborted;
            }

            // The run is over, so the handler detaches. The next start subscribes again.
            Model.MovementStatus.PropertyChanged -= OnExtentCalibrationMovement;
            // Makes WPF re-evaluate CanExecute so the start command can be enabled again.
            CommandManager.InvalidateRequerySuggested();

            // Because IsConfigurationSaved was just cleared, this leaves the page unvalidated
            // unless god mode is on.
            ValidateData();
        }

        private void OnUsableDistanceChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName != nameof(Model.UsableDistance.Value))
            {
                return;
            }

            // The translated label is used as a format string with the distance as {0}. The
            // distance is written with one decimal and a dot whatever the culture, so 12.34
            // becomes "12.3".
            try
            {
                CompleteMessage = string.Format(
                    TranslationEngine.Engine.TranslateString("Label_UsableSwitch"),
                    Model.UsableDistance.Value.ToString("0.0", CultureInfo.InvariantCulture));
            }
            catch
            {
                // Any exception from formatting, such as a translated text that is not a valid
                // format string, leaves the message empty.
                CompleteMessage = string.Empty;
            }
        }

        #endregion

        #region Overridden base methods

        /// <summary>
        /// The page is valid once the user saved the result, or when god mode skips the step.
        /// </summary>
        public override void ValidateData()
        {
            IsValidated = IsConfigurationSaved || Options.IsGodModeActive;
        }

        /// <summary>
        /// Goes back to Idle and drops the saved flag, so the calibration must be run and saved
        /// again.
        /// </summary>
        public override void Reset()
        {
            ExtentCalibrationState = CalibrationState.Idle;
            IsConfigurationSaved = false;

            ValidateData();
        }
        /// <summary>
        /// Every activation calls DeactivateAllBusSystems on the service before a calibration can
        /// start.
        /// </summary>
        protected override void OnActivated()
        {
            _service.DeactivateAllBusSystems();
        }

        /// <summary>
        /// Reached through SaveCommand. It marks the result saved and revalidates before the base
        /// class finishes the page.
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
