/*
 * Keeps a basic-configuration screen's combo-box selections in step with the controller model's
 * control bits and limit-switch data, and applies component choices through the service. Setting
 * SelectedTemperatureSwitch or SelectedLimitSwitchType goes through the OnPropertyChanged
 * override, which writes bits in Model.ControlBits and may call _service.ApplyLimitSwitch. The
 * reverse direction runs from the ControlBits and CurrentProductData change events into
 * SetSelectedTempSwitch and SetSelectedLimitSwitch. Both directions run inside
 * ExclusiveRefreshLock.LockExecute keyed on this instance. MaximumSpeedText is rebuilt in its
 * getter and refreshed by raising a change notification when the speed or the culture changes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Input;
using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;
using TriniDat.AFW.Wpf.Internal;
using item.ControllerCore;
using item.FenriVo.Models;
using item.FenriVo.Models.InitialOperation;
using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas
{
    public class BasicConfiguration : FunctionalPage
    {
        private static readonly ICommand ApplyComponentsCommand = GetResource<ICommand>();
        /// <summary>
        /// Kept after construction for ApplyLimitSwitch and ApplyChangedComponents.
        /// </summary>
        private IServiceInterface _service;

        /// <summary>
        /// OnPropertyChanged casts this value to int and treats anything above 0 as enabled, so
        /// Opener = 1 and Closer = 2 both count as on and only None = 0 counts as off.
        /// </summary>
        public enum TempSwitchType
        {
            None = 0,
            Opener,
            Closer,
        };

        public ComponentSelection ComponentSelection { get; private set; }

        /// <summary>
        /// Hides the base Model with a typed view; the cast throws InvalidCastException if the base
        /// holds a model of another type.
        /// </summary>
        public new item.FenriVo.Models.BasicConfiguration Model
        {
            get { return (item.FenriVo.Models.BasicConfiguration)base.Model; }
        }

        public IEnumerable<ComboBoxEntry<TempSwitchType>> TemperatureSwitchTypes { get; private set; }
        public IEnumerable<ComboBoxEntry<LimitSwitchType>> LimitSwitchTypes { get; private set; }
        public IEnumerable<ComboBoxEntry<int>> AvailableAxisType { get; private set; }

        private TempSwitchType _selectedTempSwitch;

        public TempSwitchType SelectedTemperatureSwitch
        {
            get { return _selectedTempSwitch; }
            set
            {
                // The left operand reads the old value before the assignment, so notification
                // fires only on a real change: None to Closer notifies, Closer to Closer does not.
                if (_selectedTempSwitch != (_selectedTempSwitch = value))
                {
                    OnPropertyChanged(() => SelectedTemperatureSwitch);
                }
            }
        }

        private LimitSwitchType _selectedLimitSwitchType;

        public LimitSwitchType SelectedLimitSwitchType
        {
            get { return _selectedLimitSwitchType; }
            set
            {
                // Same compare-and-assign as above; an unchanged value raises nothing, so
                // OnPropertyChanged neither rewrites the bits nor calls the service.
                if (_selectedLimitSwitchType != (_selectedLimitSwitchType = value))
                {
                    OnPropertyChanged(() => SelectedLimitSwitchType);
                }
            }
        }

        public string MaximumSpeedText
        {
            get
            {
                // Rebuilt on every read. With a system speed of 1500.25, "0.#" gives "1500.3
                // mm/s". A motor speed of 3000 gives "3000 " plus the translated revolutions
                // label. A linear unit speed of 2 gives "2.0 mm/s" because that format forces one
                // decimal. A missing motor or linear unit shows "N/A".
                return Model.MaximumSpeedSystem.Value.ToString("0.# mm/s") +  " (" + TranslationEngine.Engine.TranslateString("Label_Motor") + ": " + 
                       (Model.CurrentProductData.Motor != null ? Model.CurrentProductData.Motor.MaximalSpeed.ToString("0.# ") + TranslationEngine.Engine.TranslateString("ComboBox_Speed_RevolutionsPerMinute") : "N/A") +
                        " / " + TranslationEngine.Engine.TranslateString("Label_LinearUnit") + ": " +
                       (Model.CurrentProductData.LinearUnit != null ? Model.CurrentProductData.LinearUnit.MaximalSpeed.ToString("0.0 mm/s") : "N/A") + ")";
            }
            // ReSharper disable once ValueParameterNotUsed
            set
            {
                // The assigned value is ignored; assigning anything only raises PropertyChanged so
                // bindings call the getter again.
                OnPropertyChanged(() => MaximumSpeedText);
            }
        }

        public BasicConfiguration(IServiceInterface service)
            : base(service.GetBasicConfiguration())
        {
            _service = service;

            ComponentSelection = new ComponentSelection(service);

            Title = new TranslatedString("Title_BasicConfiguration");
            HelpSearchKey = "Help_BasicConfiguration";
            HelpResource = "BaseConfigurationHelp";
            TemperatureSwitchTypes = new List<ComboBoxEntry<TempSwitchType>>
            {
                new ComboBoxEntry<TempSwitchType>(new TranslatedString("Label_DigitalTemperatureType_None"), TempSwitchType.None),
                new ComboBoxEntry<TempSwitchType>(new TranslatedString("Label_DigitalTemperatureType_Opener"), TempSwitchType.Opener),
                new ComboBoxEntry<TempSwitchType>(new TranslatedString("Label_DigitalTemperatureType_Closer"), TempSwitchType.Closer),
            };

            LimitSwitchTypes = new List<ComboBoxEntry<LimitSwitchType>>
            {
                new ComboBoxEntry<LimitSwitchType>(new TranslatedString("Label_EndswitchType_None"), LimitSwitchType.None),
                new ComboBoxEntry<LimitSwitchType>(new TranslatedString("Label_EndswitchType_Opener"), LimitSwitchType.Opener),
                new ComboBoxEntry<LimitSwitchType>(new TranslatedString("Label_EndswitchType_Closer"), LimitSwitchType.Closer), 
            };

            // Axis entries carry plain int codes 0 to 6 rather than an enum value.
            AvailableAxisType = new List<ComboBoxEntry<int>>
            {
                new ComboBoxEntry<int>(new TranslatedString("Label_Axis_Generic"), 0),
                new ComboBoxEntry<int>(new TranslatedString("Label_X_Axis"), 1),
                new ComboBoxEntry<int>(new TranslatedString("Label_Y_Axis"), 2),
                new ComboBoxEntry<int>(new TranslatedString("Label_Z_Axis"), 3),
                new ComboBoxEntry<int>(new TranslatedString("Label_A_Rotation"), 4),
                new ComboBoxEntry<int>(new TranslatedString("Label_B_Rotation"), 5),
                new ComboBoxEntry<int>(new TranslatedString("Label_C_Rotation"), 6),
            };


            // These subscriptions route model changes back into this view model: speed changes
            // refresh the text, and product data and control bit changes re-derive the selections.
            this.Model.MaximumSpeedSystem.PropertyChanged += MaximumSpeedChanged;

            this.Model.CurrentProductData.PropertyChanged += ProductDataChanged;
            this.Model.ControlBits.PropertyChanged += ControlBitsChanged;
            TranslationEngine.Engine.CultureChanged += Engine_CultureChanged;

            // The initial selections are read from the model last, after the handlers and the
            // command are in place; a value that differs from the field's current one goes through
            // OnPropertyChanged, which writes the bits back and may call the service.
            InitializeCommandBindings();
            SetSelectedTempSwitch();
            SetSelectedLimitSwitch();
        }

        private void Engine_CultureChanged(object sender, EventArgs e)
        {
            // A culture change re-reads the getter so the translated labels switch language; the
            // string itself is discarded by the setter.
            MaximumSpeedText = "Yeah!";
        }

        private void MaximumSpeedChanged(object sender, PropertyChangedEventArgs e)
        {
            // Same refresh when the system maximum speed reports a change.
            MaximumSpeedText = "Yeah!";
        }

        private void InitializeCommandBindings()
        {
            // Apply is enabled only while ComponentSelection reports no applied components.
            CommandHandler.Register(
                ApplyComponentsCommand,
                () => !ComponentSelection.HasAppliedComponents,
                () => ApplyComponents());
        }

        protected override void OnPropertyChanged(PropertyName property)
        {
            // Temperature choice to bits: None clears indexes 7 and 4, Opener sets 7 and clears 4,
            // Closer sets both.
            if (property.Equals(() => SelectedTemperatureSwitch))
            {
                ExclusiveRefreshLock.LockExecute(this, () =>
                {
                    Model.ControlBits.Values[7] = (int)SelectedTemperatureSwitch > 0; // falls 0 dann ist es deaktiviert, sonst aktiviert
                    Model.ControlBits.Values[4] = SelectedTemperatureSwitch == TempSwitchType.Closer; // falls Schliesser -> muss Bit auf true gestellt werden, falls Oeffner, dann auf false
                });
            }
            else if (property.Equals(() => SelectedLimitSwitchType))
            {
                ExclusiveRefreshLock.LockExecute(this, () =>
                {
                    // Limit choice to bits and service: Closer clears index 2, Opener sets it,
                    // None clears it. Closer and Opener call ApplyLimitSwitch with -1 or -2 only
                    // when there is no limit switch or its item number is 0, while None always
                    // calls ApplyLimitSwitch(0).
                    if (SelectedLimitSwitchType == LimitSwitchType.Closer) // Schliesser
                    {
                        Model.ControlBits.Values[2] = false;
                        if ((Model.CurrentProductData.LimitSwitch?.ItemNumber ?? 0) == 0) // falls unabhaengiegen Endschalter:
                        {
                            _service.ApplyLimitSwitch(-1);
                        }
                    }
                    else if (SelectedLimitSwitchType == LimitSwitchType.Opener) // Oeffner
                    {
                        Model.ControlBits.Values[2] = true;
                        if ((Model.CurrentProductData.LimitSwitch?.ItemNumber ?? 0) == 0)
                        {
                            _service.ApplyLimitSwitch(-2);
                        }
                    }
                    else if (SelectedLimitSwitchType == LimitSwitchType.None) // kein Endschalter
                    {
                        Model.ControlBits.Values[2] = false;
                        _service.ApplyLimitSwitch(0);
                    }
                });
            }
            // The base call is made for every property, including the two handled above, so the
            // notification still reaches bindings.
            base.OnPropertyChanged(property);
        }

        private void ProductDataChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only a change of the LimitSwitch property re-derives the limit selection; other
            // product-data changes are ignored here.
            if (e.PropertyEquals(() => Model.CurrentProductData.LimitSwitch))
            {
                SetSelectedLimitSwitch();
            }
        }

        private void ControlBitsChanged(object sender, PropertyChangedEventArgs e)
        {
            // The whole Values array is reported as one property, so both selections are
            // re-derived together.
            if (e.PropertyEquals(() => Model.ControlBits.Values))
            {
                SetSelectedTempSwitch();
                SetSelectedLimitSwitch();
            }
        }

        private void SetSelectedTempSwitch()
        {
            ExclusiveRefreshLock.LockExecute(this, () =>
            {
                // Bits to temperature choice, the inverse of OnPropertyChanged: index 7 false
                // gives None whatever index 4 holds, otherwise index 4 picks Closer (true) or
                // Opener (false).
                if (!Model.ControlBits.Values[7])
                {
                    SelectedTemperatureSwitch = TempSwitchType.None;
                }
                else
                {
                    if (Model.ControlBits.Values[4])
                    {
                        SelectedTemperatureSwitch = TempSwitchType.Closer; // Schliesser
                    }
                    else
                    {
                        SelectedTemperatureSwitch = TempSwitchType.Opener; // Oeffner
                    }
                }
            });
        }

        private void SetSelectedLimitSwitch()
        {
            ExclusiveRefreshLock.LockExecute(this, () =>
            {
                // A missing limit switch or item number 0 forces None regardless of index 2; only
                // with a nonzero item does index 2 choose Opener (true) or Closer (false). For
                // example, item 0 with bit 2 true still shows None.
                if ((Model.CurrentProductData.LimitSwitch?.ItemNumber ?? 0) == 0)
                {
                    SelectedLimitSwitchType = LimitSwitchType.None;
                }
                else
                {
                    if (Model.ControlBits.Values[2])
                    {
                        SelectedLimitSwitchType = LimitSwitchType.Opener; // Oeffner
                    }
                    else
                    {
                        if (!Model.ControlBits.Values[2])
                        {
                            SelectedLimitSwitchType = LimitSwitchType.Closer; // Schliesser
                        }
                    }
                }
            });
        }

        private void ApplyComponents()
        {
            // Sends the four currently selected component values and the cantilever flag from
            // ComponentSelection in one call.
            _service.ApplyChangedComponents(
                Model.SelectedLinearUnit.Value,
                Model.SelectedGearBox.Value,
                Model.SelectedMotor.Value,
                Model.SelectedLimitSwitch.Value,
                ComponentSelection.IsCantileverAxis);
        }
    }
}
