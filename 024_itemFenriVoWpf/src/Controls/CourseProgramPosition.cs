/*
 * A Button for one program position that turns mouse presses, right clicks and focus changes into
 * bindable RoutedCommands, each checked with CanExecute and run with the DataContext as parameter
 * and this control as target. It also hosts a NumericTextBox from its template for inline
 * renaming. Renaming starts through RenameCommand (F3), or when a plain click on the focused
 * control that no LeftClickCommand consumed is released and a 500 ms timer then ticks; a double
 * click or losing focus stops that timer first. The static _isNavigating flag, shared by every
 * instance, marks that the next focus change came from keyboard navigation or from a right press
 * on an unselected position. OnApplyTemplate must run before any mouse or focus handler, since
 * they use the timer it creates.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;
using LanriRen.AFW.Shared;


namespace item.FenriVo.Wpf.Controls
{
    /// <summary>
    /// The template must contain a NumericTextBox named "Text": OnApplyTemplate subscribes to it
    /// without a null check, so a template without it makes that call throw.
    /// </summary>
    [TemplatePart(Name = "Text", Type = typeof(NumericTextBox))]
    public class CourseProgramPosition : Button
    {
        #region Static Attributes

        /// <summary>
        /// Shared by all instances. Arrow or Tab key presses set it, and so does a right press on
        /// an unselected position; the next OnGotFocus of whichever instance gets focus reads and
        /// clears it. Focus that reaches a selected position without either step fires no focus
        /// command.
        /// </summary>
        private static bool _isNavigating;

        #endregion Static Attributes

        #region Attributes

        /// <summary>
        /// The editable part taken from the template; it is disabled outside of renaming and is
        /// enabled and focused by BeginRenaming.
        /// </summary>
        private NumericTextBox _textBox;
        /// <summary>
        /// Delays renaming by 500 ms after a click; started on mouse-up, stopped by a further
        /// click, by losing focus or by its own tick.
        /// </summary>
        private DispatcherTimer _clickTimer;
        /// <summary>
        /// Set when a single press lands on the focused control, and consumed on mouse-up to start
        /// the rename timer.
        /// </summary>
        private bool _wasMouseLeftDown;
        /// <summary>
        /// Set when a press already ran a click command, so the matching mouse-up does not run one
        /// again; mouse-up always clears it.
        /// </summary>
        private bool _preventMouseUp;

        #endregion Attributes

        #region Static constructor

        static CourseProgramPosition()
        {
            // Only RenameCommand gets a key gesture here; all three commands are handled by the
            // per-instance bindings added in OnApplyTemplate.
            RenameCommand = new RoutedCommand("RenameCommand", typeof(CourseProgramPosition));
            RenameCommand.InputGestures.Add(new KeyGesture(Key.F3));
            ConfirmCommand = new RoutedCommand("ConfirmCommand", typeof(CourseProgramPosition));
            CancelCommand = new RoutedCommand("CancelCommand", typeof(CourseProgramPosition));
        }

        #endregion Static constructor

        #region Index DependencyProperty and commands

        public static readonly DependencyProperty IndexProperty = DependencyProperty.Register(
            "Index",
            typeof(double?),
            typeof(CourseProgramPosition));

        public static RoutedCommand RenameCommand { get; private set; }
        
        public static RoutedCommand ConfirmCommand { get; private set; }

        public static RoutedCommand CancelCommand { get; private set; }

        #endregion Index DependencyProperty and commands

        #region DependencyProperties

        public static readonly DependencyProperty IsActiveProperty = DependencyProperty.Register(
            "IsActive",
            typeof(bool),
            typeof(CourseProgramPosition));


        public static readonly DependencyProperty IsEditingProperty = DependencyProperty.Register(
            "IsEditing",
            typeof(bool),
            typeof(CourseProgramPosition));
        
        public static readonly DependencyProperty IsDuplicateProperty = DependencyProperty.Register(
            "IsDuplicate",
            typeof(bool),
            typeof(CourseProgramPosition));

        public static readonly DependencyProperty IsSelectedProperty = DependencyProperty.Register(
            "IsSelected",
            typeof(bool),
            typeof(CourseProgramPosition));

        /// <summary>
        /// The command properties below are run only after CanExecute returns true; when one is
        /// unset, the null-conditional check yields false and that action is skipped.
        /// </summary>
        public static readonly DependencyProperty LeftClickCommandProperty = DependencyProperty.Register(
            "LeftClickCommand",
            typeof(RoutedCommand),
            typeof(CourseProgramPosition));

        public static readonly DependencyProperty ControlLeftClickCommandProperty = DependencyProperty.Register(
            "ControlLeftClickCommand",
            typeof(RoutedCommand),
            typeof(CourseProgramPosition));

        public static readonly DependencyProperty RightClickCommandProperty = DependencyProperty.Register(
            "RightClickCommand",
            typeof(RoutedCommand),
            typeof(CourseProgramPosition));

        public static readonly DependencyProperty GotFocusCommandProperty = DependencyProperty.Register(
            "GotFocusCommand",
            typeof(RoutedCommand),
            typeof(CourseProgramPosition));

        public static readonly DependencyProperty GotShiftFocusCommandProperty = DependencyProperty.Register(
            "GotShiftFocusCommand",
            typeof(RoutedCommand),
            typeof(CourseProgramPosition));

        public static readonly DependencyProperty GotShiftControlFocusCommandProperty = DependencyProperty.Register(
            "GotShiftControlFocusCommand",
            typeof(RoutedCommand),
            typeof(CourseProgramPosition));


        #endregion DependencyProperties

        #region Properties

        public double? Index
        {
            get { return (double?)GetValue(IndexProperty); }
            set { SetValue(IndexProperty, value); }
        }

        public bool IsActive
        {
            get { return (bool)GetValue(IsActiveProperty); }
            set { SetValue(IsActiveProperty, value); }
        }

        public bool IsEditing
        {
            get { return (bool)GetValue(IsEditingProperty); }
            set { SetValue(IsEditingProperty, value); }
        }

        public bool IsDuplicate
        {
            get { return (bool)GetValue(IsDuplicateProperty); }
            set { SetValue(IsDuplicateProperty, value); }
        }

        public bool IsSelected
        {
            get { return (bool)GetValue(IsSelectedProperty); }
            set { SetValue(IsSelectedProperty, value); }
        }

        public RoutedCommand LeftClickCommand
        {
            get { return (RoutedCommand)GetValue(LeftClickCommandProperty); }
            set { SetValue(LeftClickCommandProperty, value); }
        }

        public RoutedCommand ControlLeftClickCommand
        {
            get { return (RoutedCommand)GetValue(ControlLeftClickCommandProperty); }
            set { SetValue(ControlLeftClickCommandProperty, value); }
        }

        public RoutedCommand RightClickCommand
        {
            get { return (RoutedCommand)GetValue(RightClickCommandProperty); }
            set { SetValue(RightClickCommandProperty, value); }
        }

        public RoutedCommand GotFocusCommand
        {
            get { return (RoutedCommand)GetValue(GotFocusCommandProperty); }
            set { SetValue(GotFocusCommandProperty, value); }
        }

        public RoutedCommand GotShiftFocusCommand
        {
            get { return (RoutedCommand)GetValue(GotShiftFocusCommandProperty); }
            set { SetValue(GotShiftFocusCommandProperty, value); }
        }

        public RoutedCommand GotShiftControlFocusCommand
        {
            get { return (RoutedCommand)GetValue(GotShiftControlFocusCommandProperty); }
            set { SetValue(GotShiftControlFocusCommandProperty, value); }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Looks up the text box, creates the click timer and binds the three commands to this
        /// instance. When the text box loses keyboard focus, renaming is confirmed and the event is
        /// marked handled so it does not bubble on to this control.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            _textBox = Template.FindName("Text", this) as NumericTextBox;
            _textBox.LostKeyboardFocus += (sender, e) =>
            {
                ConfirmRenaming();
                e.Handled = true;
            };

            _clickTimer = new DispatcherTimer();
            _clickTimer.Interval = TimeSpan.FromMilliseconds(500);
            _clickTimer.Tick += OnTimerTick;

            CommandBindings.Add(new CommandBinding(RenameCommand, (sender, e) =>
            {
                BeginRenaming();
            }));
            CommandBindings.Add(new CommandBinding(ConfirmCommand, (sender, e) =>
            {
                ConfirmRenaming();
            }));
            CommandBindings.Add(new CommandBinding(CancelCommand, (sender, e) =>
            {
                CancelRenaming();
            }));
        }

        /// <summary>
        /// Enabling must come before Focus, since a disabled element cannot take keyboard focus.
        /// </summary>
        private void BeginRenaming()
        {
            _textBox.IsEnabled = true;
            _textBox.Focus();
        }

        /// <summary>
        /// Confirming and cancelling both only disable the text box; neither restores nor saves its
        /// text here.
        /// </summary>
        private void ConfirmRenaming()
        {
            _textBox.IsEnabled = false;
        }

        private void CancelRenaming()
        {
            _textBox.IsEnabled = false;
        }

        /// <summary>
        /// The context menu opens only when this control is focused or selected; otherwise marking
        /// the event handled suppresses it.
        /// </summary>
        protected override void OnContextMenuOpening(ContextMenuEventArgs e)
        {
            e.Handled = !IsFocused && !IsSelected;
        }

        /// <summary>
        /// On an unselected position the right press first runs RightClickCommand. The flag is then
        /// set for an unselected position and cleared for a selected one, so a following OnGotFocus
        /// treats the first case like keyboard navigation.
        /// </summary>
        protected override void OnPreviewMouseRightButtonDown(MouseButtonEventArgs e)
        {
            if (!IsSelected)
            {
                if (RightClickCommand?.CanExecute(DataContext, this) ?? false)
                    RightClickCommand.Execute(DataContext, this);
            }

            _isNavigating = !IsSelected;
        }

        /// <summary>
        /// Order of checks: an Alt or Control press on an unselected position runs
        /// ControlLeftClickCommand, any other modifier stops here, and a plain press on an
        /// unselected position runs LeftClickCommand. Either run sets _preventMouseUp and skips the
        /// rename tracking below, so click-to-rename follows only a press that no command consumed.
        /// </summary>
        protected override void OnPreviewMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseLeftButtonDown(e);
            
            if (!IsSelected)
            {
                // Alt counts here but not on mouse-up, which checks for Control alone.
                if ((Keyboard.Modifiers == ModifierKeys.Alt) || (Keyboard.Modifiers == ModifierKeys.Control))
                {
                    if (ControlLeftClickCommand?.CanExecute(DataContext, this) ?? false)
                    {
                        ControlLeftClickCommand.Execute(DataContext, this);
                        _preventMouseUp = true;
                        return;
                    }
                }
            }

            if (Keyboard.Modifiers != 0)
                return;


            if (!IsSelected)
            {
                if (LeftClickCommand?.CanExecute(DataContext, this) ?? false)
                {
                    LeftClickCommand.Execute(DataContext, this);
                    _preventMouseUp = true;
                    return;
                }
            }

            // The second click in a row shouldn't count as a second click if
            // it is too shortly after the first.
            if (_wasMouseLeftDown && _clickTimer.IsEnabled)
            {
                // With the flag cleared, the matching mouse-up takes its else branch and stops the
                // timer, so no rename follows.
                _wasMouseLeftDown = false;
                _clickTimer.Stop();
            }
            // Otherwise proceed as usual.
            else if (e.ClickCount == 1 && IsFocused)
                _wasMouseLeftDown = true;
        }

        /// <summary>
        /// Unless the press already ran one, the release runs ControlLeftClickCommand with Control
        /// held or LeftClickCommand with no modifiers, here whatever IsSelected is. Then, with no
        /// modifiers, a press flagged on the focused control starts the 500 ms rename timer. Any
        /// other plain release stops the timer, such as the second release of a double click, whose
        /// press had ClickCount 2 and set no flag.
        /// </summary>
        protected override void OnPreviewMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseLeftButtonUp(e);

            if (!_preventMouseUp)
            {
                if (Keyboard.Modifiers == ModifierKeys.Control)
                {
                    if (ControlLeftClickCommand?.CanExecute(DataContext, this) ?? false)
                        ControlLeftClickCommand.Execute(DataContext, this);
                }
                else if (Keyboard.Modifiers == 0)
                {
                    if (LeftClickCommand?.CanExecute(DataContext, this) ?? false)
                        LeftClickCommand.Execute(DataContext, this);
                }
            }

            _preventMouseUp = false;

            if (Keyboard.Modifiers != 0)
                return;

            if (_wasMouseLeftDown && IsFocused)
            {
                _wasMouseLeftDown = false;
                _clickTimer.Start();
            }
            else
                _clickTimer.Stop();
        }

        /// <summary>
        /// Arrow and Tab keys mark the next focus change as navigation, which lets OnGotFocus run
        /// its commands even on a selected position.
        /// </summary>
        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            base.OnPreviewKeyDown(e);

            if (e.Key == Key.Up || e.Key == Key.Down || e.Key == Key.Left || e.Key == Key.Right || e.Key == Key.Tab)
                _isNavigating = true;
        }

        /// <summary>
        /// Runs at most one focus command, chosen by the modifiers held when focus arrives: Shift
        /// with Control runs GotShiftControlFocusCommand, Shift alone runs GotShiftFocusCommand,
        /// and no modifier runs GotFocusCommand only while navigating. Focus on a selected position
        /// outside navigation returns early; every other path clears the shared flag.
        /// </summary>
        protected override void OnGotFocus(RoutedEventArgs e)
        {
            base.OnGotFocus(e);

            // Ignore keyboard focus duplicates. Use manual navigation instead only.
            if (!_isNavigating && IsSelected)
                return;

            // HasFlag needs both Control and Shift; other keys such as Alt may also be held.
            if (Keyboard.Modifiers.HasFlag(ModifierKeys.Control | ModifierKeys.Shift))
            {
                if ((GotShiftControlFocusCommand?.CanExecute(DataContext, this) ?? false))
                    GotShiftControlFocusCommand.Execute(DataContext, this);
            }
            if (Keyboard.Modifiers == ModifierKeys.Shift)
            {
                if ((GotShiftFocusCommand?.CanExecute(DataContext, this) ?? false))
                    GotShiftFocusCommand.Execute(DataContext, this);
            }
            else if (Keyboard.Modifiers == 0 && _isNavigating)
            {
                if ((GotFocusCommand?.CanExecute(DataContext, this) ?? false))
                    GotFocusCommand.Execute(DataContext, this);
            }

            _isNavigating = false;
        }

        /// <summary>
        /// Stopping the timer keeps a pending click from starting a rename after focus has moved
        /// away.
        /// </summary>
        protected override void OnLostFocus(RoutedEventArgs e)
        {
            base.OnLostFocus(e);

            _clickTimer.Stop();
        }

        /// <summary>
        /// Stopped first so the timer fires only once per click.
        /// </summary>
        private void OnTimerTick(object sender, EventArgs e)
        {
            _clickTimer.Stop();
            BeginRenaming();
        }

        #endregion Methods
    }
}
