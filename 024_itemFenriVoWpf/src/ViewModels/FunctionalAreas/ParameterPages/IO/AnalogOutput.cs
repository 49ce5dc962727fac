/*
 * Shows the analog output parameters and lets the user choose what each of the two outputs
 * reports. The usage list pairs translated labels with the code values the model stores. The page
 * listens to the model's AnalogOut0 and AnalogOut1 objects and exposes, for each output, whether
 * the fixed-voltage code is selected. Views can bind to AOUT0IsFixedVoltage and
 * AOUT1IsFixedVoltage to show the fixed-voltage setting only when it applies.
 */
using item.FenriVo.Services;
using item.FenriVo.Translation;
using System.Collections.Generic;
using System.ComponentModel;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.IO
{
    /// <summary>
    /// ViewModel AnalogOutput parameters:
    /// MC_Sollwert_Int, MC_Istwert_Int, MC_I_Soll_Int, MC_I_Ist_Int, MC_Ruhestrom_Soll_Int, MC_Ruhestrom_Ist_Int,  MC_Ausgang_Strom_Int,
    /// MC_Encoderpositiont_Int, MC_Festspannung_Int, MC_Zielposition_Int, MC_Zwschnkreis_Ungl_Pct_Int, MC_AnalogOut0_Int,
    /// MC_AnalogOut1_Int
    /// </summary>
    public class AnalogOutput : FunctionalPage
    {
        /// <summary>
        /// These flags stay false until the matching output raises a Value change, because the
        /// constructor does not read the current model values.
        /// </summary>
        private bool _AOUT0isFixedVoltage = false;
        private bool _AOUT1isFixedVoltage = false;

        private readonly IServiceInterface _service;

        /// <summary>
        /// Each entry pairs a label with a code for the usage combo box. The list order is the
        /// display order, not code order, so 0x0B and 0x0C sit between 0x02 and 0x03.
        /// </summary>
        public IEnumerable<ComboBoxEntry<uint>> OutputUsage { get; private set; }

        public bool AOUT0IsFixedVoltage
        {
            get { return _AOUT0isFixedVoltage; }
            set
            {
                _AOUT0isFixedVoltage = value;
                OnPropertyChanged(() => AOUT0IsFixedVoltage);
            }
        }

        public bool AOUT1IsFixedVoltage
        {
            get { return _AOUT1isFixedVoltage; }
            set
            {
                _AOUT1isFixedVoltage = value;
                OnPropertyChanged(() => AOUT1IsFixedVoltage);
            }
        }

        public new Models.Parameters.IO.AnalogOutput Model => (Models.Parameters.IO.AnalogOutput)base.Model;

        public AnalogOutput(IServiceInterface service) : base(service.GetAnalogOutput())
        {
            _service = service;

            OutputUsage = new List<ComboBoxEntry<uint>>
            {
                { new ComboBoxEntry<uint>(new TranslatedString("ComboBox_AnalogOutput_SpeedShould"), 0x01) },
                { new ComboBoxEntry<uint>(new TranslatedString("ComboBox_AnalogOutput_SpeedIs"), 0x02) },
                { new ComboBoxEntry<uint>(new TranslatedString("ComboBox_AnalogOutput_PositionShould"), 0x0B) },
                { new ComboBoxEntry<uint>(new TranslatedString("ComboBox_AnalogOutput_PositionIs"), 0x0C) },
                { new ComboBoxEntry<uint>(new TranslatedString("ComboBox_AnalogOutput_ActiveCurrentShould"), 0x03) },
                { new ComboBoxEntry<uint>(new TranslatedString("ComboBox_AnalogOutput_ActiveCurrentIs"), 0x04) },
                { new ComboBoxEntry<uint>(new TranslatedString("ComboBox_AnalogOutput_IdleCurrentShould"), 0x05) },
                { new ComboBoxEntry<uint>(new TranslatedString("ComboBox_AnalogOutput_IdleCurrentIs"), 0x06) },
                { new ComboBoxEntry<uint>(new TranslatedString("ComboBox_AnalogOutput_PhaseCurrent"), 0x07) },
                { new ComboBoxEntry<uint>(new TranslatedString("ComboBox_AnalogOutput_RotorPosition"), 0x08) },
                { new ComboBoxEntry<uint>(new TranslatedString("ComboBox_AnalogOutput_IntermediateCircuitVoltage"), 0x0D) },
                { new ComboBoxEntry<uint>(new TranslatedString("ComboBox_AnalogOutput_FixedVoltage"), 0x09) },
            };

            // Subscribing here ties both flags to later model changes, and the model objects keep
            // this page reachable through the handler delegates.
            Model.AnalogOut0.PropertyChanged += AnalogOut0_PropertyChanged;
            Model.AnalogOut1.PropertyChanged += AnalogOut1_PropertyChanged;

            Title = new TranslatedString("Title_AnalogOutput");
            HelpSearchKey = "Help_AnalogOutput";
            HelpResource = "IoAnalogOutputHelp";
        }

        private void AnalogOut0_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Other notifications from the output object are ignored, since only a new Value can
            // change the selected usage.
            if (e.PropertyName == "Value")
            {
                // 9 is the code of the FixedVoltage entry in OutputUsage. Choosing that entry sets
                // the flag, and any other code, such as 0x0D, clears it.
                AOUT0IsFixedVoltage = ((Models.DataObjects.NumericalData<uint>)Model.AnalogOut0).Value == 9; // Fixed Voltage
            }
        }

        private void AnalogOut1_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "Value")
            {
                // This is the same fixed-voltage test as for output 0, applied to AnalogOut1.
                AOUT1IsFixedVoltage = ((Models.DataObjects.NumericalData<uint>)Model.AnalogOut1).Value == 9; // Fixed Voltage
            }
        }
    }
}
