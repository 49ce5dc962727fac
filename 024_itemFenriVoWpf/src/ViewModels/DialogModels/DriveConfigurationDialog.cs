/*
 * View model for a dialog that edits a drive's configuration. It takes the direction flag from the
 * passed motor settings, and the security distance, usable distance, zero position and direction
 * from the drive configuration model the service returns. The constructor copies the starting
 * values in, and a change of SecurityDistance makes the OnPropertyChanged override recompute
 * UsableDistance. On confirmation, once the movement warning is accepted, it writes the motor
 * settings first, then the zero point, then disables the controller, and only then hands over to
 * the base confirmation.
 */
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew;
using System.Threading.Tasks;
using item.ControllerCore;
using item.FenriVo.Models;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using static item.FenriVo.Wpf.ViewModels.FunctionalAreas.Positioning.ReferenceDrive;
using TriniDat.AFW.Wpf;
using TriniDat.AFW.Shared;
using System.Linq.Expressions;
using System.ComponentModel;
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Wpf.ViewModels.DialogModels
{
    public class DriveConfigurationDialog : DialogModel<Models.DriveConfiguration>
    {
        #region Private Felder

        private bool _isDirectionInverted;
        private double _nullPosition;
        private double _securityDistance;
        private double _securityDistanceMaximum;
        private double _usableDistance;
        private bool _isPositive;
        private string _usableText;
        private bool _isSaving;
        private readonly IServiceInterface _service;

        #endregion


        #region Öffentliche Felder

        /// <summary>
        /// Das von dem Dialog genutzte MotorSettings-Modell.
        /// </summary>
        public MotorSettings MotorSettings { get; private set; }

        /// <summary>
        /// Wurde die Drehrichtung invertiert?
        /// </summary>
        public bool IsDirectionInverted
        {
            get { return _isDirectionInverted; }
            set
            {
                // Like the other guarded setters here, this uses an exact comparison, so assigning
                // the current value raises no change notification.
                if (_isDirectionInverted != value)
                {
                    _isDirectionInverted = value;

                    OnPropertyChanged(() => IsDirectionInverted);
                }
            }
        }


        /// <summary>
        /// Absolute Position für den Nullpunkt
        /// Wird im Dialog berechnet: UsableDistance + SecurityDistance
        /// </summary>
        public double NullPosition
        {
            get { return _nullPosition; }
            set
            {
                if (_nullPosition != value)
                {
                    _nullPosition = value;

                    OnPropertyChanged(() => NullPosition);
                }
            }
        }

        /// <summary>
        /// Antastwert
        /// Wird im Antriebsdatensatz gesetzt
        /// </summary>
        public double SecurityDistance
        {
            get { return _securityDistance; }
            set
            {
                // Because of this guard, setting SecurityDistance to the value it already has does
                // not recompute UsableDistance.
                if (_securityDistance != value)
                {
                    _securityDistance = value;

                    OnPropertyChanged(() => SecurityDistance);
                }
            }
        }

        /// <summary>
        /// Upper bound for SecurityDistance, set in the constructor as half the total distance
        /// minus 5. For example, a total of 1000 gives 495, which would leave a usable distance of
        /// 1000 - 2 * 495 = 10.
        /// </summary>
        public double SecurityDistanceMaximum
        {
            get { return _securityDistanceMaximum; }
            set
            {
                if (_securityDistanceMaximum != value)
                {
                    _securityDistanceMaximum = value;

                    OnPropertyChanged(() => SecurityDistanceMaximum);
                }
            }
        }


        /// <summary>
        /// Nutzbarer Fahrbereich
        /// </summary>
        public double UsableDistance
        {
            get { return _usableDistance; }
            set
            {
                if (_usableDistance != value)
                {
                    _usableDistance = value;

                    OnPropertyChanged(() => UsableDistance);
                }
            }
        }

        /// <summary>
        /// Richtung positiv von Nullpunkt?
        /// </summary>
        public bool IsPositive
        {
            get { return _isPositive; }
            set
            {
                if (_isPositive != value)
                {
                    _isPositive = value;

                    OnPropertyChanged(() => IsPositive);
                }
            }
        }

        /// <summary>
        /// Text des Labels für den Nutzfahrbereich
        /// </summary>
        public string UsableText
        {
            get { return _usableText; }
            // Unlike the other setters, this one has no equality guard and notifies on every
            // assignment.
            private set
            {
                _usableText = value;

                OnPropertyChanged(() => UsableText);
            }
        }

        /// <summary>
        /// Wird das Speichern durchgeführt?
        /// </summary>
        public bool IsSaving
        {
            get { return _isSaving; }
            set
            {
                if (_isSaving != value)
                {
                    _isSaving = value;
                    OnPropertyChanged(() => IsSaving);
                }
            }
        }

        #endregion

        #region Konstruktor

        /// <summary>
        /// Erstellt einen neuen Dialog mit Hilfe der übergebenen Dienstschnittstelle und Motor-Einstellungen. 
        /// </summary>
        /// <param name="service">Die Dienstschnittstelle</param>
        /// <param name="motorSettings">Einstellungen des Motors</param>
        public DriveConfigurationDialog(IServiceInterface service, MotorSettings motorSettings)
            : base(service.GetDriveConfiguration())
        {
            _service = service;

            // Motor-Einstellungen
            MotorSettings = motorSettings;
            // The dialog edits its own copy of the flag. MotorSettings is written back only in
            // SaveMotorSettings, so a dialog that is not confirmed leaves it unchanged.
            IsDirectionInverted = motorSettings.IsDirectionInverted;

            Title = new TranslatedString("Title_DriveConfiguration");

            SetCurrentLimitSwitch();
            // IsPositive still holds its default of false here, so CalculateNullPosition takes the
            // negative branch.
            CalculateNullPosition();
            
            // Order matters here. If this changes the value from 0, the override recomputes
            // UsableDistance from the total. The assignment two lines below then replaces that
            // result with the stored usable distance, so the model's value is what appears first.
            SecurityDistance = Model.SecurityDistance.Value;
            SecurityDistanceMaximum = Model.TotalDistance.Value / 2 - 5;
            UsableDistance = Model.UsableDistance.Value;
        }
        #endregion

        #region Handler

        /// <summary>
        /// Der Dialog bestätigen.
        /// </summary>
        protected override async void OnDialogConfirmed()
        {
            // Nothing is saved unless the movement warning is accepted; any other answer returns
            // without saving.
            if (Application.ShowMovementWarning() == MessageResult.Accept)
            {
                try
                {
                    // IsSaving stays true for the whole save sequence. If a step throws, the later
                    // steps and the base confirmation are skipped, but finally still clears the
                    // flag.
                    IsSaving = true;

                    await SaveMotorSettings();
                    await SaveZeroPoint();
                    // The controller is disabled only after both the motor settings and the zero
                    // point have been written.
                    await _service.DisableController();

                    base.OnDialogConfirmed();
                }
                finally
                {
                    IsSaving = false;
                }
            }
        }

        /// <summary>
        /// Speichert die Motor-Einstellungen im Controller.
        /// </summary>
        private async Task SaveMotorSettings()
        {
            // Die Drehrichtung speichern.
            MotorSettings.IsDirectionInverted = IsDirectionInverted;

            // Konfiguration im Controller speichern.
            await MotorSettings.SaveConfiguration();
        }

        /// <summary>
        /// Speichert den Nullpunkt im Controller.
        /// </summary>
        private async Task SaveZeroPoint()
        {
            // The stored number is cast directly to ReferenceMethod. The dialog's IsPositive is
            // applied to the settings before they are converted for the controller.
            var referenceMethod = (ReferenceMethod)Model.ReferenceMethod.Value;

            ReferenceSettings referenceSettings = new ReferenceSettings(referenceMethod);
            referenceSettings.IsPositive = IsPositive;

            // NullPosition is sent as it was calculated in the constructor, unless its public
            // setter was used after that.
            await _service.SetZeroPoint(NullPosition, referenceSettings.ToControllerReferenceMethod(), true);
        }

        #endregion

        #region Methoden

        private void CurrentLimitSwitchChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyEquals(() => Model.CurrentLimitSwitch.Value))
            {
                SetCurrentLimitSwitch();
            }
        }

        private void SetCurrentLimitSwitch()
        {
            // 0 selects the label for no limit switch, and any other value selects the label with
            // a switch.
            if (Model.CurrentLimitSwitch.Value == 0)
            {
                UsableText = TranslationEngine.Engine.TranslateString("Label_UsableNoSwitch");
            }
            else
            {
                UsableText = TranslationEngine.Engine.TranslateString("Label_UsableSwitch");
            }
        }

        private void CalculateNullPosition()
        {
            // This is called only from the constructor and reads the model values, not the edited
            // dialog properties. For example, offset 0, usable 800 and security 100 give 900 in
            // the positive case, and 0 - 100 = -100 otherwise.
            if (IsPositive)
            {
                NullPosition = Model.OffsetPosition.Value + Model.UsableDistance.Value + Model.SecurityDistance.Value;
            }
            else
            {
                NullPosition = Model.OffsetPosition.Value - Model.SecurityDistance.Value;
            }
        }

        protected override void OnPropertyChanged(PropertyName property)
        {
            // The base notification goes out first, so listeners see the new SecurityDistance
            // before UsableDistance changes.
            base.OnPropertyChanged(property);
            if (property.Name == "SecurityDistance")
            {
                // For example, a total of 1000 with a security distance of 100 gives 800. The new
                // name is UsableDistance, so this branch does not run again for it.
                UsableDistance = Model.TotalDistance.Value - (SecurityDistance * 2);
            }
        }
        #endregion
    }
}
