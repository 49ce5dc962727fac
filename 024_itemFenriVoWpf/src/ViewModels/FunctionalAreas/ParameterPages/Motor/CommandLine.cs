/*
 * Gives expert users direct read and write access to controller objects addressed by index and
 * subindex. The user either picks a known object from the model's list or types an index and
 * subindex, and OnPropertyChanged links the two. A picked object fills the address fields, a typed
 * address selects the matching object, and both lead to a read through the service. Read results
 * and register updates pass through UpdateInterface into the value, limit and type properties.
 * Writes parse the typed target value and send it through the service, and _isWriting disables
 * both commands while a write is pending.
 */
using item.FenriVo.Models.CommandLine;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using System;
using System.Linq;
using System.Windows.Input;
using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Motor
{
    /// <summary>
    /// ViewModel CommandLine Object and Parameters:
    /// Kp_n_Kor, Ti_n_Kor, PortSpeedSP, PortExact, RampeFixSP, PortGain, PortFilter, DigitalSpeed, LowSpeedSource, TSZielPosn,
    /// TDisRampeVarSP, TDigResKorrOfs, FestPosition, ResKorr, KonstReslgnlSP, TRiseDelay, LoopConfiguration, MaxDev@MotorMode,
    /// MaxDev@Reset, ACInJogMode, BCInJogMode, TriggerModus, MasterEncoder, SlaveEncoder, OverSample, SetBoolPrfl,
    /// TranslationGear.Encoder, TranslationGear.Master, IdleCurrentFactor, PowerFactorControl, CurrentQuadrant, WindingResistance,
    /// MotorConstant, TransferConstant, BrakeMisc, MechanicalDelay, BrakeConfig, BrakeInMotorModus, BrakeInJogModus,
    /// BrakeInReglerspe, BrakeInZeroSpeed, BrakeMainField, MaxTimeAcceptDev,IIT, Eta, WindingResistance, HighSpeedTargetPosition,
    /// ReferenceOffset, LoopConfig, VelocityGain, DirectionMode
    /// </summary>
    public class CommandLine : FunctionalPage
    {
        /// <summary>
        /// DIRECT sets WriteDirectly on the write request. CONVERTED, the default, leaves it false.
        /// </summary>
        public enum EnterTypeEnum
        {
            DIRECT = 0,
            CONVERTED = 1
        }


        #region SubProperties
        /// <summary>
        /// The setters in this region raise a notification on every assignment. OnPropertyChanged
        /// below reacts to SelectedObject, Index and SubIndex.
        /// </summary>
        private CommandLineObject _selectedObject;
        public CommandLineObject SelectedObject
        {
            get { return _selectedObject; }
            set
            {
                _selectedObject = value;
                OnPropertyChanged(() => SelectedObject);
            }
        }

        private ushort _index;
        public ushort Index
        {
            get { return _index; }
            set
            {
                _index = value;
                OnPropertyChanged(() => Index);
            }
        }

        private byte _subindex;
        public byte SubIndex
        {
            get { return _subindex; }
            set
            {
                _subindex = value;
                OnPropertyChanged(() => SubIndex);
            }
        }

        /// <summary>
        /// Size is taken only from a selected object. For an address typed by hand, the previous
        /// size stays and is used for writes.
        /// </summary>
        private CommandLineObject.DataSize _size;
        public CommandLineObject.DataSize Size
        {
            get { return _size; }
            set
            {

                _size = value;
                OnPropertyChanged(() => Size);
            }
        }

        private EnterTypeEnum _enterType = EnterTypeEnum.CONVERTED;
        public EnterTypeEnum EnterType
        {
            get { return _enterType; }
            set
            {
                _enterType = value;
                OnPropertyChanged(() => EnterType);
            }
        }

        /// <summary>
        /// This holds the raw user text. WriteObjectData clears it after a successful parse or
        /// replaces it with "Invalid".
        /// </summary>
        private string _targetValue;
        public string TargetValue
        {
            get { return _targetValue; }
            set
            {
                _targetValue = value;
                OnPropertyChanged(() => TargetValue);
            }
        }

        private int? _currentValue;
        public int? CurrentValue
        {
            get { return _currentValue; }
            set
            {
                _currentValue = value;
                OnPropertyChanged(() => CurrentValue);
            }
        }

        private string _currentValueReadable;
        public string CurrentValueReadable
        {
            get { return _currentValueReadable; }
            set
            {
                _currentValueReadable = value;
                OnPropertyChanged(() => CurrentValueReadable);
            }
        }

        private int? _minimum;
        public int? Minimum
        {
            get { return _minimum; }
            set
            {
                _minimum = value;
                OnPropertyChanged(() => Minimum);
            }
        }

        private string _minimumReadable;
        public string MinimumReadable
        {
            get { return _minimumReadable; }
            set
            {
                _minimumReadable = value;
                OnPropertyChanged(() => MinimumReadable);
            }
        }

        private int? _maximum;
        public int? Maximum
        {
            get { return _maximum; }
            set
            {
                _maximum = value;
                OnPropertyChanged(() => Maximum);
            }
        }

        private string _maximumReadable;
        public string MaximumReadable
        {
            get { return _maximumReadable; }
            set
            {
                _maximumReadable = value;
                OnPropertyChanged(() => MaximumReadable);
            }
        }

        private string _valueType;
        public string ValueType
        {
            get { return _valueType; }
            set
            {
                _valueType = value;
                OnPropertyChanged(() => ValueType);
            }
        }

        /// <summary>
        /// This is false while a read is in flight or a register update is being applied, and true
        /// afterwards.
        /// </summary>
        private bool _hasReadData;
        public bool HasReadData
        {
            get { return _hasReadData; }
            set
            {
                _hasReadData = value;
                OnPropertyChanged(() => HasReadData);
            }
        }
        #endregion SubProperties

        public new Models.Parameters.Motor.CommandLine Model => (Models.Parameters.Motor.CommandLine)base.Model;

        private readonly IServiceInterface _service;

        public CommandLine(IServiceInterface service) : base(service.GetCommandLine())
        {
            VisibilityMode = VisibilityMode.Expert;
            // Writes raw controller objects: opens only after the user confirms the warning (UnlockExpertPageCommand).
            IsLocked = true;

            Title = new TranslatedString("Title_CommandLine");
            HelpSearchKey = "Help_CommandLine";

            _service = service;
            // Every register update from the service reaches this page.
            // ObjectService_RegisterUpdated keeps only the updates for the current address.
            _service.RegisterUpdated += ObjectService_RegisterUpdated;

            // CanWriteData and CanReadData both check only _isWriting.
            CommandHandler.Register(CommandLineWriteCommand, CanWriteData, WriteObjectData);
            CommandHandler.Register(CommandLineRefreshCommand, CanReadData, ReadObjectData);
        }



        private void ObjectService_RegisterUpdated(RegisterChangedInfo obj)
        {
            // Updates for index 0 are skipped, as are updates for any other address. HasReadData
            // is cleared and set again so bound views see a change even when it was already true.
            if (obj.Index != 0 && Index == obj.Index && SubIndex == obj.SubIndex)
            {
                HasReadData = false;
                UpdateInterface(obj.Data);
                HasReadData = true;
            }
        }


        /// <summary>
        /// This flag is set while a selected object copies its address into Index and SubIndex, so
        /// those changes do not run the lookup again.
        /// </summary>
        private bool _isRefreshing = false;

        protected override void OnPropertyChanged(PropertyName property)
        {
            if (property.Equals(() => SelectedObject))
            {
                // A null selection, such as the result of a lookup that found nothing, reads
                // nothing in this branch.
                if (SelectedObject != null)
                {
                    try
                    {
                        // The finally block resets the flag as soon as ReadObjectData reaches its
                        // first await, because an async void method returns to its caller at that
                        // point.
                        _isRefreshing = true;
                        Index = (ushort)SelectedObject.Index;
                        SubIndex = SelectedObject.SubIndex;
                        Size = SelectedObject.Size;
                        ReadObjectData();
                    }
                    finally
                    {
                        _isRefreshing = false;
                    }
                }
            }

            if (property.Equals(() => Index) || property.Equals(() => SubIndex))
            {
                if (!_isRefreshing)
                {
                    // A typed address that matches a known object selects it, and the read then
                    // happens through the SelectedObject branch. With no match, SelectedObject
                    // becomes null and the address is read directly.
                    var tmp = Model.Objects.FirstOrDefault(x => x.Index == Index && x.SubIndex == SubIndex);

                    SelectedObject = tmp;

                    if (SelectedObject == null)
                    {
                        ReadObjectData();
                    }
                }
            }
            base.OnPropertyChanged(property);
        }


        /// <summary>
        /// Callers do not wait for this read, and HasReadData stays false until the service
        /// answers.
        /// </summary>
        private async void ReadObjectData()
        {
            HasReadData = false;
            // The (short) cast keeps the bits of the ushort Index, so 0x8000 is sent as -32768.
            var result = await _service.ReadVariableObject((short)Index, SubIndex);
            UpdateInterface(result);
            HasReadData = true;
        }


        private void UpdateInterface(CommandLineResult result)
        {
            // Each property is assigned only when it differs, because the setters notify on every
            // assignment.
            if (CurrentValue != result.ValueInt)
                CurrentValue = result.ValueInt;

            if (CurrentValueReadable != result.StringRepresentation)
                CurrentValueReadable = result.StringRepresentation;

            if (Minimum != result.MinimumInt)
                Minimum = result.MinimumInt;

            // The readable limits use double.ToString() with the current culture, so the decimal
            // separator follows the user's settings.
            if (MinimumReadable != result.MinimumDouble.ToString())
                MinimumReadable = result.MinimumDouble.ToString();

            if (Maximum != result.MaximumInt)
                Maximum = result.MaximumInt;

            if (MaximumReadable != result.MaximumDouble.ToString())
                MaximumReadable = result.MaximumDouble.ToString();

            if (ValueType != result.ValueType)
                ValueType = result.ValueType;
        }


        bool _isWriting = false;
        private async void WriteObjectData()
        {
            // Empty or blank text sends nothing, and the text is left as it is.
            if (string.IsNullOrWhiteSpace(TargetValue))
                return;

            bool isParsed = false;
            // Commas are turned into dots and the invariant culture is used, so "1,5" and "1.5"
            // both give 1.5. NumberStyles.Float also accepts forms such as "1e3".
            double value = 0;

            // Try to parse the string as a decimal.
            isParsed = Double.TryParse(TargetValue.Replace(',', '.'),
            System.Globalization.NumberStyles.Float,
            System.Globalization.CultureInfo.InvariantCulture,
            out value);

            // If no success it might be a hexadecimal number.
            if (!isParsed)
            {
                try
                {
                    // This is reached only when the decimal parse failed, so "10" is read as
                    // decimal 10 and never as hex 16, while "FF" becomes 255. Convert.ToInt32 with
                    // base 16 also accepts a 0x prefix, and any exception simply leaves isParsed
                    // false.
                    value = Convert.ToInt32(TargetValue.Trim(), 16);
                    isParsed = true;
                }
                catch { }
            }

            // If no success the value is invalid.
            if (!isParsed)
            {
                // The text field shows "Invalid" and nothing is sent.
                TargetValue = "Invalid";
                return;
            }

            // Otherwise the number format was valid and the value can be used for the write operation.
            TargetValue = "";

            try
            {
                // While this flag is set, both commands report that they cannot run. The finally
                // block clears it once the service call completes or throws.
                _isWriting = true;

                // The value is sent as a double, and Size comes from the last selected object.
                var input = new CommandLineInput()
                {
                    Index = (short)Index,
                    SubIndex = SubIndex,
                    Size = Size,
                    Value = value,
                    WriteDirectly = (EnterType == EnterTypeEnum.DIRECT)
                };

                await _service.WriteVariableObject(input);
            }
            finally
            {
                _isWriting = false;
            }
        }

        private bool CanWriteData()
        {
            return (_isWriting == false);
        }

        private bool CanReadData()
        {
            return (_isWriting == false);
        }

        /// <summary>
        /// Each command is fetched once per type by its resource key and registered for each page
        /// instance in the constructor.
        /// </summary>
        private static readonly ICommand CommandLineWriteCommand = GetResource<ICommand>("CommandLineWriteCommand");
        private static readonly ICommand CommandLineRefreshCommand = GetResource<ICommand>("CommandLineRefreshCommand");
    }
}
