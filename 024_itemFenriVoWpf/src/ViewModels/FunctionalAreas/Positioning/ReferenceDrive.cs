/*
 * Backs the reference drive page by translating between the controller's single reference-method
 * code and three separate choices shown in the view: method, direction and zero pulse. Property
 * setters notify through the overridden OnPropertyChanged, which writes the combined code, the
 * switch type bit or the threshold bit back into the model. Model change events flow the other way
 * through OnModelChanged. Encoder status bits are turned into four flags, and the service's
 * data-loaded event and product motor changes decide HasAbsoluteEncoder. Six commands, each
 * enabled only while the connection status is 1, start or stop the drive, save the zero point, and
 * save, load or delete the encoder null point after a clearance warning.
 */
using item.FenriVo.Models.Positioning;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq.Expressions;
using System.Threading.Tasks;
using System.Windows.Input;
using TriniDat.AFW.Shared;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.Positioning
{
    public class ReferenceDrive : FunctionalPage
    {
        #region Fields / Properties

        /// <summary>
        /// The base constructor already took the reference drive model from this service;
        /// afterwards it is used for movement, zero point and encoder null-point calls.
        /// </summary>
        private IServiceInterface _service;
        /// <summary>
        /// Shows the clearance warning that each encoder null-point action awaits before calling
        /// the service.
        /// </summary>
        private MessageModel _messageModel;

        /// <summary>
        /// Gets a list of items for the available methods.
        /// </summary>
        public IEnumerable<ComboBoxEntry<ReferenceMethods>> AvailableMethods { get; private set; }

        /// <summary>
        /// Gets a list of items for the available switch types.
        /// </summary>
        public IEnumerable<ComboBoxEntry<ReferenceSwitchTypes>> AvailableSwitchTypes { get; private set; }

        /// <summary>
        /// Gets a list of items for the available types.
        /// </summary>
        public IEnumerable<ComboBoxEntry<ReferenceTypes>> AvailableTypes { get; private set; }

        private ReferenceTypes _referenceType;
        /// <summary>
        /// Gets or sets the reference type.
        /// </summary>
        public ReferenceTypes ReferenceType
        {
            get { return _referenceType; }
            set
            {
                // The equality guard keeps repeated equal writes from reaching OnPropertyChanged,
                // which would rewrite the controller code. It also ends the round trip when
                // RefreshReferenceMethod sets back the same values.
                if (_referenceType != value)
                {
                    _referenceType = value;
                    this.OnPropertyChanged(() => ReferenceType);
                }
            }
        }

        private ReferenceMethods _referenceMethod;
        /// <summary>
        /// Gets or sets the reference method.
        /// </summary>
        public ReferenceMethods ReferenceMethod
        {
            get { return _referenceMethod; }
            set
            {
                if (_referenceMethod != value)
                {
                    _referenceMethod = value;
                    this.OnPropertyChanged(() => ReferenceMethod);
                }
            }
        }

        private ReferenceSwitchTypes _referenceSwitchType;
        /// <summary>
        /// Gets or sets the type of the reference switch.
        /// </summary>
        public ReferenceSwitchTypes ReferenceSwitchType
        {
            get { return _referenceSwitchType; }
            set
            {
                if (_referenceSwitchType != value)
                {
                    _referenceSwitchType = value;
                    this.OnPropertyChanged(() => ReferenceSwitchType);
                }
            }
        }

        private bool _isThresholdActive;
        /// <summary>
        /// Gets or sets a value indicating whether the threshold is active or not.
        /// </summary>
        public bool IsThresholdActive
        {
            get { return _isThresholdActive; }
            set
            {
                if (_isThresholdActive != value)
                {
                    _isThresholdActive = value;
                    this.OnPropertyChanged(() => IsThresholdActive);
                }
            }
        }

        private bool _isZeroPulse;
        /// <summary>
        /// Gets or sets a value indicating whether [is zero pulse].
        /// </summary>
        public bool IsZeroPulse
        {
            get { return _isZeroPulse; }
            set
            {
                if (_isZeroPulse != value)
                {
                    _isZeroPulse = value;
                    this.OnPropertyChanged(() => IsZeroPulse);
                }
            }
        }

        private bool _isMethodLimitStop;
        /// <summary>
        /// Gets or sets a value indicating whether the selected method is limit stop.
        /// </summary>
        public bool IsMethodLimitStop
        {
            get { return _isMethodLimitStop; }
            set
            {
                if (_isMethodLimitStop != value)
                {
                    _isMethodLimitStop = value;
                    this.OnPropertyChanged(() => IsMethodLimitStop);
                }
            }
        }

        private bool _isMethodReferenceSwitch;
        /// <summary>
        /// Gets or sets a value indicating whether the selected method is reference switch.
        /// </summary>
        public bool IsMethodReferenceSwitch
        {
            get { return _isMethodReferenceSwitch; }
            set
            {
                if (_isMethodReferenceSwitch != value)
                {
                    _isMethodReferenceSwitch = value;
                    this.OnPropertyChanged(() => IsMethodReferenceSwitch);
                }
            }
        }

        private bool _hasAbsoluteEncoder;
        /// <summary>
        /// Gets or sets a value indicating whether the current sensor has an absolute encoder.
        /// </summary>
        public bool HasAbsoluteEncoder
        {
            get { return _hasAbsoluteEncoder; }
            set
            {
                if (_hasAbsoluteEncoder != value)
                {
                    _hasAbsoluteEncoder = value;
                    this.OnPropertyChanged(() => HasAbsoluteEncoder);
                }
            }
        }

        /// <summary>
        /// Set by EncoderStatus_PropertyChanged only when the whole encoder status bitmask equals
        /// 32769.
        /// </summary>
        private bool _ParameterLoaded;

        public bool ParameterLoaded
        {
            get { return _ParameterLoaded; }
            set
            {
                if (_ParameterLoaded != value)
                {
                    _ParameterLoaded = value;
                    this.OnPropertyChanged(() => ParameterLoaded);
                }
            }
        }
        /// <summary>
        /// False while any of the timeout, configuration, initialization or communication error
        /// bits is set in the encoder status.
        /// </summary>
        private bool _EncoderInitialized;

        public bool EncoderInitialized
        {
            get { return _EncoderInitialized; }
            set
            {
                if (_EncoderInitialized != value)
                {
                    _EncoderInitialized = value;
                    this.OnPropertyChanged(() => EncoderInitialized);
                }
            }
        }
        private bool _EncoderEEPROMExists;

        public bool EncoderEEPROMExists
        {
            get { return _EncoderEEPROMExists; }
            set
            {
                if (_EncoderEEPROMExists != value)
                {
                    _EncoderEEPROMExists = value;
                    this.OnPropertyChanged(() => EncoderEEPROMExists);
                }
            }
        }
        /// <summary>
        /// False only while the DataInITMNotCompatibleWithAbsoluteEncoder bit is set in the encoder
        /// status.
        /// </summary>
        private bool _ParametersExist;

        public bool ParametersExist
        {
            get { return _ParametersExist; }
            set
            {
                if (_ParametersExist != value)
                {
                    _ParametersExist = value;
                    this.OnPropertyChanged(() => ParametersExist);
                }
            }
        }

        /// <summary>
        /// Offset entered in the view; SaveZeroPoint adds model distances to it before sending the
        /// point.
        /// </summary>
        private double _NewOffsetPosition;

        public double NewOffsetPosition
        {
            get { return this._NewOffsetPosition; }
            set
            {
                if (_NewOffsetPosition != value)
                {
                    _NewOffsetPosition = value;
                    this.OnPropertyChanged(() => NewOffsetPosition);
                }
            }
        }


        /// <summary>
        /// Gets the referenceDrive data model.
        /// </summary>
        public new item.FenriVo.Models.Positioning.ReferenceDrive Model => (item.FenriVo.Models.Positioning.ReferenceDrive)base.Model;

        #endregion Fields / Properties

        #region CommandHandler 

        /// <summary>
        /// Each command is looked up as a resource with its own field name as the key, so a field
        /// name must match its resource key. Being static, these instances are shared by every
        /// ReferenceDrive page.
        /// </summary>
        private static readonly ICommand ReferenceDriveSaveNullPointCommand = GetResource<ICommand>(nameof(ReferenceDriveSaveNullPointCommand));
        private static readonly ICommand ReferenceDriveLoadNullPointCommand = GetResource<ICommand>(nameof(ReferenceDriveLoadNullPointCommand));
        private static readonly ICommand ReferenceDriveDeleteNullPointCommand = GetResource<ICommand>(nameof(ReferenceDriveDeleteNullPointCommand));

        private static readonly ICommand ReferenceDriveStartCommand = GetResource<ICommand>(nameof(ReferenceDriveStartCommand));
        private static readonly ICommand ReferenceDriveStopCommand = GetResource<ICommand>(nameof(ReferenceDriveStopCommand));

        private static readonly ICommand SaveZeroPointCommand = GetResource<ICommand>(nameof(SaveZeroPointCommand));

        #endregion
        /// <summary>
        /// Initializes a new instance of <see cref="ReferenceDrive"/>.
        /// </summary>
        /// <param name="service">Service interface.</param>        
        public ReferenceDrive(IServiceInterface service, MessageModel messageModel) : base(service.GetReferenceDrive())  
        {
            this._messageModel = messageModel;

            this.Title = new TranslatedString("Title_ReferenceDrive");
            this.HelpSearchKey = "Help_ReferenceDrive";
            this.HelpResource = "PositioningReferenceDriveHelp";

            // Registering before _service is assigned works because the lambdas only read the
            // model and call into the service later, when a command runs.
            InitializeCommandBindings();

            // service
            this._service = service;
            // Refreshes HasAbsoluteEncoder each time the service reports loaded data.
            this._service.DataLoaded += OnDataLoaded;


            // available methods
            this.AvailableMethods = new List<ComboBoxEntry<ReferenceMethods>>()
            {
                new ComboBoxEntry<ReferenceMethods>(new TranslatedString("Text_LimitStop"), ReferenceMethods.LimitStop),
                new ComboBoxEntry<ReferenceMethods>(new TranslatedString("Text_EndSwitch"), ReferenceMethods.EndSwitch),
                new ComboBoxEntry<ReferenceMethods>(new TranslatedString("Text_ReferenceSwitch"), ReferenceMethods.ReferenceSwitch),
                new ComboBoxEntry<ReferenceMethods>(new TranslatedString("Text_NoDrive"), ReferenceMethods.NoDrive)
            };

            this.AvailableSwitchTypes = new List<ComboBoxEntry<ReferenceSwitchTypes>>()
            {
                new ComboBoxEntry<ReferenceSwitchTypes>(new TranslatedString("Text_ReferenceSwitch_Opener"), ReferenceSwitchTypes.Opener),
                new ComboBoxEntry<ReferenceSwitchTypes>(new TranslatedString("Text_ReferenceSwitch_Closer"), ReferenceSwitchTypes.Closer)
            };

            this.AvailableTypes = new List<ComboBoxEntry<ReferenceTypes>>()
            {
                new ComboBoxEntry<ReferenceTypes>(new TranslatedString("Text_Negative"), ReferenceTypes.Negative),
                new ComboBoxEntry<ReferenceTypes>(new TranslatedString("Text_Positive"), ReferenceTypes.Positive)
            };


            // load the current settings
            RefreshReferenceMethod();
            // This must follow RefreshReferenceMethod, since the switch type is only read when the
            // method just loaded is ReferenceSwitch. Otherwise ReferenceSwitchType keeps its
            // default, Opener.
            ReadReferenceSwitchType();

            // set up the event handlers
            this.Model.ReferenceMethod.PropertyChanged += OnModelChanged;
            // These model handlers are attached only after the initial load above. As a result,
            // the writes that loading causes through OnPropertyChanged do not come back through
            // OnModelChanged during construction.
            this.Model.ThresholdActive.PropertyChanged += OnModelChanged;
            this.Model.ReferenceSwitchType.PropertyChanged += OnModelChanged;
            // Encoder status has its own handler, and the four encoder flags stay false until the
            // first status change arrives.
            this.Model.EncoderStatus.PropertyChanged += EncoderStatus_PropertyChanged;

            Model.ProductData.PropertyChanged += ProductDataChanged;
        }

        #region CommandBindings
        private void InitializeCommandBindings()
        {
            // All six commands share the same can-execute test, so every one is disabled unless
            // the connection status value is exactly 1.
            CommandHandler.Register(SaveZeroPointCommand, () => Model.ConnectionStatus.Value == 1, () => SaveZeroPoint());
            CommandHandler.Register(ReferenceDriveStartCommand, () => Model.ConnectionStatus.Value == 1, () => ReferenceDriveStart());
            CommandHandler.Register(ReferenceDriveStopCommand, () => Model.ConnectionStatus.Value == 1, () => ReferenceDriveStop());
            CommandHandler.Register(ReferenceDriveSaveNullPointCommand, () => Model.ConnectionStatus.Value == 1, () => SaveNullPointInEncoder());
            CommandHandler.Register(ReferenceDriveLoadNullPointCommand, () => Model.ConnectionStatus.Value == 1, () => LoadNullPointFromEncoder());
            CommandHandler.Register(ReferenceDriveDeleteNullPointCommand, () => Model.ConnectionStatus.Value == 1, () => DeleteNullPointFromEncoder());

        }
        #endregion

        #region Helpers

        /// <summary>
        /// Starts from the current controller code, overwrites all three parts with the view's
        /// choices and stores the joined code back. For example, LimitStop, Positive and no zero
        /// pulse store PositiveLimitStop.
        /// </summary>
        private void SetReferenceMethod()
        {
            var referenceSetting = new ReferenceSettings((item.ControllerCore.ReferenceMethod)Model.ReferenceMethod.Value)
            {
                Method = this.ReferenceMethod,
                IsPositive = this.ReferenceType == ReferenceTypes.Positive,
                IsZeroPulse = IsZeroPulse,
            };
            Model.ReferenceMethod.Value = (int)referenceSetting.ToControllerReferenceMethod();

            // Both flags are recomputed on each write so the view can show the fields that belong
            // to the chosen method.
            this.IsMethodLimitStop = this.ReferenceMethod == ReferenceMethods.LimitStop;
            this.IsMethodReferenceSwitch = this.ReferenceMethod == ReferenceMethods.ReferenceSwitch;
        }

        /// <summary>
        /// Reverse of SetReferenceMethod: splits the controller code held in the model into method,
        /// direction and zero pulse for the view.
        /// </summary>
        private void RefreshReferenceMethod()
        {
            var referenceSetting = new ReferenceSettings((item.ControllerCore.ReferenceMethod)Model.ReferenceMethod.Value);
            this.ReferenceMethod = referenceSetting.Method;
            this.ReferenceType = referenceSetting.IsPositive ?
                ReferenceTypes.Positive : ReferenceTypes.Negative;
            this.IsZeroPulse = referenceSetting.IsZeroPulse;

            this.IsMethodLimitStop = this.ReferenceMethod == ReferenceMethods.LimitStop;
            this.IsMethodReferenceSwitch = this.ReferenceMethod == ReferenceMethods.ReferenceSwitch;
        }

        private void SetReferenceSwitchType()
        {
            // Only index 3 of the switch type values is written, true for Opener and false for
            // Closer; other indexes are left as they are.
            Model.ReferenceSwitchType.Values[3] = this.ReferenceSwitchType == ReferenceSwitchTypes.Opener;
        }

        private void ReadReferenceSwitchType()
        {
            // The switch type is read back only while the method is ReferenceSwitch; for other
            // methods the last value stays.
            if (_referenceMethod == ReferenceMethods.ReferenceSwitch)
            {
                // Closer is assumed first and replaced by Opener when index 3 is set, which
                // mirrors SetReferenceSwitchType.
                ReferenceSwitchType = ReferenceSwitchTypes.Closer;
                if (Model.ReferenceSwitchType.Values[3]) ReferenceSwitchType = ReferenceSwitchTypes.Opener;
            }
        }

        /// <summary>
        /// Read-modify-write of the word held at Values[256], so only the bit with value 256
        /// changes. For example, 0x3 with the threshold on becomes 0x103, and 0x103 with it off
        /// becomes 0x3.
        /// </summary>
        private void SetThresholdStatus()
        {
            uint status = Model.ThresholdActive.Values[256];
            if (this.IsThresholdActive)
            {
                status = status | 256;
            }
            else
            {
                // 0xFFFFFEFF has every bit set except the one with value 256, so the AND clears
                // just that bit.
                status = status & 0xFFFFFEFF;
            }

            Model.ThresholdActive.Values[256] = status;
        }

        private void ReadThresholdStatus()
        {
            uint status = Model.ThresholdActive.Values[256];
            // Any other bits in the word are ignored; only the bit with value 256 decides.
            IsThresholdActive = (status & 256) != 0;
        }


        /// <summary>
        /// async void so it can run straight from a command. The service is called only if the user
        /// accepts the clearance warning.
        /// </summary>
        private async void SaveNullPointInEncoder()
        {
            bool proceed = await _messageModel.ShowClearanceWarningMessage();

            if (!proceed)
            {
                return;
            }

            _service.SaveNullPointInEncoder();
        }

        /// <summary>
        /// Same confirm-then-call sequence as SaveNullPointInEncoder, ending in the load call.
        /// </summary>
        private async void LoadNullPointFromEncoder()
        {
            bool proceed = await _messageModel.ShowClearanceWarningMessage();

            if (!proceed)
            {
                return;
            }

            _service.LoadNullPointFromEncoder();
        }

        /// <summary>
        /// Same confirm-then-call sequence as SaveNullPointInEncoder, ending in the delete call.
        /// </summary>
        private async void DeleteNullPointFromEncoder()
        {
            bool proceed = await _messageModel.ShowClearanceWarningMessage();
            
            if (!proceed)
            {
                return;
            }

            _service.DeleteNullPointFromEncoder();
        }

        /// <summary>
        /// Start and stop differ only in the movement mode passed to the service; all other
        /// arguments are the same.
        /// </summary>
        private void ReferenceDriveStart()
        {
            _service.SendMovementCommand(ControllerCore.MovementMode.ReferenceDrive, 0, 0, 0, true);
        }

        private void ReferenceDriveStop()
        {
            _service.SendMovementCommand(ControllerCore.MovementMode.Stop, 0, 0, 0, true);
        }
        #endregion Helpers

        #region ZeroPoint

        private async Task SaveZeroPoint()
        {

            // Nothing is sent unless the movement warning is accepted.
            if (Application.ShowMovementWarning() == MessageResult.Accept)
            {
                var method = (item.ControllerCore.ReferenceMethod)Model.ReferenceMethod.Value;
               
                double point = 0;
                // The point sent depends on direction. Positive: offset 10, usable distance 500
                // and security distance 5 give 10 + 500 + 5 = 515. Negative: the same offset gives
                // 10 - 5 = 5.
                if (method.IsPositive())
                {
                    point = NewOffsetPosition + Model.UsableDistance.Value + Model.SecurityDistance.Value;
                }
                else
                {
                    point = NewOffsetPosition - Model.SecurityDistance.Value;
                }

                // The zero point is set and awaited before the controller is disabled.
                await _service.SetZeroPoint(point, method, true);
                await _service.DisableController();
            }
        }
        #endregion

        #region Events

        /// <summary>
        /// Every property change of this view model passes through here, so the model is updated
        /// before the base notification goes out.
        /// </summary>
        protected override void OnPropertyChanged(PropertyName property)
        {
            // A change to any of the three parts of the reference method rewrites the combined
            // controller code.
            if (property.Equals(() => ReferenceMethod)
                || property.Equals(() => ReferenceType)
                || property.Equals(() => IsZeroPulse))
            {
                SetReferenceMethod();
            }

            if (property.Equals(() => ReferenceSwitchType))
            {
                SetReferenceSwitchType();
            }

            if (property.Equals(() => IsThresholdActive))
            {
                SetThresholdStatus();
            }

            base.OnPropertyChanged(property);
        }

        /// <summary>
        /// One handler serves three model values, so each branch filters by sender and property
        /// name and refreshes only its own part of the view.
        /// </summary>
        private void OnModelChanged(object sender, PropertyChangedEventArgs e)
        {
            if (sender == Model.ReferenceMethod && e.PropertyName == nameof(Model.ReferenceMethod.Value))
            {
                RefreshReferenceMethod();
            }

            // Threshold and switch type report changes on Values, while the reference method
            // reports on Value.
            if (sender == Model.ThresholdActive && e.PropertyName == nameof(Model.ThresholdActive.Values))
            {
                ReadThresholdStatus();
            }

            if (sender == Model.ReferenceSwitchType && e.PropertyName == nameof(Model.ReferenceSwitchType.Values))
            {
                ReadReferenceSwitchType();
            }
        }

        /// <summary>
        /// Recomputes all four encoder flags from the current status on any status change,
        /// whichever property changed.
        /// </summary>
        private void EncoderStatus_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The match must be exact: another bit set alongside the two in the mask, or either of
            // them missing, gives false.
            if (this.Model.EncoderStatus.Values.GetBitmask() == 32769 ) // 1000 0000 0000 0001
            {
                ParameterLoaded = true;
            }
            else
            {                
                ParameterLoaded = false;
            }

            if (Model.EncoderStatus.Values[(int)EncoderErrors.DataInITMNotCompatibleWithAbsoluteEncoder]) 
            {
                ParametersExist = false;
            }
            else
            {                
                ParametersExist = true;
            }

            // Any one of these four error bits is enough to mark the encoder as not initialized.
            if (Model.EncoderStatus.Values[(int)EncoderErrors.Timeout] ||                
                Model.EncoderStatus.Values[(int)EncoderErrors.ConfigurationError] ||
                Model.EncoderStatus.Values[(int)EncoderErrors.InitializationError] ||
                Model.EncoderStatus.Values[(int)EncoderErrors.CommunicationError])
            {
                EncoderInitialized = false;
            }
            else
            {
                EncoderInitialized = true;
            }
            
            if (!Model.EncoderStatus.Values[(int)EncoderErrors.NoEEPROMExists] )
            {
                EncoderEEPROMExists = false;
            }
            else
            {
                EncoderEEPROMExists = true;
            }
        }

        private void ProductDataChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only a change of the Motor property matters; other product data changes are ignored.
            if (e.PropertyName == nameof(Model.ProductData.Motor))
            {
                OnMotorChanged(Model.ProductData.Motor);
            }
        }

        /// <summary>
        /// Takes the motor from the service rather than from product data. With no motor, god mode
        /// alone decides; otherwise the motor's own flag or god mode gives true.
        /// </summary>
        private void OnDataLoaded()
        {
            var motor = _service.GetCurrentMotor();
            if (motor is null)
            {
                HasAbsoluteEncoder = Options.IsGodModeActive;
                return;
            }

            HasAbsoluteEncoder = motor.HasAbsoluteEncoder || Options.IsGodModeActive;
        }

        private void OnMotorChanged(item.FenriVo.Models.InitialOperation.MotorData motorData)
        {
            // A null motor clears the flag.
            if (motorData is null)
            {
                HasAbsoluteEncoder = false;
                return;
            }
            HasAbsoluteEncoder = motorData.HasAbsoluteEncoder || Options.IsGodModeActive;
        }
        #endregion

        public enum ReferenceMethods
        {
            LimitStop,
            EndSwitch,
            ReferenceSwitch,
            NoDrive
        }

        /// <summary>
        /// Opener is value 0, so it is what ReferenceSwitchType holds until it is read from the
        /// model or set in the view.
        /// </summary>
        public enum ReferenceSwitchTypes
        {
            Opener,
            Closer
        }

        /// <summary>
        /// Negative is value 0, so ReferenceType starts as Negative before RefreshReferenceMethod
        /// runs.
        /// </summary>
        public enum ReferenceTypes
        {
            Negative,
            Positive
        }

        /// <summary>
        /// Holds the view's three-part form of a controller reference method. The constructor
        /// splits a controller code, and ToControllerReferenceMethod joins the parts again.
        /// </summary>
        public class ReferenceSettings
        {
            /// <summary>
            /// Gets the method.
            /// </summary>
            public ReferenceMethods Method { get; set; }
            /// <summary>
            /// Gets a value indicating whether this instance is positive.
            /// </summary>
            public bool IsPositive { get; set; }
            /// <summary>
            /// Gets a value indicating whether this instance is zero pulse.
            /// </summary>
            public bool IsZeroPulse { get; set; }

            public ReferenceSettings(item.ControllerCore.ReferenceMethod method)
            {
                // Four controller codes map to each of LimitStop, EndSwitch and ReferenceSwitch.
                // Any other code, AfterClosedLoop for example, falls through to NoDrive.
                if (method == item.ControllerCore.ReferenceMethod.PositiveLimitStop ||
                    method == item.ControllerCore.ReferenceMethod.NegativeLimitStop ||
                    method == item.ControllerCore.ReferenceMethod.ZeroPulsePositiveLimitStop ||
                    method == item.ControllerCore.ReferenceMethod.ZeroPulseNegativeLimitStop)
                {
                    Method = ReferenceMethods.LimitStop;
                }
                else if (method == item.ControllerCore.ReferenceMethod.PositiveEndSwitch ||
                    method == item.ControllerCore.ReferenceMethod.NegativeEndSwitch ||
                    method == item.ControllerCore.ReferenceMethod.ZeroPulsePositiveEndSwitch ||
                    method == item.ControllerCore.ReferenceMethod.ZeroPulseNegativeEndSwitch)
                {
                    Method = ReferenceMethods.EndSwitch;
                }
                else if (method == item.ControllerCore.ReferenceMethod.PositiveSwitchRising ||
                    method == item.ControllerCore.ReferenceMethod.PositiveSwitchFalling ||
                    method == item.ControllerCore.ReferenceMethod.NegativeSwitchRising ||
                    method == item.ControllerCore.ReferenceMethod.NegativeSwitchFalling)
                {
                    Method = ReferenceMethods.ReferenceSwitch;
                }
                else
                {
                    Method = ReferenceMethods.NoDrive;
                }

                // Direction and zero pulse come from extension methods on the controller code,
                // independent of the method group chosen above.
                this.IsPositive = method.IsPositive();
                this.IsZeroPulse = method.IsZeroPulse();
            }

            /// <summary>
            /// Chooses by method and zero pulse first, then by direction. For example, EndSwitch
            /// with zero pulse and positive direction gives ZeroPulsePositiveEndSwitch.
            /// </summary>
            public item.ControllerCore.ReferenceMethod ToControllerReferenceMethod()
            {
                if (Method == ReferenceMethods.LimitStop && !IsZeroPulse)
                {
                    return IsPositive ? item.ControllerCore.ReferenceMethod.PositiveLimitStop : item.ControllerCore.ReferenceMethod.NegativeLimitStop;
                }
                else if (Method == ReferenceMethods.LimitStop && IsZeroPulse)
                {
                    return IsPositive ? item.ControllerCore.ReferenceMethod.ZeroPulsePositiveLimitStop : item.ControllerCore.ReferenceMethod.ZeroPulseNegativeLimitStop;
                }
                else if (Method == ReferenceMethods.EndSwitch && !IsZeroPulse)
                {
                    return IsPositive ? item.ControllerCore.ReferenceMethod.PositiveEndSwitch : item.ControllerCore.ReferenceMethod.NegativeEndSwitch;
                }
                else if (Method == ReferenceMethods.EndSwitch && IsZeroPulse)
                {
                    return IsPositive ? item.ControllerCore.ReferenceMethod.ZeroPulsePositiveEndSwitch : item.ControllerCore.ReferenceMethod.ZeroPulseNegativeEndSwitch;
                }
                else if (Method == ReferenceMethods.ReferenceSwitch && !IsZeroPulse)
                {
                    return IsPositive ? item.ControllerCore.ReferenceMethod.PositiveSwitchRising : item.ControllerCore.ReferenceMethod.PositiveSwitchFalling;
                }
                else if (Method == ReferenceMethods.ReferenceSwitch && IsZeroPulse)
                {
                    return IsPositive ? item.ControllerCore.ReferenceMethod.NegativeSwitchRising : item.ControllerCore.ReferenceMethod.NegativeSwitchFalling;
                }
                else if (Method == ReferenceMethods.NoDrive)
                {
                    // NoDrive ignores direction and zero pulse and maps to AfterClosedLoop.
                    return item.ControllerCore.ReferenceMethod.AfterClosedLoop;
                }

                // Reached only for a Method value outside the four named members, such as an
                // arbitrary int cast to the enum, since every named combination returns above.
                throw new InvalidOperationException();
            }

        }
    }
}
