/*
 * Code-behind for the control that edits DVH metric rows. It shows the dose unit in a label and
 * colours text boxes by whether their content parses with InputValidator. Objective boxes must
 * parse in one of two forms, while goal and must boxes may be blank or must parse as a limit. The
 * internal validity methods are also called by the view model to check whole rows.
 */
namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Media;
    using System.Windows.Input;

    using CYNOTEC.TPS.Common.Model.Types;
    using DvhMetrics;

    /// <summary>
    /// Interaction logic for CalculateDvhMetricsTable.xaml
    /// </summary>
    public partial class DvhMetricsTable : UserControl
    {
        private const string UsedDoseUnitText = "Used dose unit in Eclipse:";
        private readonly InputValidator m_inputValidator;
        private readonly SolidColorBrush m_validColorBrush;
        private readonly SolidColorBrush m_invalidColorBrush;
        private DoseValue.DoseUnit m_eclipseDoseUnit;

        /// <summary>
        /// The label and the validator both take the unit given here; the highlight brush for
        /// rejected input is built once.
        /// </summary>
        public DvhMetricsTable(DoseValue.DoseUnit eclipseDoseUnit)
        {
            InitializeComponent();
            this.m_eclipseDoseUnit = eclipseDoseUnit;
            this.UsedDoseUnitInEclipse.Content = UsedDoseUnitText + " " + this.EclipseDoseUnit;
            m_inputValidator = new InputValidator(EclipseDoseUnit);
            m_invalidColorBrush = new SolidColorBrush(Color.FromRgb(255, 159, 0));
            m_validColorBrush = Brushes.White;
        }


        private void ValidateDvhObjectiveInput(object sender, RoutedEventArgs e)
        {
            var textBox = sender as TextBox;
            if (textBox == null)
            {
                return;
            }

            textBox.Background = IsDvhObjectiveInputValid(textBox.Text)
                ? m_validColorBrush
                : m_invalidColorBrush;
        }

        private void ValidateEvaluatorInput(object sender, KeyboardFocusChangedEventArgs e)
        {
            var textBox = sender as TextBox;
            if (textBox == null)
            {
                return;
            }

            // Blank text is shown white and treated as valid, matching IsEvaluatorInputValid.
            if (String.IsNullOrWhiteSpace(textBox.Text))
            {
                textBox.Background = Brushes.White;
                return;
            }

            textBox.Background = IsEvaluatorInputValid(textBox.Text)
                   ? m_validColorBrush
                   : m_invalidColorBrush;
        }

        /// <summary>
        /// Blank or whitespace text counts as valid, so goal and must are optional; anything else
        /// must parse as a limit.
        /// </summary>
        internal bool IsEvaluatorInputValid(String inputText)
        {
            if (String.IsNullOrWhiteSpace(inputText))
            {
                return true;
            }
            return m_inputValidator.GetDvhLimit(inputText).HasValue; 
        }

        /// <summary>
        /// Tries the form with an evaluation point first, then the form without.
        /// </summary>
        internal bool IsDvhObjectiveInputValid(String inputText)
        {
            if (m_inputValidator.GetDvhMetric(inputText).HasValue)
            {
                return true;
            }
            if (m_inputValidator.GetDvhMetricWithoutEvalPoint(inputText).HasValue)
            {
                return true;
            }
            return false;
        }

        internal DoseValue.DoseUnit EclipseDoseUnit
        {
            get
            {
                return this.m_eclipseDoseUnit;
            }
            set
            {
                // Updates only the label; m_inputValidator keeps the unit passed to the
                // constructor.
                this.m_eclipseDoseUnit = value;
                this.UsedDoseUnitInEclipse.Content = UsedDoseUnitText + " " + value;
            }
        }
    }
}
