/*
 * Maps the model's encoder and resolver parameters onto simpler page properties and writes user
 * edits back. Model change handlers set the page properties, and the overridden OnPropertyChanged
 * turns each page property change into model writes. A value therefore often makes a round trip,
 * and the setters' change checks stop it from cycling. Bit flags in SyncModus and X10Modus become
 * enum values, each resolver numerator is split into a signed value and a Reverse sign flag, and
 * the encoder line count becomes increments per turn.
 */
using item.ControllerCore;
using item.FenriVo.Models.Parameters.Motor;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using System.ComponentModel;
using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Motor
{
    /// <summary>
    /// ViewModel AngleTransmitter parameters:
    /// POS_DRIFT, POS_RANGE, Pos_TIMER, X2b_Enable, X10_Enable, ResolverLineCount, TranslationGear@SlaveEncoder, 
    /// EncoderLineIncrement, ConfigListIn0, ConfigListIn1, ConfigListIn4, ResLgnlPolPaar, Z_Mode, EncoderLines,
    /// TranslationGear.Ratio, SyncModus, PosTransferConstant, BiSSConfig, ResolverNumerator_X2A, Evaluation_X2A,
    /// Reference_X2A, ResolverNumerator_X2B, Evaluation_X2B, Reference_X2B, X10_Modus, ResolverNumerator_X10, 
    /// ResolverDenominator_X10, Evaluation_X10, Reference_X10, X10_Paar, X10_REF_OFFSET, GetX10AD
    /// </summary>
    public class AngleTransmitter : FunctionalPage
    {
        private X10Modus _X10Modus;
        public X10Modus X10Modus
        {
            get { return _X10Modus; }
            set
            {
                // The setter assigns first and then compares the old value with the new one, so a
                // notification is raised only on a real change. The other setters use the same
                // check, and it is what ends the round trip between model and page.
                if (_X10Modus != (_X10Modus = value))
                {
                    OnPropertyChanged(() => X10Modus);
                }
            }
        }

        private SyncModus _SyncModus;
        public SyncModus SyncModus
        {
            get { return _SyncModus; }
            set
            {
                if (_SyncModus != (_SyncModus = value))
                {
                    OnPropertyChanged(() => SyncModus);
                }
            }
        }

        /// <summary>
        /// This value is set only in EncoderLinesChanged, and nothing writes it back to the model.
        /// </summary>
        private uint _IncrementsPerTurn;
        public uint IncrementsPerTurn
        {
            get { return _IncrementsPerTurn; }
            set
            {
                if (_IncrementsPerTurn != (_IncrementsPerTurn = value))
                {
                    OnPropertyChanged(() => IncrementsPerTurn);
                }
            }
        }

        /// <summary>
        /// The numerator fields hold the signed value shown to the user. The constructor and
        /// ResolverNumeratorChanged keep them in step with the model, and OnPropertyChanged writes
        /// user edits back.
        /// </summary>
        private int _numerator_x2a;
        public int Numerator_X2A
        {
            get { return _numerator_x2a; }
            set
            {
                if (_numerator_x2a != (_numerator_x2a = value))
                {
                    OnPropertyChanged(() => Numerator_X2A);
                }
            }
        }

        /// <summary>
        /// Each Reverse flag mirrors the sign of the matching model numerator. Toggling one flips
        /// the sign of the model value and keeps its magnitude.
        /// </summary>
        private bool _reverse_x2a;
        public bool Reverse_X2A
        {
            get { return _reverse_x2a; }
            set
            {
                if (_reverse_x2a != (_reverse_x2a = value))
                {
                    OnPropertyChanged(() => Reverse_X2A);
                }
            }
        }

        private int _numerator_x2b;
        public int Numerator_X2B
        {
            get { return _numerator_x2b; }
            set
            {
                if (_numerator_x2b != (_numerator_x2b = value))
                {
                    OnPropertyChanged(() => Numerator_X2B);
                }
            }
        }

        private bool _reverse_x2b;
        public bool Reverse_X2B
        {
            get { return _reverse_x2b; }
            set
            {
                if (_reverse_x2b != (_reverse_x2b = value))
                {
                    OnPropertyChanged(() => Reverse_X2B);
                }
            }
        }

        private int _numerator_x10;
        public int Numerator_X10
        {
            get { return _numerator_x10; }
            set
            {
                if (_numerator_x10 != (_numerator_x10 = value))
                {
                    OnPropertyChanged(() => Numerator_X10);
                }
            }
        }

        private bool _reverse_x10;
        public bool Reverse_X10
        {
            get { return _reverse_x10; }
            set
            {
                if (_reverse_x10 != (_reverse_x10 = value))
                {
                    OnPropertyChanged(() => Reverse_X10);
                }
            }
        }

        public new Models.Parameters.Motor.AngleTransmitter Model => (Models.Parameters.Motor.AngleTransmitter)base.Model;

        public AngleTransmitter(IServiceInterface service) : base(service.GetAngleTransmitter())
        {
            this.VisibilityMode = VisibilityMode.Expert;

            Title = new TranslatedString("Title_AngleTransmitter");
            HelpSearchKey = "Help_AngleTransmitter";
            HelpResource = "MotorAngleTransmitterHelp";

            // The numerator fields and reverse flags start from the model values. Handlers are
            // attached afterwards, so any write this causes does not come back through
            // ResolverNumeratorChanged.
            _numerator_x2a = Model.ResolverNumerator_X2A.Value;
            _numerator_x2b = Model.ResolverNumerator_X2B.Value;
            _numerator_x10 = Model.ResolverNumerator_X10.Value;
            // Setting Reverse goes through OnPropertyChanged, which writes -|value| back to the
            // model. For a negative value such as -4 the result is -4 again, so the model keeps
            // its value.
            Reverse_X2A = (Model.ResolverNumerator_X2A.Value < 0);
            Reverse_X2B = (Model.ResolverNumerator_X2B.Value < 0);
            Reverse_X10 = (Model.ResolverNumerator_X10.Value < 0);


            // All three numerators share one handler, which tells them apart by sender.
            Model.ResolverNumerator_X2A.PropertyChanged += ResolverNumeratorChanged;
            Model.ResolverNumerator_X2B.PropertyChanged += ResolverNumeratorChanged;
            Model.ResolverNumerator_X10.PropertyChanged += ResolverNumeratorChanged;

            Model.X10Modus.PropertyChanged += X10ModusChanged;

            // These two handlers react to any property notification of their objects, not only to
            // Value.
            Model.EncoderLines.PropertyChanged += EncoderLinesChanged;
            Model.SyncModus.PropertyChanged += SyncModusChanged;
        }

        private void SyncModusChanged(object sender, PropertyChangedEventArgs e)
        {
            // When Values[0] is off the result is NONE, whatever Values[1] holds. When Values[0]
            // is on, Values[1] chooses SINCOS_INCREMENTAL over INCREMENTAL. This is the inverse of
            // the SyncModus branch in OnPropertyChanged.
            if (!Model.SyncModus.Values[0])
            {
                SyncModus = SyncModus.NONE;
                return;
            }

            if (Model.SyncModus.Values[1])
            {
                SyncModus = SyncModus.SINCOS_INCREMENTAL;
                return;
            }

            SyncModus = SyncModus.INCREMENTAL;
        }

        private void EncoderLinesChanged(object sender, PropertyChangedEventArgs e)
        {
            // There are four increments per encoder line, so 1024 lines give 4096 increments per
            // turn.
            IncrementsPerTurn = Model.EncoderLines.Value * 4;
        }

        private void X10ModusChanged(object sender, PropertyChangedEventArgs e)
        {
            // Values[12] is tested first, so when bits 12 and 13 are both set the page shows PEAK.
            // When neither is set the result is OFF.
            if (Model.X10Modus.Values[12])
            {
                X10Modus = X10Modus.PEAK;
                return;
            }

            if (Model.X10Modus.Values[13])
            {
                X10Modus = X10Modus.INDUCTIVE_PEAK;
                return;
            }

            X10Modus = X10Modus.OFF;
        }

        /// <summary>
        /// This runs for every property of the page and turns page edits into model writes. The
        /// base call at the end raises the notification in every case, including the branches that
        /// changed nothing.
        /// </summary>
        protected override void OnPropertyChanged(PropertyName property)
        {
            /* Resolver account */
            if (property.Equals(() => Numerator_X2A))
            {
                // For an int this range holds only 0, so a zero numerator is refused. The field
                // silently takes back the model value, and the base notification then makes the
                // view re-read it; for example, entering 0 while the model holds 5 shows 5 again.
                if ((Numerator_X2A > -1) && (Numerator_X2A < 1))
                {
                    _numerator_x2a = Model.ResolverNumerator_X2A.Value;
                }
                else
                {
                    // Writing the model raises its Value change, and ResolverNumeratorChanged then
                    // sets Reverse_X2A from the new sign; for example, entering -3 turns
                    // Reverse_X2A on.
                    Model.ResolverNumerator_X2A.Value = Numerator_X2A;
                }
            }
            else if (property.Equals(() => Reverse_X2A))
            {
                // This keeps the magnitude and applies the flag's sign. With the model at 5,
                // turning Reverse on writes -5, which comes back through ResolverNumeratorChanged
                // into Numerator_X2A.
                Model.ResolverNumerator_X2A.Value = (Reverse_X2A ? -1 : 1) * System.Math.Abs(Model.ResolverNumerator_X2A.Value);
            }
            else if (property.Equals(() => Numerator_X2B))
            {
                // X2B follows the same rule as X2A: zero takes back the model value, and any other
                // value is written to the model.
                if ((Numerator_X2B > -1) && (Numerator_X2B < 1))
                {
                    _numerator_x2b = Model.ResolverNumerator_X2B.Value;
                }
                else
                {
                    Model.ResolverNumerator_X2B.Value = Numerator_X2B;
                }
            }
            else if (property.Equals(() => Reverse_X2B))
            {
                Model.ResolverNumerator_X2B.Value = (Reverse_X2B ? -1 : 1) * System.Math.Abs(Model.ResolverNumerator_X2B.Value);
            }
            else if (property.Equals(() => Numerator_X10))
            {
                // X10 follows the same rule: zero takes back the model value, and any other value
                // is written to the model.
                if ((Numerator_X10 > -1) && (Numerator_X10 < 1))
                {
                    _numerator_x10 = Model.ResolverNumerator_X10.Value;
                }
                else
                {
                    Model.ResolverNumerator_X10.Value = Numerator_X10;
                }
            }
            else if (property.Equals(() => Reverse_X10))
            {
                Model.ResolverNumerator_X10.Value = (Reverse_X10 ? -1 : 1) * System.Math.Abs(Model.ResolverNumerator_X10.Value);
            }

            else if (property.Equals(() => SyncModus))
            {
                // Both bits are written so the model matches the mapping read in SyncModusChanged.
                // An enum value outside these three cases writes nothing.
                switch (SyncModus)
                {
                    case SyncModus.NONE:
                        Model.SyncModus.Values[0] = false;
                        Model.SyncModus.Values[1] = false;
                        break;
                    case SyncModus.INCREMENTAL:
                        Model.SyncModus.Values[0] = true;
                        Model.SyncModus.Values[1] = false;
                        break;
                    case SyncModus.SINCOS_INCREMENTAL:
                        Model.SyncModus.Values[0] = true;
                        Model.SyncModus.Values[1] = true;
                        break;
                }
            }

            else if (property.Equals(() => X10Modus))
            {
                // At most one of bits 12 and 13 is set, matching the reading in X10ModusChanged.
                // The object's other bits are left as they are.
                switch (X10Modus)
                {
                    case X10Modus.INDUCTIVE_PEAK:
                        Model.X10Modus.Values[12] = false;
                        Model.X10Modus.Values[13] = true;
                        break;
                    case X10Modus.OFF:
                        Model.X10Modus.Values[12] = false;
                        Model.X10Modus.Values[13] = false;
                        break;
                    case X10Modus.PEAK:
                        Model.X10Modus.Values[12] = true;
                        Model.X10Modus.Values[13] = false;
                        break;
                }
            }

            base.OnPropertyChanged(property);
        }

        private void ResolverNumeratorChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only Value changes matter here; other notifications from the numerator objects are
            // ignored.
            if (e.PropertyName != "Value")
            {
                return;
            }

            if (sender == Model.ResolverNumerator_X2A)
            {
                // Numerator is set before Reverse so the flag follows the value just taken. When
                // the setters see no change they raise nothing, and the round trip ends there.
                Numerator_X2A = Model.ResolverNumerator_X2A.Value;
                Reverse_X2A = (Model.ResolverNumerator_X2A.Value < 0);
            }
            else if (sender == Model.ResolverNumerator_X2B)
            {
                Numerator_X2B = Model.ResolverNumerator_X2B.Value;
                Reverse_X2B = (Model.ResolverNumerator_X2B.Value < 0);
            }
            else if (sender == Model.ResolverNumerator_X10)
            {
                Numerator_X10 = Model.ResolverNumerator_X10.Value;
                Reverse_X10 = (Model.ResolverNumerator_X10.Value < 0);
            }
        }
    }
}
