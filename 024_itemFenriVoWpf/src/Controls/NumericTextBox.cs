/*
 * Implements a numeric entry control around a templated TextBox, bound two-way to a nullable
 * double Value. Keystrokes and pastes are screened before they reach the TextBox, and its
 * TextChanged handler trims digits past Accuracy. Typed text is committed to Value only on Return
 * or loss of focus, through ParseTextBox, which clamps to Minimum and Maximum unless
 * AllowInvalidValues is set. The arrow keys step the value by Increment. Every Value change
 * reformats the text, recomputes IsValid and raises ValueChanged; the TextBox and its handlers
 * exist only after OnApplyTemplate.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;

namespace item.FenriVo.Wpf.Controls
{
    [TemplatePart(Name = "PART_TextHost", Type = typeof(TextBox))]
    public class NumericTextBox : Control
    {
        /// <summary>
        /// Two-way by default, so commits from the text reach the bound source; its callback drives
        /// reformatting, validation and ValueChanged.
        /// </summary>
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(nameof(Value), typeof(double?),
            typeof(NumericTextBox), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                valueChangedCallBack));

        public static readonly DependencyProperty IsReadOnlyProperty = DependencyProperty.Register
            (nameof(IsReadOnly), typeof(bool), typeof(NumericTextBox));

        public static readonly DependencyProperty IsValidProperty = DependencyProperty.Register(nameof(IsValid),
            typeof(bool), typeof(NumericTextBox));

        public static readonly DependencyProperty UnitProperty = DependencyProperty.Register(nameof(Unit),
            typeof(string), typeof(NumericTextBox));

        /// <summary>
        /// Defaults to the full double range, so no clamping happens until limits are set.
        /// </summary>
        public static readonly DependencyProperty MinimumProperty = DependencyProperty.Register(nameof(Minimum), typeof(double),
            typeof(NumericTextBox), new UIPropertyMetadata(double.MinValue, limitsChangedCallback));

        public static readonly DependencyProperty MaximumProperty = DependencyProperty.Register(nameof(Maximum), typeof(double),
            typeof(NumericTextBox), new UIPropertyMetadata(double.MaxValue, limitsChangedCallback));

        /// <summary>
        /// Number of decimals shown and accepted; it also sets the default Increment and the
        /// tolerance used in Validate.
        /// </summary>
        public static readonly DependencyProperty AccuracyProperty = DependencyProperty.Register(nameof(Accuracy), typeof(int),
            typeof(NumericTextBox), new UIPropertyMetadata(0, accuracyChangedCallback));

        /// <summary>
        /// Nullable so that an unset increment falls back to one unit of the last shown decimal.
        /// </summary>
        public static readonly DependencyProperty IncrementProperty = DependencyProperty.Register(nameof(Increment), typeof(double?),
            typeof(NumericTextBox));

        public static readonly DependencyProperty AllowInvalidValuesProperty = DependencyProperty.Register(
            nameof(AllowInvalidValues), typeof(bool), typeof(NumericTextBox), new FrameworkPropertyMetadata(false));

        public static readonly DependencyProperty AutoTraversalProperty = DependencyProperty.Register(nameof(AutoTraversal),
            typeof(bool), typeof(NumericTextBox), new FrameworkPropertyMetadata(true));

        public static RoutedCommand UpCommand = new RoutedCommand("NumericTextBox.UpCommand", typeof(NumericTextBox));
        public static RoutedCommand DownCommand = new RoutedCommand("NumericTextBox.DownCommand", typeof(NumericTextBox));

        /// <summary>
        /// Read once from the current culture when the type is initialised, so later culture
        /// changes aren't picked up.
        /// </summary>
        private static readonly string decimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
        /// <summary>
        /// A doubled separator appears when the user types a separator right next to the existing
        /// one; input handling collapses it back to one.
        /// </summary>
        private static readonly string separatorGlitch = decimalSeparator + decimalSeparator;

        public TextBox TextBox { get; private set; }
        private bool isTextChanged;

        public bool IsValid
        {
            get => (bool)GetValue(IsValidProperty);
            set => SetValue(IsValidProperty, value);
        }

        public double Minimum
        {
            get => (double)GetValue(MinimumProperty);
            set => SetValue(MinimumProperty, value);
        }

        public bool IsReadOnly
        {
            get => (bool)GetValue(IsReadOnlyProperty);
            set => SetValue(IsReadOnlyProperty, value);
        }

        public double Maximum
        {
            get => (double)GetValue(MaximumProperty);
            set => SetValue(MaximumProperty, value);
        }

        public double? Value
        {
            get => (double?)GetValue(ValueProperty);
            set => SetValue(ValueProperty, value);
        }

        public string Unit
        {
            get => (string)GetValue(UnitProperty);
            set => SetValue(UnitProperty, value);
        }

        public int Accuracy
        {
            get => (int)GetValue(AccuracyProperty);
            set => SetValue(AccuracyProperty, value);
        }

        protected string FormatString
        {
            get
            {
                // With Accuracy 2, 10^2 prints as "100" and each '1' becomes "#,0.", giving
                // "#,0.00": grouped thousands and exactly two decimals.
                if (Accuracy > 0)
                {
                    var zeros = Math.Pow(10, Accuracy).ToString();
                    return zeros.Replace("1", "#,0.");
                }
                return "#0";
            }
        }

        public double Increment
        {
            get
            {
                var increment = (double?)GetValue(IncrementProperty);
                // An unset increment steps by the smallest shown decimal, e.g. Accuracy 2 gives
                // 0.01 and Accuracy 0 gives 1.
                return increment ?? Math.Pow(10, -Accuracy);
            }
            set => SetValue(IncrementProperty, value);
        }
        public event EventHandler ValueChanged;
        public bool AllowInvalidValues
        {
            get => (bool)GetValue(AllowInvalidValuesProperty);
            set => SetValue(AllowInvalidValuesProperty, value);
        }

        public bool AutoTraversal
        {
            get => (bool)GetValue(AutoTraversalProperty);
            set => SetValue(AutoTraversalProperty, value);
        }

        private static void valueChangedCallBack(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            var numericTextBox = (NumericTextBox)sender;
            // Runs after every change, whether it comes from the binding or from the control, so
            // the text mirrors the stored value.
            numericTextBox.AdjustOutput();
            numericTextBox.Validate();
            numericTextBox.OnValueChanged(numericTextBox.Value.GetValueOrDefault());
        }
        private static void limitsChangedCallback(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            var numericTextBox = (NumericTextBox)sender;
            // Re-reading the bound source doesn't clamp an existing value to the new limits, so
            // Validate reports whether it now lies outside them.
            numericTextBox.RefreshValue();
            numericTextBox.Validate();
        }

        private static void accuracyChangedCallback(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            var numericTextBox = (NumericTextBox)sender;
            // Only the text is reformatted; Value keeps its full precision.
            numericTextBox.AdjustTextFormat();
        }

        public NumericTextBox()
        {
            // Pastes bubble up from the inner TextBox to this handler.
            DataObject.AddPastingHandler(this, OnTextBoxPaste);
            // Value starts null and Validate counts null as valid, so IsValid begins true.
            Validate();
        }

        private void SetValue(double? newValue)
        {
            // A read-only control ignores every commit and every step.
            if (IsReadOnly) return;

            // Without AllowInvalidValues the value is clamped: with Minimum 0 and Maximum 10, 12
            // becomes 10 and -3 becomes 0. Null fails both comparisons and is stored as null.
            if (AllowInvalidValues)
                Value = newValue;
            else if (newValue < Minimum)
                Value = Minimum;
            else if (newValue > Maximum)
                Value = Maximum;
            else
                Value = newValue;

            // Reformats even when Value didn't change, because the property callback wouldn't run
            // then and the text would keep the raw input.
            AdjustTextFormat();
        }

        private double? ParseValue()
        {
            // Rebuilds the text the current Value would display, so unedited text returns the
            // exact Value rather than its rounded display form.
            var textToParse = Value == null ? string.Empty : Math.Round(Value.Value, Accuracy, MidpointRounding.AwayFromZero).ToString(FormatString);

            double parsedValue;
            // Text that fails to parse, including empty text, leaves the current Value in place.
            if (textToParse != TextBox.Text && double.TryParse(TextBox.Text, out parsedValue))
                return parsedValue;
            return Value;
        }

        private void RefreshValue()
        {
            var expression = BindingOperations.GetBindingExpression(this, ValueProperty);
            // Only a bound Value is refreshed; a locally set Value is left untouched.
            if (expression?.ParentBinding != null)
                expression.UpdateTarget();
        }

        private void AdjustOutput()
        {
            AdjustTextFormat();
        }

        private void AdjustTextFormat()
        {
            if (TextBox != null)
            {
                // Replacing Text would reset the caret, so its position is saved and restored.
                var selectionStart = TextBox.SelectionStart;
                TextBox.Text = Value == null ? string.Empty : Math.Round(Value.Value, Accuracy, MidpointRounding.AwayFromZero).ToString(FormatString);
                TextBox.SelectionStart = selectionStart;
            }
        }

        private void ParseTextBox()
        {
            if (IsReadOnly)
                return;
            var parsedValue = ParseValue();
            // When the value is unchanged the text is still rewritten, e.g. "5." with Value 5
            // becomes "5.00" at Accuracy 2.
            if (parsedValue != Value)
                SetValue(parsedValue);
            else
                AdjustTextFormat();
        }

        private void IncreaseValue()
        {
            if (IsReadOnly)
                return;
            var parsedValue = ParseValue();
            var increment = Increment;
            // A null Value stays null; otherwise, with Accuracy 1 and text "1.5", the new value is
            // 1.6 before clamping.
            var newValue = parsedValue == null ? (double?)null : (parsedValue.Value + increment);
            SetValue(newValue);
        }

        private void DecreaseValue()
        {
            if (IsReadOnly) return;
            var parsedValue = ParseValue();
            var increment = Increment;
            var newValue = parsedValue == null ? (double?)null : (parsedValue.Value - increment);
            SetValue(newValue);
        }

        private void Validate()
        {
            // The tolerance is half a unit one decimal below the shown accuracy, e.g. 0.0005 for
            // Accuracy 2, so a value may pass a limit by less than that and still be valid. Null
            // is always valid: comparisons with null are false, and the last clause catches it.
            var delta = Math.Pow(10, -1 - Accuracy) / 2;
            IsValid = (Value > Minimum - delta) && (Value < Maximum + delta) || (Value == null);
        }

        protected override void OnPreviewTextInput(TextCompositionEventArgs e)
        {
            var input = e.Text;
            // Predicts the text the TextBox would hold once this input replaces the selection.
            // This control sees the tunnelling event before the TextBox, so marking it handled
            // keeps the input out.
            var currentTextBeforeSelection = TextBox.Text.Remove(TextBox.SelectionStart, TextBox.SelectionLength);
            var newText = currentTextBeforeSelection.Insert(TextBox.SelectionStart, input); // current text with new input 

            var isValidInput = true;

            // Typing a separator with the caret just before the existing one would double it;
            // collapsing the pair here lets the check accept it, and OnTextBoxChanged collapses
            // the real pair afterwards.
            if (currentTextBeforeSelection.Contains(decimalSeparator) && TextBox.SelectionStart == currentTextBeforeSelection.IndexOf(decimalSeparator))
                newText = newText.Replace(separatorGlitch, decimalSeparator);

            double newValue;
            if (double.TryParse(newText, out newValue))
            {
                // Rejects edits that only add or remove leading zeros: typing 0 in front of "5"
                // gives "05", which trims to the same "5". A first character or a separator passes
                // this check.
                isValidInput &= currentTextBeforeSelection == string.Empty ||
                                newText.TrimStart('0') != currentTextBeforeSelection.TrimStart('0') || input == decimalSeparator;
                isValidInput &= !newText.Contains(decimalSeparator) || Accuracy > 0; // The validation as above does not work if we are just about to enter the first decimal after zero decimals
            }
            else
            {
                // Unparseable text is rejected unless it is a lone minus sign, which starts a
                // negative number.
                isValidInput &= newText == "-"; // The minus is an exception
            }

            if (isValidInput)
                isTextChanged = true;

            // Handled input never reaches the TextBox.
            e.Handled = !isValidInput;
            base.OnPreviewTextInput(e);
        }

        private void OnTextBoxChanged(object sender, TextChangedEventArgs e)
        {
            var selectionStart = TextBox.SelectionStart;
            // Collapses a doubled separator, then cuts digits past Accuracy. With Accuracy 2,
            // "3.14159" has its separator at index 1, so it is cut to 1 + 2 + 1 = 4 characters,
            // giving "3.14". Text without a separator isn't shortened.
            TextBox.Text = TextBox.Text.Replace(separatorGlitch, decimalSeparator);
            var indexOfSeparator = TextBox.Text.Contains(decimalSeparator) ? TextBox.Text.IndexOf(decimalSeparator) : TextBox.Text.Length;
            var maxIndex = Math.Min(indexOfSeparator + Accuracy + 1, TextBox.Text.Length);
            TextBox.Text = TextBox.Text.Substring(0, maxIndex);
            TextBox.SelectionStart = selectionStart;
        }

        protected override void OnLostKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            // Focus moving into the inner TextBox is no real loss of focus for this control, so
            // the event is stopped.
            if (e.NewFocus == TextBox)
                e.Handled = true;
        }

        protected override void OnGotKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            // Forwards focus to the template's TextBox, so this depends on the template having
            // been applied.
            TextBox.Focus();
        }

        /// <summary>
        /// Set by a mouse press just before the TextBox gains focus, to tell focus by click from
        /// focus by keyboard.
        /// </summary>
        private bool _wasClicked;

        private void OnTextBoxGotFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            // Coming back from a context menu or one of its items keeps the existing selection.
            // Otherwise keyboard focus selects all the text and click focus clears the selection.
            if (!(e.OldFocus is ContextMenu) && !(e.OldFocus is MenuItem))
            {
                if (_wasClicked)
                    TextBox.Select(0, 0);
                else
                    TextBox.SelectAll();
            }
            _wasClicked = false;
        }

        private void OnTextBoxLostFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            // Opening the context menu must not commit half-typed text.
            if (e.NewFocus is ContextMenu)
            {
                e.Handled = true;
                return;
            }
            ParseTextBox();
        }

        private void OnTextBoxPreviewKeyDown(object sender, KeyEventArgs e)
        {
            switch (e.Key)
            {
                // Spaces are never valid in a number.
                case Key.Space:
                    e.Handled = true;
                    break;
                case Key.Escape:
                    // Discards the edit by rewriting the text from the current Value.
                    AdjustOutput();
                    TextBox.SelectAll();
                    isTextChanged = false;
                    break;
                case Key.Return:
                    // Commits before moving on, so the lost-focus parse that follows finds the
                    // text already matching Value.
                    ParseTextBox();
                    if (AutoTraversal)
                    {
                        TextBox.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                        e.Handled = true;
                    }
                    break;
                case Key.Up:
                    IncreaseValue();
                    e.Handled = true;
                    break;
                case Key.Down:
                    DecreaseValue();
                    e.Handled = true;
                    break;
            }
        }

        private void OnTextBoxPreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            _wasClicked = true;
        }

        private void OnTextBoxPreviewMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            TextBox.SelectAll();
            e.Handled = true;
        }

        /// <summary>
        /// Accepts a paste only when the resulting text parses as a double; data that isn't text,
        /// or text that doesn't parse, cancels it. The leading-zero and Accuracy checks used for
        /// typing don't apply here, though OnTextBoxChanged still trims extra decimals.
        /// </summary>
        private void OnTextBoxPaste(object sender, DataObjectPastingEventArgs e)
        {
            if (e.DataObject.GetDataPresent(typeof(string)))
            {
                var pasteText = (string)e.DataObject.GetData(typeof(string));
                var currentTextBeforeSelection = TextBox.Text.Remove(TextBox.SelectionStart, TextBox.SelectionLength);
                var newText = currentTextBeforeSelection.Insert(TextBox.SelectionStart, pasteText);

                double newValue;
                if (double.TryParse(newText, out newValue))
                {
                    isTextChanged = true;
                    return;
                }
            }
            e.CancelCommand();
        }

        public override void OnApplyTemplate()
        {
            // Handlers are attached only to the TextBox found here; if the template lacks
            // PART_TextHost, nothing is wired.
            TextBox = Template.FindName("PART_TextHost", this) as TextBox;

            if (TextBox != null)
            {
                TextBox.PreviewMouseDoubleClick += OnTextBoxPreviewMouseDoubleClick;
                TextBox.PreviewMouseDown += OnTextBoxPreviewMouseDown;
                TextBox.PreviewKeyDown += OnTextBoxPreviewKeyDown;
                TextBox.TextChanged += OnTextBoxChanged;
                TextBox.GotKeyboardFocus += OnTextBoxGotFocus;
                TextBox.LostKeyboardFocus += OnTextBoxLostFocus;
                // Shows the current Value in the new TextBox.
                AdjustOutput();
            }

            base.OnApplyTemplate();
        }

        private void OnValueChanged(double newValue)
        {
            // Value changes made while the control is read-only, such as ones from a binding,
            // raise no ValueChanged.
            if (!IsReadOnly)
                ValueChanged?.Invoke(this, new EventArgs());
        }

    }
}
