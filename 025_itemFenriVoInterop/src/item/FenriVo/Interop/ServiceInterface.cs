/*
 * Implements the controller service. It binds model properties to data objects kept by name, and
 * binds names of controller objects to wrappers kept by object and wrapper type. GetModel builds
 * each model once and fills its null writable properties through GetData, which creates or reuses
 * the shared data object. RefreshValues and WriteChanges then move values between the registered
 * wrappers and the controller. Connecting reads the values, initializes the describer and starts
 * loading. Events go through Raise so that a dispatcher, if one is given, receives them, and
 * settings files are matched back to data objects by name and optional array index.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using System.Threading.Tasks;
using item.ControllerCore;
using item.FenriVo.Interop.DataDefinition;
using item.FenriVo.Interop.DataWrapper;
using item.FenriVo.Models;
using item.FenriVo.Models.CommandLine;
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Models.Downloads;
using item.FenriVo.Models.InitialOperation;
using item.FenriVo.Models.Parameters.Interop;
using item.FenriVo.Models.Parameters.IO;
using item.FenriVo.Models.Parameters.Motor;
using item.FenriVo.Models.Parameters.Safety;
using item.FenriVo.Models.Positioning;
using item.FenriVo.Models.SidebarItems;
using item.FenriVo.Models.InitialOperationNew;
using item.FenriVo.Services;

namespace item.FenriVo.Interop
{
    /// <summary>
    /// The controller service: owns the controller object service, the data wrappers bound to its
    /// objects and the front-end ranges of ObjectDescriber.
    /// </summary>
    public class ServiceInterface : IServiceInterface
    {
        /// <summary>
        /// The array elements the pages show.
        /// </summary>
        private static readonly int[] ArrayIndices = { 0, 1, 2, 3, 4, 5, 6, 7 };

        /// <summary>
        /// Every read and write of a controller object goes through this object. Its
        /// ComObjectChanged event feeds array elements back into the wrappers.
        /// </summary>
        private readonly IControllerCore _objectService;
        /// <summary>
        /// The key includes the wrapper type, so one object can have one wrapper per wrapper kind.
        /// RefreshValues reads every entry, and WriteChanges checks every entry for changes.
        /// </summary>
        private readonly Dictionary<(ComObjectType, Type), IDataWrapper> _wrappers = new Dictionary<(ComObjectType, Type), IDataWrapper>();
        private readonly ObjectDescriber _objectDescriber;
        private MotorConfiguration _motorConfiguration;

        /// <summary>
        /// Holds one instance per model type. GetModel fills it while holding a lock on this
        /// dictionary.
        /// </summary>
        private readonly Dictionary<Type, object> _models = new Dictionary<Type, object>();
        /// <summary>
        /// Maps a property name to one data object. A request for the same name with an
        /// incompatible type replaces the stored entry.
        /// </summary>
        private readonly Dictionary<string, DataObject> _data = new Dictionary<string, DataObject>();
        private readonly HashSet<DataObject> _subscriptions = new HashSet<DataObject>();
        /// <summary>
        /// This one instance is handed to every model property of type ProductData. Components,
        /// motor and controller identity written here are therefore seen through those models.
        /// </summary>
        private readonly ProductData _productData = new ProductData();
        /// <summary>
        /// This is null unless the dispatcher constructor is used. Raise then runs handlers on the
        /// raising thread, which after Task.Run or ContinueWith is a pool thread.
        /// </summary>
        private readonly IGuiDispatcher _dispatcher;
        /// <summary>
        /// Set by CancelFirmwareUpdate on the caller's thread and checked by the update loop, once
        /// per line.
        /// </summary>
        private bool _isFirmwareUpdateCancelled;
        private int _firmwareUpdateProgress;

        public event Action Connected;

        public event Action Disconnected;

        public event Action<string> LoadingStarted;

        public event Action LoadingEnded;

        public event Action DataLoaded;

        public event Action<TelegramEventArgs> TelegramUpdated;

        public event Action<TelegramStructure> TelegramStructureChanged;

        public event Action<RegisterChangedInfo> RegisterUpdated;

        public ServiceInterface() : this(new ControllerCore.ControllerCore())
        {
        }

        /// <summary>
        /// The service of the application: its events reach the view models on the GUI thread.
        /// </summary>
        public ServiceInterface(IGuiDispatcher dispatcher) : this(new ControllerCore.ControllerCore())
        {
            _dispatcher = dispatcher;
        }

        /// <summary>
        /// The describer gets this service before the event is hooked. ObjectChanged is attached
        /// here so that element reports reach the array wrappers.
        /// </summary>
        public ServiceInterface(IControllerCore objectService)
        {
            _objectService = objectService;
            _objectDescriber = new ObjectDescriber(this, objectService);
            _objectService.ComObjectChanged += ObjectChanged;
        }

        public bool IsConnected { get; private set; }

        /// <summary>
        /// The error code of the last failed motor identification (0: none).
        /// </summary>
        public int IdentMOKError { get; private set; }

        public string Language { get; private set; } = "en";

        /// <summary>
        /// Connects over the device (its number goes to ConnectionDevice), shows the status
        /// "connecting" (2) and then "connected" (1), reads the controller and loads its data.
        /// </summary>
        public void Connect(ComDeviceType deviceType, bool showErrors)
        {
            GetData<IntData>("ConnectionDevice").Value = (int)deviceType;
            GetData<IntData>("ConnectionStatus").Value = 2;
            // IsConnected must be true before the refresh and before later GetData calls, because
            // GetData reads a new wrapper on creation only while connected.
            IsConnected = true;
            RefreshValues();
            _objectDescriber.Initialize();
            GetData<IntData>("ConnectionStatus").Value = 1;
            Raise(() => Connected?.Invoke());
            // The returned load task is not awaited. Connect therefore returns before HasValidData
            // is set and DataLoaded is raised.
            LoadFromController();
        }

        public void ConnectLab(int axis, string userName, string password, string accessToken, bool showErrors)
        {
            Connect(ComDeviceType.LAB, showErrors);
        }

        public void Disconnect()
        {
            IsConnected = false;
            // Unlike WorkOffline, this marks the data invalid and raises Disconnected.
            GetData<IntData>("ConnectionStatus").Value = 0;
            GetData<BoolData>("HasValidData").Value = false;
            Raise(() => Disconnected?.Invoke());
        }

        /// <summary>
        /// Leaves the controller and keeps the loaded data to work on.
        /// </summary>
        public void WorkOffline()
        {
            // HasValidData stays as it is and no event is raised, so views keep the loaded values.
            IsConnected = false;
            GetData<IntData>("ConnectionStatus").Value = 0;
        }

        public void SetObjectServiceLanguage(string languageCode)
        {
            Language = languageCode;
        }

        public T GetComObjectValue<T>(ComObjectType objectId) => _objectService.GetComObjectValue<T>(objectId);

        public void WriteComObject(ComObjectType objectId, object value) => _objectService.WriteComObject(objectId, value);

        /// <summary>
        /// Each model getter returns the single instance GetModel keeps for its type, so all
        /// callers share the same data objects.
        /// </summary>
        public StatusModel GetStatusModel() => GetModel<StatusModel>();

        public Models.Dashboard.DashboardWizard GetDashboardWizard() => GetModel<Models.Dashboard.DashboardWizard>();

        public Models.InitialOperationNew.Connection GetConnectionNew() => GetModel<Models.InitialOperationNew.Connection>();

        public ControllerEnableSettings GetControllerEnableSettings() => GetModel<ControllerEnableSettings>();

        public DrivePrerequisites GetDrivePrerequisites() => GetModel<DrivePrerequisites>();

        public RegulatorCalibration GetRegulatorCalibrationNew() => GetModel<RegulatorCalibration>();

        public ReferenceDriveSettings GetReferenceDriveSettings() => GetModel<ReferenceDriveSettings>();

        public Models.ComponentSelection GetComponentSelectionModel() => GetModel<Models.ComponentSelection>();

        public BasicConfiguration GetBasicConfiguration() => GetModel<BasicConfiguration>();

        public DriveConfiguration GetDriveConfiguration() => GetModel<DriveConfiguration>();

        public Models.FileWizard.FileWizard GetFileWizard() => GetModel<Models.FileWizard.FileWizard>();

        public Models.FileWizard.SystemReport GetSystemReport() => GetModel<Models.FileWizard.SystemReport>();

        public ProjectInfo GetProjectInfo() => GetModel<ProjectInfo>();

        public Models.Positioning.ReferenceDrive GetReferenceDrive() => GetModel<Models.Positioning.ReferenceDrive>();

        public TestDrive GetTestDrive() => GetModel<TestDrive>();

        public ActualValues GetActualValues() => GetModel<ActualValues>();

        public Oscilloscope GetOscilloscope() => GetModel<Oscilloscope>();

        public Models.Parameters.IO.AnalogInput GetAnalogInput() => GetModel<Models.Parameters.IO.AnalogInput>();

        public Models.Parameters.IO.AnalogOutput GetAnalogOutput() => GetModel<Models.Parameters.IO.AnalogOutput>();

        public Models.Parameters.IO.DigitalInput GetDigitalInput() => GetModel<Models.Parameters.IO.DigitalInput>();

        public DigitalOutput GetDigitalOutput() => GetModel<DigitalOutput>();

        public Models.Parameters.Motor.AngleTransmitter GetAngleTransmitter() => GetModel<Models.Parameters.Motor.AngleTransmitter>();

        public Models.Parameters.Motor.BrakingResistance GetBrakingResistance() => GetModel<Models.Parameters.Motor.BrakingResistance>();

        public Models.Parameters.Motor.CommandLine GetCommandLine()
        {
            var model = GetModel<Models.Parameters.Motor.CommandLine>();
            // Objects is filled only on the first request. It gets one entry per controller object
            // except None, named after the enum member, indexed by its number and sized as a
            // double word.
            if (model.Objects == null)
            {
                model.Objects = Enum.GetValues(typeof(ComObjectType)).Cast<ComObjectType>().Where(x => x != ComObjectType.None)
                    .Select(x => new CommandLineObject { Name = x.ToString(), Index = (int)x, Size = CommandLineObject.DataSize.DWord }).ToList();
            }
            return model;
        }

        public Models.Parameters.Motor.PowerFactorControl GetPowerFactorControl() => GetModel<Models.Parameters.Motor.PowerFactorControl>();

        public MotorBrake GetMotorBrake() => GetModel<MotorBrake>();

        public Platform GetPlatform() => GetModel<Platform>();

        public Regulator GetRegulator() => GetModel<Regulator>();

        public RegulatorUnlock GetRegulatorUnlock() => GetModel<RegulatorUnlock>();

        public SafetyParameters GetSafetyParameters() => GetModel<SafetyParameters>();

        public SafetyModule GetSafetyModule() => GetModel<SafetyModule>();

        public SafetyMonitoring GetSafetyMonitoring() => GetModel<SafetyMonitoring>();

        public ErrorManagement GetErrorManagement() => GetModel<ErrorManagement>();

        public Models.Parameters.Interop.Profibus GetProfibus() => GetModel<Models.Parameters.Interop.Profibus>();

        public CANOpen GetCANOpen() => GetModel<CANOpen>();

        public Ethernet GetEthernet() => GetModel<Ethernet>();

        /// <summary>
        /// This is null until ApplyComponents receives a motor number above zero.
        /// </summary>
        public MotorData GetCurrentMotor() => _productData.Motor;

        /// <summary>
        /// The motor mounting, bound to the controller's objects; one model for all callers.
        /// </summary>
        public MotorConfiguration GetMotorConfiguration()
        {
            // The configuration is built on first use. Its two wrappers come from GetWrapper, so
            // they are the same instances that a model property named AxisApplicationType or
            // TransmissionPosition of type IntData gets. IsDirectionInverted is a plain BoolData
            // that RefreshValues fills.
            if (_motorConfiguration == null)
            {
                _motorConfiguration = new MotorConfiguration
                {
                    AxisApplicationType = GetWrapper(ComObjectType.AxisApplicationType, () => new IntWrapper(ComObjectType.AxisApplicationType)),
                    TransmissionPosition = GetWrapper(ComObjectType.TransmissionPosition, () => new IntWrapper(ComObjectType.TransmissionPosition)),
                    IsDirectionInverted = new BoolData()
                };
                // This refresh also reads the inverted flag, because _motorConfiguration is no
                // longer null at this point.
                RefreshValues();
            }
            return _motorConfiguration;
        }

        public Task SetMotorConfiguration(int axisApplicationType, int motorSpot, bool isDirectionInverted)
        {
            // The three objects are written in this order. The refresh afterwards pulls the new
            // values into all wrappers and into the inverted flag.
            return Task.Run(() =>
            {
                _objectService.WriteComObject(ComObjectType.AxisApplicationType, axisApplicationType);
                _objectService.WriteComObject(ComObjectType.TransmissionPosition, motorSpot);
                // The flag is written as 1 or 0, which matches the nonzero test in RefreshValues.
                _objectService.WriteComObject(ComObjectType.MotorDirectionInverted, isDirectionInverted ? 1 : 0);
                RefreshValues();
            });
        }

        /// <summary>
        /// A motor on the left of the unit (spots UpperLeft, LowerLeft, Left: 1, 3, 5) turns the
        /// other way round than one on the right, for every axis application.
        /// </summary>
        public bool GetIsDirectionInverted(int axisApplicationType, int motorSpot)
        {
            return motorSpot == 1 || motorSpot == 3 || motorSpot == 5;
        }

        /// <summary>
        /// Reads every bound object from the controller into its wrapper.
        /// </summary>
        public void RefreshValues()
        {
            foreach (var wrapper in _wrappers.Values)
            {
                Read(wrapper);
            }
            if (_motorConfiguration != null)
            {
                _motorConfiguration.IsDirectionInverted.IsRefreshing = true;
                // Any nonzero object value counts as inverted. The assignment sits between setting
                // IsRefreshing to true and back to false.
                _motorConfiguration.IsDirectionInverted.Value = _objectService.GetComObjectValue<int>(ComObjectType.MotorDirectionInverted) != 0;
                _motorConfiguration.IsDirectionInverted.IsRefreshing = false;
            }
        }

        /// <summary>
        /// Writes the wrappers the user changed to the controller and reads back what it holds.
        /// </summary>
        public void WriteChanges()
        {
            foreach (var wrapper in _wrappers.Values)
            {
                // The cast holds for every registered wrapper, since each wrapper type built here
                // is also assigned to a DataObject. Plain data objects that are not wrappers are
                // never written by this method.
                if (((DataObject)wrapper).HasChanged)
                {
                    wrapper.WriteChanges(_objectService);
                    Read(wrapper);
                }
            }
        }

        public Task ApplySelectedComponents(string imdFileName, bool isCantileverAxis)
        {
            // The selection is fetched on the calling thread, but its four values are read only
            // inside the task. Because they come after the optional settings file is applied,
            // values from the file can change which components are applied.
            var selection = GetComponentSelectionModel();
            return Task.Run(() =>
            {
                if (imdFileName != null)
                {
                    ReadSettings(imdFileName);
                }
                ApplyComponents(selection.SelectedLinearUnit.Value, selection.SelectedGearBox.Value, selection.SelectedMotor.Value, selection.SelectedLimitSwitch.Value);
            });
        }

        public Task ApplyChangedComponents(int linearUnit, int gearBox, int motor, int limitSwitch, bool isCantileverAxis)
        {
            return Task.Run(() => ApplyComponents(linearUnit, gearBox, motor, limitSwitch));
        }

        /// <summary>
        /// Sets the limit switch the drive uses: a catalogue number, or (without a catalogue switch)
        /// -1 for a closer, -2 for an opener, 0 for none.
        /// </summary>
        public void ApplyLimitSwitch(int limitSwitch)
        {
            GetData<IntData>("CurrentLimitSwitch").Value = limitSwitch;
            // Example: 12 stores a catalogue entry numbered 12, while 0, -1 or -2 leave
            // LimitSwitch null. CurrentLimitSwitch keeps the raw number in every case.
            _productData.LimitSwitch = limitSwitch > 0 ? new LimitSwitchData { ItemNumber = limitSwitch } : null;
        }

        /// <summary>
        /// Enabling sets status word bit 12 (drive enabled), disabling clears it.
        /// </summary>
        public Task EnableController() => SetStatusBit(12, true);

        public Task DisableController() => SetStatusBit(12, false);

        /// <summary>
        /// Hands the drive's enable back to the PC: the fieldbus enable types (CAN, PROFIBUS,
        /// EtherCAT) become "DIN5 and PC".
        /// </summary>
        public void DeactivateAllBusSystems()
        {
            var clearance = _objectService.GetComObjectValue<uint>(ComObjectType.ClearanceTypeSelector);
            // Selector values 0, 1 and 17 are left unchanged. Any other value is replaced by 1,
            // and then all wrappers are read again.
            if (clearance != 0 && clearance != 1 && clearance != 17)
            {
                WriteAndRefresh(ComObjectType.ClearanceTypeSelector, 1u);
            }
        }

        /// <summary>
        /// Starts a movement (MovementStatus 1 while it runs); without a connection nothing is sent.
        /// </summary>
        public Task<LogErrorCodes> SendMovementCommand(MovementMode mode, double position, double speed, double acceleration, bool showErrors = false)
        {
            return Task.Run(() =>
            {
                // The connection is checked inside the task, so it is the state at run time that
                // decides.
                if (!IsConnected)
                {
                    return LogErrorCodes.NotConnected;
                }
                _objectService.WriteComObject(ComObjectType.Movement, (int)mode);
                // NoMovement and Stop write 0 and every other mode writes 1. This is the value
                // OperationStatus reports as moving.
                _objectService.WriteComObject(ComObjectType.MovementStatus, mode == MovementMode.NoMovement || mode == MovementMode.Stop ? 0 : 1);
                RefreshValues();
                return LogErrorCodes.NoError;
            });
        }

        /// <summary>
        /// Makes the position the reference point of the method.
        /// </summary>
        public Task SetZeroPoint(double position, ReferenceMethod method, bool save)
        {
            return Task.Run(() =>
            {
                // The offset and method are only stored here. They reach the controller through
                // WriteChanges only if they are wrappers marked as changed.
                GetData<DoubleData>("OffsetPosition").Value = position;
                GetData<IntData>("ReferenceMethod").Value = (int)method;
                if (save)
                {
                    WriteChanges();
                }
            });
        }

        /// <summary>
        /// The encoder null point exists only as the HasEncoderNullPoint flag. Loading the null
        /// point rereads all wrappers.
        /// </summary>
        public Task SaveNullPointInEncoder() => Task.Run(() => GetData<BoolData>("HasEncoderNullPoint").Value = true);

        public Task LoadNullPointFromEncoder() => Task.Run(() => RefreshValues());

        public Task DeleteNullPointFromEncoder() => Task.Run(() => GetData<BoolData>("HasEncoderNullPoint").Value = false);

        /// <summary>
        /// Reads every bound object from the controller; the data is then valid.
        /// </summary>
        public Task LoadFromController()
        {
            return ExecuteLoading("Text_LoadingFromController", () => Task.Run(() =>
            {
                RefreshValues();
                IdentifyController();
            })).ContinueWith(task =>
            {
                GetData<BoolData>("HasValidData").Value = true;
                Raise(() => DataLoaded?.Invoke());
            });
        }

        public Task SaveToController(bool showProgress = true)
        {
            // When showProgress is false a null message key is passed. LoadingStarted and
            // LoadingEnded are still raised.
            return ExecuteLoading(showProgress ? "Text_SavingToController" : null, () => Task.Run(() => WriteChanges()));
        }

        /// <summary>
        /// Unwrap makes the returned task finish after the reset and its reload are complete, not
        /// merely after they have been started.
        /// </summary>
        public Task SaveAndResetController() => SaveToController().ContinueWith(task => ResetController()).Unwrap();

        public Task SaveToSDCard() => SaveToFile(GetSDCardFile());

        public Task ReadFromSDCard() => OpenFromFile(GetSDCardFile());

        /// <summary>
        /// Restarts the controller: the drive is disabled and the values read again.
        /// </summary>
        public Task ResetController()
        {
            // The returned task covers both clearing bit 12 and the whole reload that follows.
            return SetStatusBit(12, false).ContinueWith(task => LoadFromController()).Unwrap();
        }

        /// <summary>
        /// Puts every parameter the user changed back to what the controller holds.
        /// </summary>
        public Task ResetControllerDefaults()
        {
            return Task.Run(() =>
            {
                foreach (var data in _data.Values)
                {
                    // Clearing HasChanged stops WriteChanges from sending the user's edits. The
                    // refresh then reloads wrapper values from the controller, while data objects
                    // that are not wrappers keep what they hold.
                    data.HasChanged = false;
                }
                RefreshValues();
            });
        }

        public Task ResetAndOpenImdFile(string fileName)
        {
            return ResetControllerDefaults().ContinueWith(task => OpenFromFile(fileName)).Unwrap();
        }

        /// <summary>
        /// Writes the values of all models to an XML file, one element per value.
        /// </summary>
        public Task SaveToFile(string fileName)
        {
            return Task.Run(() =>
            {
                var document = new XElement("Settings");
                // The lock stops GetData from adding entries while the dictionary is enumerated.
                // Values are written with the invariant culture so that ReadSettings parses them
                // the same way.
                lock (_data)
                {
                    foreach (var entry in _data)
                    {
                        var value = GetValue(entry.Value);
                        if (value != null)
                        {
                            document.Add(new XElement("Value", new XAttribute("Name", entry.Key), Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture)));
                        }
                        var element = GetElements(entry.Value, out var values);
                        // Example: an IntArrayWrapper named X adds eight elements with Index 0 to
                        // 7. A plain IntArrayData is no IArrayWrapper, so GetElements returns null
                        // and it adds none.
                        foreach (var index in element == null ? new int[0] : ArrayIndices)
                        {
                            document.Add(new XElement("Value", new XAttribute("Name", entry.Key), new XAttribute("Index", index), Convert.ToString(element.GetValue(values, new object[] { index }), System.Globalization.CultureInfo.InvariantCulture)));
                        }
                    }
                }
                document.Save(fileName);
            });
        }

        public Task OpenFromFile(string fileName, bool loadParameters = true, bool loadPositions = true, bool loadComponents = false)
        {
            // As in LoadFromController, the continuation marks the data valid and raises
            // DataLoaded once the read task has ended.
            return ExecuteLoading("Text_LoadingFromFile", () => Task.Run(() => ReadSettings(fileName))).ContinueWith(task =>
            {
                GetData<BoolData>("HasValidData").Value = true;
                Raise(() => DataLoaded?.Invoke());
            });
        }

        /// <summary>
        /// Runs the action between LoadingStarted and LoadingEnded.
        /// </summary>
        public async Task ExecuteLoading(string messageKey, Func<Task> action)
        {
            Raise(() => LoadingStarted?.Invoke(messageKey));
            try
            {
                await action();
            }
            finally
            {
                // Because this is in finally, LoadingEnded pairs with LoadingStarted even when the
                // action throws. The exception then reaches the awaiting caller.
                Raise(() => LoadingEnded?.Invoke());
            }
        }

        public Task<IEnumerable<PositionEntry>> GetModifiedPositions()
        {
            return Task.FromResult<IEnumerable<PositionEntry>>(new List<PositionEntry>());
        }

        public void ClearAllErrors() => _objectService.ClearErrors();

        /// <summary>
        /// Writes the error buffer to a text file in the temporary folder.
        /// </summary>
        public void DumpErrors()
        {
            var dump = _objectService.ReadErrorBuffer();
            // Error lines start with E and warning lines with W, followed by index, time, code and
            // message separated by spaces. The file name is fixed, so each dump replaces the
            // previous one.
            var lines = dump.Errors.Select(x => $"E {x.Index} {x.Time} {x.Code} {x.Msg}")
                .Concat(dump.Warnings.Select(x => $"W {x.Index} {x.Time} {x.Code} {x.Msg}"));
            File.WriteAllLines(Path.Combine(Path.GetTempPath(), "FenriVoErrors.txt"), lines);
        }

        public Task<ErrorDump> GetErrors() => Task.Run(() => _objectService.ReadErrorBuffer());

        /// <summary>
        /// The stand-in controller takes no firmware: without a connection the update ends with
        /// -1, a missing file with -2, otherwise with 0 after counting through the file's records.
        /// </summary>
        public Task<int> StartFirmwareUpdate(string fileName)
        {
            // The flag is cleared before the task starts, so a cancel from an earlier update does
            // not stop this one.
            _isFirmwareUpdateCancelled = false;
            return Task.Run(() =>
            {
                if (!IsConnected)
                    return -1;
                if (!File.Exists(fileName))
                    return -2;
                foreach (var line in File.ReadLines(fileName))
                {
                    // Example: a cancel after two lines of a five-line file returns -3 at the next
                    // line. Progress rises by one for each line read before that point.
                    if (_isFirmwareUpdateCancelled)
                        return -3;
                    _firmwareUpdateProgress++;
                }
                return 0;
            });
        }

        public int GetFirmwareUpdateProgress() => _firmwareUpdateProgress;

        public void CancelFirmwareUpdate() => _isFirmwareUpdateCancelled = true;

        /// <summary>
        /// Gives the full display name of the controller core assembly, as AssemblyName.ToString
        /// formats it.
        /// </summary>
        public string GetDriverInfo() => typeof(IControllerCore).Assembly.GetName().ToString();

        public void Subscribe(DataObject dataObject, int interval, bool isFast)
        {
            // Adding the same object twice keeps one entry, and removing an absent object does
            // nothing.
            lock (_subscriptions)
                _subscriptions.Add(dataObject);
        }

        public void Unsubscribe(DataObject dataObject)
        {
            lock (_subscriptions)
                _subscriptions.Remove(dataObject);
        }

        /// <summary>
        /// A wrapper is read from the controller first. A null Value, or a type without a Value
        /// property, becomes 0 before conversion.
        /// </summary>
        public Task<double> GetDoubleValueForOscilloscope(DataObject dataObject) => Task.Run(() => Convert.ToDouble(ReadValue(dataObject)));

        public Task<uint> GetUintValueForOscilloscope(DataObject dataObject) => Task.Run(() => Convert.ToUInt32(ReadValue(dataObject)));

        public Task RefreshProfibus(bool hasProfinet) => Task.Run(() => RefreshValues());

        public Task<int> SetProfibusFeedConstant(double value)
        {
            return Task.Run(() =>
            {
                // The feed constant is only kept in the product data, and the result is always 0.
                _productData.TotalFeedConstant = value;
                return 0;
            });
        }

        public IEnumerable<ProfiBusPNUDescription> GetPossiblePNUs()
        {
            // Lists one PNU per controller object except None, numbered by its enum value, with
            // sub-index 0.
            return Enum.GetValues(typeof(ComObjectType)).Cast<ComObjectType>().Where(x => x != ComObjectType.None)
                .Select(x => new ProfiBusPNUDescription { PNU = (int)x, SubIndex = 0, DisplayName = x.ToString() });
        }

        /// <summary>
        /// Holds one structure per telegram type. GetTelegram creates each structure on first
        /// request, and EditTelegramStructure then changes it in place.
        /// </summary>
        private readonly Dictionary<ProfiBusTelegramType, TelegramStructure> _telegrams = new Dictionary<ProfiBusTelegramType, TelegramStructure>();

        public Task<TelegramStructure> GetTelegramStructure(ProfiBusTelegramType telegramType) => Task.FromResult(GetTelegram(telegramType));

        public void EditTelegramStructure(ProfiBusTelegramType telegramType, int slot, ProfiBusPNU pnu, int subIndex)
        {
            var telegram = GetTelegram(telegramType);
            // The slot gets a 4-byte int entry named after the controller object whose number
            // equals the PNU.
            telegram.Structure[slot] = new TelegramDataSlot { Slot = slot, PNU = pnu, SubIndex = subIndex, Name = ((ComObjectType)(int)pnu).ToString(), Length = 4, DataType = typeof(int) };
            Raise(() => TelegramStructureChanged?.Invoke(telegram));
        }

        public void SubscribeTelegram()
        {
            // The telegram type is read from the TelegramType data object. The same Telegram is
            // passed as both arguments of the event.
            var telegram = new Telegram(GetTelegram((ProfiBusTelegramType)GetData<UIntData>("TelegramType").Value));
            Raise(() => TelegramUpdated?.Invoke(new TelegramEventArgs(telegram, telegram)));
        }

        public void UnsubscribeTelegram()
        {
        }

        /// <summary>
        /// Reads a controller object by its number.
        /// </summary>
        public Task<CommandLineResult> ReadVariableObject(short index, byte subIndex)
        {
            return Task.Run(() =>
            {
                // The index is cast directly to ComObjectType, so it must be an object number the
                // controller core accepts.
                var value = _objectService.GetComObjectValue((ComObjectType)index);
                return new CommandLineResult
                {
                    ValueInt = Convert.ToInt32(value.Value),
                    StringRepresentation = Convert.ToString(value.Value, System.Globalization.CultureInfo.InvariantCulture),
                    MinimumInt = (int)value.iMinValue,
                    MaximumInt = (int)value.iMaxValue,
                    MinimumDouble = value.MinValue,
                    MaximumDouble = value.MaxValue,
                    ValueType = value.VariableType.Name,
                };
            });
        }

        public Task WriteVariableObject(CommandLineInput input)
        {
            return Task.Run(async () =>
            {
                var objectId = (ComObjectType)input.Index;
                // With WriteDirectly the value is cast to int before writing. Otherwise it is
                // written as given.
                object value = input.WriteDirectly ? (object)(int)input.Value : input.Value;
                _objectService.WriteComObject(objectId, value);
                RefreshValues();
                // The object is read back after the write and the full refresh, and
                // RegisterUpdated carries that result with the input's index and sub-index.
                var info = new RegisterChangedInfo { Index = input.Index, SubIndex = input.SubIndex, Data = await ReadVariableObject(input.Index, input.SubIndex) };
                Raise(() => RegisterUpdated?.Invoke(info));
            });
        }

        /// <summary>
        /// One model of each kind, its values bound to the service's data objects by property name.
        /// </summary>
        private T GetModel<T>() where T : class, new()
        {
            lock (_models)
            {
                if (!_models.TryGetValue(typeof(T), out var model))
                {
                    model = new T();
                    foreach (var property in typeof(T).GetProperties(BindingFlags.Public | BindingFlags.Instance))
                    {
                        // Only public writable properties that are still null after construction
                        // are bound. A model can therefore preset a property to keep it out of the
                        // shared data, and a property whose type is neither a DataObject nor
                        // ProductData is set to null again.
                        if (property.CanWrite && property.GetValue(model) == null)
                        {
                            property.SetValue(model, GetData(property.PropertyType, property.Name));
                        }
                    }
                    // Example: a model with an IntData property named TransmissionPosition gets
                    // the same wrapper that GetMotorConfiguration uses.
                    _models.Add(typeof(T), model);
                }
                return (T)model;
            }
        }

        private T GetData<T>(string name) where T : DataObject => (T)GetData(typeof(T), name);

        /// <summary>
        /// The data object of a name, shared by every model that names it with the same type; a
        /// name that is a controller object is bound to it (a 64-bit value through the objects of
        /// its High and Low words). Returns null for a type that is no data object.
        /// </summary>
        private object GetData(Type type, string name)
        {
            if (type == typeof(ProductData))
                return _productData;
            if (!typeof(DataObject).IsAssignableFrom(type))
                return null;

            lock (_data)
            {
                // An entry is reused whenever it is an instance of the requested type. For
                // example, an IntWrapper stored under a name satisfies a later request for
                // IntData.
                if (_data.TryGetValue(name, out var existing) && type.IsInstanceOfType(existing))
                    return existing;

                // Enum.TryParse also accepts numeric strings and matches names case-sensitively. A
                // name such as "12" therefore counts as a controller object.
                var isObject = Enum.TryParse(name, out ComObjectType id);
                DataObject data;
                // Array wrappers pair a new ArrayIndex wrapper with an element wrapper of the
                // object and cover ArrayIndices; neither inner wrapper is added to _wrappers. A
                // LongData name is split into the IntData objects name+"High" and name+"Low", for
                // example PositionHigh and PositionLow. Those nested GetData calls re-enter the
                // lock, which Monitor allows on the same thread.
                if (isObject && type == typeof(IntData))
                    data = GetWrapper(id, () => new IntWrapper(id));
                else if (isObject && type == typeof(UIntData))
                    data = GetWrapper(id, () => new UIntWrapper(id));
                else if (isObject && type == typeof(DoubleData))
                    data = GetWrapper(id, () => new DoubleWrapper(id));
                else if (isObject && type == typeof(StringData))
                    data = GetWrapper(id, () => new StringWrapper(id));
                else if (isObject && type == typeof(EnumData))
                    data = GetWrapper(id, () => new EnumWrapper(id, new Dictionary<int, string>()));
                else if (isObject && type == typeof(DoubleArrayData))
                    data = GetWrapper(id, () => new DoubleArrayWrapper(new UIntWrapper(ComObjectType.ArrayIndex), new DoubleWrapper(id), ArrayIndices));
                else if (isObject && type == typeof(IntArrayData))
                    data = GetWrapper(id, () => new IntArrayWrapper(new UIntWrapper(ComObjectType.ArrayIndex), new IntWrapper(id), ArrayIndices));
                else if (isObject && type == typeof(UIntArrayData))
                    data = GetWrapper(id, () => new UIntArrayWrapper(new UIntWrapper(ComObjectType.ArrayIndex), new UIntWrapper(id), ArrayIndices));
                else if (type == typeof(DoubleArrayData))
                    data = new DoubleArrayData(new DoubleData());
                else if (type == typeof(IntArrayData))
                    data = new IntArrayData(new IntData());
                else if (type == typeof(UIntArrayData))
                    data = new UIntArrayData(new UIntData());
                else if (type == typeof(EnumData))
                    data = new EnumData(new Dictionary<int, string>());
                else if (type == typeof(LongData))
                    data = new LongWrapper(GetData<IntData>(name + "High"), GetData<IntData>(name + "Low"));
                else
                    data = (DataObject)Activator.CreateInstance(type);

                // A new wrapper is read at once only while connected. Otherwise it keeps its
                // initial value until the next refresh reaches it.
                if (isObject && data is IDataWrapper wrapper && IsConnected)
                    Read(wrapper);
                // Storing the new object replaces any entry of another type under this name.
                // Models that already hold the old object keep that object.
                _data[name] = data;
                return data;
            }
        }

        /// <summary>
        /// The connected controller as its name objects give it: the product name and, as its
        /// series, the model name.
        /// </summary>
        private void IdentifyController()
        {
            var name = new LocalizedName { Key = _objectService.GetComObjectValue<string>(ComObjectType.ProductName) };
            _productData.Controller = new ControllerData { Name = name, Series = _objectService.GetComObjectValue<string>(ComObjectType.ModelName) };
        }

        /// <summary>
        /// Hands an event to the GUI thread (directly without a dispatcher).
        /// </summary>
        private void Raise(Action raise)
        {
            // Without a dispatcher, handlers run synchronously on the current thread.
            if (_dispatcher != null)
                _dispatcher.Invoke(raise);
            else
                raise();
        }

        /// <summary>
        /// Reflection finds Value on any data type. A type without it gives null, which SaveToFile
        /// skips and ReadValue turns into 0.
        /// </summary>
        private static object GetValue(DataObject data) => data.GetType().GetProperty("Value")?.GetValue(data);

        /// <summary>
        /// The element indexer of a controller array's Values (null for any other value).
        /// </summary>
        private static PropertyInfo GetElements(DataObject data, out object values)
        {
            // Only an IArrayWrapper has elements here. Item is the indexer of its Values, so the
            // indexer's PropertyType is the element type that ObjectChanged and ReadSettings
            // convert to.
            values = data is IArrayWrapper ? data.GetType().GetProperty("Values").GetValue(data) : null;
            return values?.GetType().GetProperty("Item");
        }

        private object ReadValue(DataObject data)
        {
            if (data is IDataWrapper wrapper)
            {
                Read(wrapper);
            }
            return GetValue(data) ?? 0;
        }

        /// <summary>
        /// Reads a wrapper's object from the controller; an array's elements come back through
        /// ObjectChanged.
        /// </summary>
        private void Read(IDataWrapper wrapper)
        {
            // Wrappers that are not arrays stop after ReadValues. An array wrapper additionally
            // asks the controller for its elements.
            wrapper.ReadValues(_objectService.GetComObjectValue(wrapper.ObjectId));
            (wrapper as IArrayWrapper)?.RefreshAllValues(_objectService);
        }

        /// <summary>
        /// An element the controller reports goes to the arrays of its object, at the index the
        /// index object selects.
        /// </summary>
        private void ObjectChanged(IControllerCore sender, ComObjectValue comObject)
        {
            // Every array wrapper of the reporting object receives the element at the index
            // ArrayIndex holds at that moment. Example: if ArrayIndex reads 5, a reported 2.5 goes
            // to element 5 of a DoubleArrayWrapper as a double. Scalar wrappers of the same object
            // are not updated here.
            foreach (var array in _wrappers.Where(x => x.Key.Item1 == comObject.ID).Select(x => x.Value).OfType<IArrayWrapper>())
            {
                var type = GetElements((DataObject)array, out _).PropertyType;
                array.SetValue(_objectService.GetComObjectValue<int>(ComObjectType.ArrayIndex), Convert.ChangeType(comObject.Value, type, System.Globalization.CultureInfo.InvariantCulture));
            }
        }

        /// <summary>
        /// Reads a settings file written by SaveToFile into the data objects; the values become
        /// changes still to be written to the controller.
        /// </summary>
        private void ReadSettings(string fileName)
        {
            foreach (var element in XElement.Load(fileName).Elements("Value"))
            {
                DataObject data;
                lock (_data)
                {
                    // Names not yet in _data are skipped. Only data objects that a model or a call
                    // has already created can receive values from the file.
                    _data.TryGetValue((string)element.Attribute("Name"), out data);
                }
                object target = data;
                var index = (int?)element.Attribute("Index");
                // An element without Index sets Value, and one with Index goes through the Values
                // indexer of an array wrapper. Names with no such property, or with a read-only
                // one, are ignored.
                var property = index == null ? data?.GetType().GetProperty("Value") : GetElements(data, out target);
                if (property != null && property.CanWrite)
                {
                    // The text is converted with the invariant culture. Text that cannot be
                    // converted to the property type throws and ends the read.
                    property.SetValue(target, Convert.ChangeType(element.Value, property.PropertyType, System.Globalization.CultureInfo.InvariantCulture), index == null ? null : new object[] { index });
                }
            }
        }

        private void ApplyComponents(int linearUnit, int gearBox, int motor, int limitSwitch)
        {
            // A number of zero or below clears that component. Example: ApplyComponents(0, 5, 7,
            // -1) clears the linear unit, stores gearbox 5 and motor 7, and sets the limit switch
            // to -1 with no catalogue entry.
            _productData.LinearUnit = linearUnit > 0 ? new LinearUnit { ItemNumber = linearUnit } : null;
            _productData.GearBox = gearBox > 0 ? new GearBoxData { ItemNumber = gearBox } : null;
            _productData.Motor = motor > 0 ? new MotorData { ItemNumber = motor } : null;
            ApplyLimitSwitch(limitSwitch);
        }

        private Task SetStatusBit(int bit, bool value)
        {
            return Task.Run(() =>
            {
                var status = _objectService.GetComObjectValue<uint>(ComObjectType.StatusWord);
                // Example: setting bit 12 on status 0 writes 4096, and clearing it from 4104
                // leaves 8. All other bits are kept as they were read.
                WriteAndRefresh(ComObjectType.StatusWord, value ? status | (1u << bit) : status & ~(1u << bit));
            });
        }

        private void WriteAndRefresh(ComObjectType objectId, object value)
        {
            _objectService.WriteComObject(objectId, value);
            // Each write through this helper is followed by a full refresh, so every wrapper
            // reflects the new state, not only the written object.
            RefreshValues();
        }

        private TelegramStructure GetTelegram(ProfiBusTelegramType telegramType)
        {
            lock (_telegrams)
            {
                // Creation and lookup happen under one lock, so each telegram type gets a single
                // structure.
                if (!_telegrams.TryGetValue(telegramType, out var telegram))
                {
                    telegram = new TelegramStructure { TelegramType = telegramType };
                    _telegrams.Add(telegramType, telegram);
                }
                return telegram;
            }
        }

        /// <summary>
        /// A fixed file in the temporary folder. SaveToSDCard and ReadFromSDCard use it with the
        /// same XML format as SaveToFile.
        /// </summary>
        private static string GetSDCardFile() => Path.Combine(Path.GetTempPath(), "FenriVoSDCard.xml");

        /// <summary>
        /// Internal members are visible to the test assembly named in InternalsVisibleTo. This
        /// returns the same DoubleWrapper that a model bound to that object name uses.
        /// </summary>
        internal DoubleWrapper GetDoubleWrapper(ComObjectType objectId) => GetWrapper(objectId, () => new DoubleWrapper(objectId));

        private T GetWrapper<T>(ComObjectType objectId, Func<T> create) where T : class, IDataWrapper
        {
            // The lookup key is the object plus T. The factory runs only on the first request, and
            // the cast back to T succeeds because T is part of the key.
            if (!_wrappers.TryGetValue((objectId, typeof(T)), out var wrapper))
            {
                wrapper = create();
                _wrappers.Add((objectId, typeof(T)), wrapper);
            }
            return wrapper as T;
        }
    }
}
