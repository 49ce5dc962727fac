/*
 * A TextBox label for a CourseProgramPosition. It stays read-only and unfocusable until
 * RenameCommand (F2) makes it editable, focuses it and selects all of its text. Confirming locks
 * it again and returns focus to Position; cancelling also restores the text saved when renaming
 * began; losing keyboard focus locks it without moving focus back.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;
using LanriRen.AFW.Shared;


namespace item.FenriVo.Wpf.Controls
{
    public class CourseProgramPositionLabel : TextBox
    {
        static CourseProgramPositionLabel()
        {
            // These are separate command objects from the ones CourseProgramPosition creates, even
            // though they share names and owner type, so a binding for one does not handle the
            // other; the gesture here is F2, not F3.
            RenameCommand = new RoutedCommand("RenameCommand", typeof(CourseProgramPosition));
            RenameCommand.InputGestures.Add(new KeyGesture(Key.F2));
            ConfirmCommand = new RoutedCommand("ConfirmCommand", typeof(CourseProgramPosition));
            CancelCommand = new RoutedCommand("CancelCommand", typeof(CourseProgramPosition));
        }

        public static readonly DependencyProperty PositionProperty = DependencyProperty.Register(
            "Position",
            typeof(CourseProgramPosition),
            typeof(CourseProgramPositionLabel));
        
        public CourseProgramPosition Position
        {
            get { return (CourseProgramPosition)GetValue(PositionProperty); }
            set { SetValue(PositionProperty, value); }
        }

        public static RoutedCommand RenameCommand { get; private set; }

        public static RoutedCommand ConfirmCommand { get; private set; }

        public static RoutedCommand CancelCommand { get; private set; }

        /// <summary>
        /// Saved by BeginRenaming and written back only by CancelRenaming.
        /// </summary>
        private string _previousText;

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            IsReadOnly = true;
            Focusable = false;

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
        /// keepFocus is true because focus is already moving elsewhere, and calling Position.Focus
        /// would pull it back.
        /// </summary>
        protected override void OnLostKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            e.Handled = true;
            ConfirmRenaming(true);
        }

        private void BeginRenaming()
        {
            _previousText = Text;
            IsReadOnly = false;
            Focusable = true;
            Focus();
            SelectAll();
        }

        private void ConfirmRenaming(bool keepFocus = false)
        {
            IsReadOnly = true;
            Focusable = false;

            if (!keepFocus)
                Position?.Focus();
        }

        private void CancelRenaming()
        {
            Text = _previousText;
            IsReadOnly = true;
            Focusable = false;
            Position?.Focus();
        }
    }
}
