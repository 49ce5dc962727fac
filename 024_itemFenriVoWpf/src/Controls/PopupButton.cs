/*
 * Builds a button that opens its template's popup. When IsFullScreen is set, it instead moves the
 * popup Border's child into the single PopupContainer. The button's Click or TouchDown opens it.
 * CloseCommand, Escape on the container, or a mouse-up on the full-screen host closes it. _content
 * is the shared state: it holds the moved element and is non-null exactly while the content is
 * borrowed, which is how Close picks the path to undo.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;

namespace item.FenriVo.Wpf.Controls
{
    [TemplatePart(Name = "PART_Popup", Type = typeof(Popup))]
    [TemplatePart(Name = "PART_Button", Type = typeof(Button))]
    public class PopupButton : ContentControl
    {
        #region Fields

        private Popup _popup;
        private Button _button;
        private UIElement _container;
        private UIElement _content;
        private CommandBinding _closeBinding;

        #endregion

        #region Dependency Properties

        public static DependencyProperty IsFullScreenProperty = DependencyProperty.Register(
            "IsFullScreen",
            typeof(bool),
            typeof(PopupButton));

        #endregion

        #region Properties

        public bool IsFullScreen
        {
            get { return (bool)GetValue(IsFullScreenProperty); }
            set { SetValue(IsFullScreenProperty, value); }
        }

        public static RoutedCommand CloseCommand { get; private set; }

        #endregion

        #region Constructor

        static PopupButton()
        {
            // Replaces the base coercion of IsEnabled with one that returns the value unchanged,
            // so this control keeps the IsEnabled set on it rather than taking it from a disabled
            // ancestor.
            IsEnabledProperty.OverrideMetadata(
                typeof(PopupButton),
                new UIPropertyMetadata(
                    true,
                    null,
                    delegate(DependencyObject prop, object value) { return value; }));

            CloseCommand = new RoutedCommand("CloseCommand", typeof(PopupButton));
        }

        #endregion

        #region Events

        /// <summary>
        /// The template must contain PART_Popup, PART_Button and an element named Container; a
        /// missing button or container leaves a null field, and the handler hookup throws.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            _closeBinding = new CommandBinding(CloseCommand, delegate(object sender, ExecutedRoutedEventArgs e) { Close(); });
            CommandBindings.Add(_closeBinding);
            _popup = Template.FindName("PART_Popup", this) as Popup;
            _button = Template.FindName("PART_Button", this) as Button;
            _container = Template.FindName("Container", this) as UIElement;

            _button.Click += delegate { Open(false); };
            _button.TouchDown += delegate { Open(false); };
            _container.KeyDown += delegate(object sender, KeyEventArgs e)
            {
                if (e.Key == Key.Escape)
                    Close();
            };
            // Marking mouse-up as handled stops it from reaching the ordinary MouseUp handlers of
            // ancestors.
            _container.MouseUp += delegate(object sender, MouseButtonEventArgs e) { e.Handled = true; };
        }

        #endregion

        #region Methods

        /// <summary>
        /// With StaysOpen false, a click outside closes the popup. Focusing the container lets its
        /// KeyDown handler see Escape.
        /// </summary>
        protected void Open(bool keepOpen)
        {
            if (IsFullScreen)
                OpenFullScreen();
            else
            {
                _popup.StaysOpen = keepOpen;
                _popup.IsOpen = true;
            }
            _container.Focus();
        }

        protected void Close()
        {
            if (_content != null)
                CloseFullScreen();
            else
                _popup.IsOpen = false;
        }

        /// <summary>
        /// Does nothing when the host already shows content or when the popup's child is not a
        /// Border. The element is detached before it is placed in the host, because it can have
        /// only one parent. The host gets this control's DataContext so bindings still resolve, and
        /// it gets the close binding so CloseCommand raised inside the content reaches Close.
        /// </summary>
        private void OpenFullScreen()
        {
            if (PopupContainer.Instance.Child == null)
            {
                Border border = _popup.Child as Border;
                if (border != null)
                {
                    _content = border.Child;
                    border.Child = null;
                    PopupContainer.Instance.DataContext = DataContext;
                    PopupContainer.Instance.Child = _content;
                    PopupContainer.Instance.CommandBindings.Add(_closeBinding);
                    PopupContainer.Instance.MouseUp += ClickedOutsideHandler;
                }
            }
        }

        /// <summary>
        /// Undoes OpenFullScreen in reverse: it removes the host hooks, empties the host, then puts
        /// the element back into the popup's Border and clears _content.
        /// </summary>
        private void CloseFullScreen()
        {
            PopupContainer.Instance.CommandBindings.Remove(_closeBinding);
            PopupContainer.Instance.MouseUp -= ClickedOutsideHandler;
            PopupContainer.Instance.Child = null;
            PopupContainer.Instance.DataContext = null;
            Border border = _popup.Child as Border;
            if (border != null)
            {

                border.Child = _content;
                _content = null;
            }
        }

        private void ClickedOutsideHandler(object sender, EventArgs e)
        {
            Close();
        }

        #endregion

    }
}
