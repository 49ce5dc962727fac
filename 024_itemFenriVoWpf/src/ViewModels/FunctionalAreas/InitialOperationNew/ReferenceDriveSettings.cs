/*
 * Shows the reference drive settings as a wizard page with a trigger list and a direction, and
 * converts between those choices and model values. The trigger list depends on the controller
 * series: BL controllers get their own list, and anything else, including no controller, gets the
 * C-series list. Model change handlers map ReferenceTrigger, ConfigWord224 bit 8 and
 * ReferenceMethod into Trigger and IsPositive. SaveCommand runs the reverse mapping, marks the
 * page validated and finishes it. A motor with an absolute encoder makes the page unavailable.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Input;
using item.ControllerCore;
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Models.InitialOperationNew;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using static item.FenriVo.Translation.TranslationEngine;
using JetBrains.Annotations;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew
{
    public class ReferenceDriveSettings : WizardPage
    {
        #region Fields

        /// <summary>
        /// The value of the selected trigger entry. -1 stands for the auto entry, which the model
        /// stores as trigger 0 plus ConfigWord224 bit 8.
        /// </summary>
        private int _trigger;

        /// <summary>
        /// The direction read from the model's reference method. ApplyReferenceMethod uses it to
        /// choose the method it saves.
        /// </summary>
        private bool _isPositive;

        private readonly IServiceInterface _service;

        /// <summary>
        /// Both lists are built once in CreateDropdownLists, and Triggers points at one of them.
        /// </summary>
        private List<ComboBoxEntry> TriggersCSeries;

        private List<ComboBoxEntry> TriggersBLSeries;

        #endregion

        #region Properties

        public int Trigger
        {
            get => _trigger;

            set
            {
                if (_trigger != value)
                {
                    _trigger = value;
                    OnPropertyChanged(() => Trigger);
                }
            }
        }

        public bool IsPositive
        {
            get => _isPositive;

            private set
            {
                if (_isPositive != value)
                {
                    _isPositive = value;
                    OnPropertyChanged(() => IsPositive);
                }
            }
        }

        public new item.FenriVo.Models.InitialOperationNew.ReferenceDriveSettings Model => (item.FenriVo.Models.InitialOperationNew.ReferenceDriveSettings)base.Model;

        public IEnumerable<ComboBoxEntry> Triggers { get; private set; }

        /// <summary>
        /// A fixed list that pairs the positive text with true and the negative text with false.
        /// </summary>
        public IEnumerable<ComboBoxEntry<bool>> Directions { get; private set; }

        public ICommand SaveCommand { get; } = new RoutedCommand();

        #endregion

        #region Constructor

        public ReferenceDriveSettings([NotNull] IServiceInterface service) : base(service.GetReferenceDriveSettings())
        {
            _service = service;
            Title = new TranslatedString("Title_Settings");
            HelpSearchKey = "Help_ReferenceDriveSetup";

            // The lists must exist before SwitchDropdownList assigns Triggers. Triggers must be
            // set before the trigger handler, subscribed below, searches it.
            CreateDropdownLists();
            SwitchDropdownList();

            CommandHandler.Register(SaveCommand, SaveSettings);

            Model.ProductData.PropertyChanged += ProductDataChanged;
            Model.ReferenceTrigger.PropertyChanged += ReferenceTriggerChanged;
            Model.ConfigWord224.PropertyChanged += ReferenceTriggerChanged;
            Model.ReferenceMethod.PropertyChanged += ReferenceMethodChanged;
        }

        #endregion

        #region Private methods

        private void CreateDropdownLists()
        {
            // Entry values are the numbers written to ReferenceTrigger. Both lists start with 0
            // and then -1.
            TriggersCSeries = new List<ComboBoxEntry>
            {
                new ComboBoxEntry(new TranslatedString("ComboBox_DigitalInputEmpty"), 0),
                new ComboBoxEntry(new TranslatedString("ComboBox_ReferenceStart_Auto"), -1),
                new ComboBoxEntry(new TranslatedString("ComboBox_DigitalInput_Din9"), 1024),
                new ComboBoxEntry(new TranslatedString("ComboBox_DigitalInput_Din_Ain2"), 4194304)
            };

            TriggersBLSeries = new List<ComboBoxEntry>
            {
                new ComboBoxEntry(new TranslatedString("ComboBox_DigitalInputEmpty"), 0),
                new ComboBoxEntry(new TranslatedString("ComboBox_ReferenceStart_Auto"), -1),
                new ComboBoxEntry(new TranslatedString("ComboBox_DigitalInput_Din0"), 2),
                new ComboBoxEntry(new TranslatedString("ComboBox_DigitalInput_Din1"), 4),
                new ComboBoxEntry(new TranslatedString("ComboBox_DigitalInput_Din2"), 8),
                new ComboBoxEntry(new TranslatedString("ComboBox_DigitalInput_Din3"), 16),
                new ComboBoxEntry(new TranslatedString("ComboBox_DigitalInput_Din4"), 32)
            };

            Directions = new List<ComboBoxEntry<bool>>
            {
                new ComboBoxEntry<bool>(new TranslatedString("ComboBox_ReferenceDirection_Positive"), true),
                new ComboBoxEntry<bool>(new TranslatedString("ComboBox_ReferenceDirection_Negative"), false)
            };
        }

        private void SwitchDropdownList()
        {
            // Series must equal "BL" exactly. A missing controller falls back to the C-series
            // list.
            if (Model.ProductData.Controller != null && Model.ProductData.Controller.Series == "BL")
            {
                Triggers = TriggersBLSeries;
            }
            else
            {
                Triggers = TriggersCSeries;
            }

            // Trigger is raised too, so the view selects the current value again in the new list
            // even though Trigger did not change.
            OnPropertyChanged(() => Triggers);
            OnPropertyChanged(() => Trigger);
        }

        /// <summary>
        /// Writes the trigger and then the method into the model. IsValidated is set before
        /// OnFinished so the page counts as done.
        /// </summary>
        private void SaveSettings()
        {
            ApplyReferenceTrigger();
            ApplyReferenceMethod();

            IsValidated = true;
            OnFinished();
        }

        private void ApplyReferenceTrigger()
        {
            // Example: the auto entry (-1) writes trigger 0 and sets bit 8, while entry 1024
            // writes 1024 and clears bit 8.
            if (Trigger < 0)
            {
                Model.ReferenceTrigger.Value = 0;
                Model.ConfigWord224.Values[8] = true;
            }
            else
            {
                Model.ReferenceTrigger.Value = Trigger;
                Model.ConfigWord224.Values[8] = false;
            }

            // 0x400000 is 4194304, the value of the C-series Din_Ain2 entry. It equals 1 << 22,
            // the index of the IOPinUsed bit set here.
            if (Trigger == 0x400000)
            {
                Model.IOPinUsed.Values[22] = true;
            }
        }

        /// <summary>
        /// Trigger 0 with ConfigWord224 bit 8 set is the auto entry, so a change of either value
        /// maps them again. A model value that is not in the current list resets the selection to
        /// the first entry, which is 0 in both lists.
        /// </summary>
        private void ReferenceTriggerChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyEquals(() => Model.ReferenceTrigger.Value))
            {
                if (Model.ReferenceTrigger.Value == 0 && Model.ConfigWord224.Values[8])
                {
                    Trigger = -1;
                }
                else if (Triggers.Any(x => x.Value == Model.ReferenceTrigger.Value))
                {
                    Trigger = Model.ReferenceTrigger.Value;
                }
                else
                {
                    Trigger = Triggers.First().Value;
                }
            }
        }

        /// <summary>
        /// Keeps whether the current method is a zero-pulse method, then picks one of eight methods
        /// from three inputs: zero pulse or not, CurrentLimitSwitch nonzero or zero, and
        /// IsPositive. Example: a zero-pulse method with CurrentLimitSwitch 0 and IsPositive false
        /// gives ZeroPulseInvertedNegative.
        /// </summary>
        private void ApplyReferenceMethod()
        {
            var oldMethod = (ReferenceMethod)Model.ReferenceMethod.Value;
            var zeroPulse = oldMethod.IsZeroPulse();

            if (Model.CurrentLimitSwitch.Value != 0)
            {
                if (zeroPulse)
                {
                    oldMethod = IsPositive ? ReferenceMethod.ZeroPulse : ReferenceMethod.ZeroPulseInverted;
                }
                else
                {
                    oldMethod = IsPositive ? ReferenceMethod.LimitSwitchRef : ReferenceMethod.LimitSwitchRefInverted;
                }
            }
            else
            {
                if (zeroPulse)
                {
                    oldMethod = IsPositive ? ReferenceMethod.ZeroPulseNegative : ReferenceMethod.ZeroPulseInvertedNegative;
                }
                else
                {
                    oldMethod = IsPositive ? ReferenceMethod.LimitSwitchRefNegative : ReferenceMethod.LimitSwitchRefInvertedNegative;
                }
            }

            Model.ReferenceMethod.Value = (int)oldMethod;
        }

        private void ReferenceMethodChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyEquals(() => Model.ReferenceMethod.Value))
            {
                var refMethod = (ReferenceMethod)Model.ReferenceMethod.Value;
                // This handler is the only place that sets IsPositive, so ApplyReferenceMethod
                // keeps the direction read from the model.
                IsPositive = refMethod.IsPositive();
            }
        }

        private void ProductDataChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyEquals(() => Model.ProductData.Motor))
            {
                // An unknown motor counts as having no absolute encoder, so the page stays
                // available.
                IsAvailable = !(Model.ProductData.Motor?.HasAbsoluteEncoder ?? false);
            }

            // Runs for every product data change, not only motor changes, so a new controller
            // series swaps the trigger list.
            SwitchDropdownList();
        }

        #endregion

        #region Overridden base methods

        protected override void OnActivated()
        {
            _service.DeactivateAllBusSystems();

            // God mode validates the page on activation without a save.
            if (Options.IsGodModeActive)
            {
                IsValidated = true;
            }
        }

        public override void Reset()
        {
            // Without god mode, the page must be saved again after a reset.
            IsValidated = Options.IsGodModeActive;
        }

        #endregion
    }
}
