/*
 * Provides a tab item whose template holds a toggle button and a popup that open and close
 * together. The constructor listens for the bubbling Checked and Unchecked events, so clicks on
 * the template's toggle button reach OpenPopup or ClosePopup, which keep the button state and
 * popup visibility in step. Opening also raises PopupOpened. Both parts are looked up in
 * OnApplyTemplate, so the popup methods depend on the template having been applied.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;

namespace item.FenriVo.Wpf.Controls
{
    [TemplatePart(Name = "PART_ToggleButton", Type = typeof(ToggleButton))]
    [TemplatePart(Name = "PART_Popup", Type = typeof(Popup))]
    public class CollapsingSidebarItem : TabItem
    {
        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register(nameof(Title), typeof(string),
            typeof(CollapsingSidebarItem));

        public static readonly DependencyProperty ImageSourceProperty = DependencyProperty.Register(nameof(ImageSource), typeof(ImageSource),
            typeof(CollapsingSidebarItem));

        /// <summary>
        /// Bubbles from this item, so an enclosing element can react when any item's popup opens.
        /// </summary>
        public static readonly RoutedEvent PopupOpenedEvent = EventManager.RegisterRoutedEvent("PopupOpened", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(CollapsingSidebarItem));

        public static readonly DependencyProperty HideArrowProperty = DependencyProperty.Register(nameof(HideArrow), typeof(bool), typeof(CollapsingSidebarItem));

        /// <summary>
        /// Both fields stay null until OnApplyTemplate runs, and stay null if the template lacks a
        /// part of the right type.
        /// </summary>
        private ToggleButton _toggleButton;
        private Popup _popup;

        public ImageSource ImageSource
        {
            get => (ImageSource) GetValue(ImageSourceProperty);
            set => SetValue(ImageSourceProperty, value);
        }

        public string Title
        {
            get => (string) GetValue(TitleProperty);
            set => SetValue(TitleProperty, value);
        }

        public bool HideArrow
        {
            get => (bool) GetValue(HideArrowProperty);
            set => SetValue(HideArrowProperty, value);
        }

        public CollapsingSidebarItem()
        {
            // Toggle events from any ToggleButton inside this item bubble here, so the handlers
            // filter by OriginalSource.
            AddHandler(ToggleButton.UncheckedEvent, new RoutedEventHandler(OnToggleButtonUnchecked));
            AddHandler(ToggleButton.CheckedEvent, new RoutedEventHandler(OnToggleButtonChecked));
        }

        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            var sidebar = this.GetParent<CollapsingSidebar>();
            // While the parent sidebar shows the horizontal resize cursor, the press is swallowed
            // so that a resize drag doesn't also select this tab.
            if (sidebar.Cursor != System.Windows.Input.Cursors.SizeWE) base.OnMouseLeftButtonDown(e);
        }

        private void OnToggleButtonUnchecked(object sender, RoutedEventArgs e)
        {
            if (e.OriginalSource == _toggleButton)
            {
                this.ClosePopup();
            }
            // Marked handled even when another nested toggle button raised it, so no toggle event
            // bubbles past this item.
            e.Handled = true;
        }

        private void OnToggleButtonChecked(object sender, RoutedEventArgs e)
        {
            if (e.OriginalSource == _toggleButton)
            {
                this.OpenPopup();
            }
            e.Handled = true;
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            _toggleButton = Template.FindName("PART_ToggleButton", this) as ToggleButton;
            _popup = Template.FindName("PART_Popup", this) as Popup;
        }

        /// <summary>
        /// Setting IsChecked raises Unchecked, which the handler above routes back here; by then
        /// the state is already false, so the repeat changes nothing further.
        /// </summary>
        internal void ClosePopup()
        {
            _toggleButton.IsChecked = false;
            _popup.IsOpen = false;
        }

        internal void OpenPopup()
        {
            _toggleButton.IsChecked = true;
            _popup.IsOpen = true;
            var args = new RoutedEventArgs(PopupOpenedEvent);
            RaiseEvent(args);
        }
    }
}
