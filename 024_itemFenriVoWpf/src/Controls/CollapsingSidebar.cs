/*
 * Makes a TabControl act as a sidebar that collapses to MinWidth or expands to a fixed 350, can be
 * resized by dragging an 8-pixel grip at one edge, and keeps at most one item popup open.
 * IsCollapsed is not taken from what callers set: its coercion derives it from three private flags
 * (manual toggle, width at or below MinWidth, ForceCollapse), and every path that changes a flag
 * re-coerces it. Outside a drag, a change of IsCollapsed then writes Width. During a drag, Width
 * follows the mouse and OnRenderSizeChanged updates the flags.
 */
using System.Windows;
using System.Windows.Input;
using System.Windows.Controls;

namespace item.FenriVo.Wpf.Controls
{
    public class CollapsingSidebar : TabControl
    {
        #region Dependencyproperties
        public static readonly DependencyProperty DockingModeProperty =
            DependencyProperty.Register("DockingMode", typeof(DockingMode), typeof(CollapsingSidebar));

        public static readonly DependencyProperty SidebarTitleProperty =
            DependencyProperty.Register("SidebarTitle", typeof(string), typeof(CollapsingSidebar));

        public static readonly DependencyProperty IsCollapsedProperty =
            DependencyProperty.Register("IsCollapsed", typeof(bool), typeof(CollapsingSidebar), new FrameworkPropertyMetadata(false, OnIsCollapsedChanged, CoerceIsCollapsed));

        public static readonly DependencyProperty ForceCollapseProperty =
            DependencyProperty.Register("ForceCollapse", typeof(bool), typeof(CollapsingSidebar), new FrameworkPropertyMetadata(false, OnForceCollapseChanged));

        public DockingMode DockingMode
        {
            get
            {
                return (DockingMode)GetValue(DockingModeProperty);
            }
            set
            {
                SetValue(DockingModeProperty, value);
            }
        }

        public bool IsCollapsed
        {
            get
            {
                return (bool)GetValue(IsCollapsedProperty);
            }
            set
            {
                SetValue(IsCollapsedProperty, value);
            }
        }
        public bool ForceCollapse
        {
            get
            {
                return (bool)GetValue(ForceCollapseProperty);
            }
            set
            {
                SetValue(ForceCollapseProperty, value);
            }
        }
        public string SidebarTitle
        {
            get
            {
                return (string)GetValue(SidebarTitleProperty);
            }
            set
            {
                SetValue(SidebarTitleProperty, value);
            }
        }

        private static void OnIsCollapsedChanged(object sender, DependencyPropertyChangedEventArgs e)
        {

        }

        private bool _isResizing;

        /// <summary>
        /// Ignores baseValue: the result is true when any of the three flags is set, so setting
        /// IsCollapsed from code or a binding has no lasting effect unless a flag agrees. Example:
        /// with all flags false, IsCollapsed = true is coerced back to false.
        /// </summary>
        private static object CoerceIsCollapsed(DependencyObject sender, object baseValue)
        {
            CollapsingSidebar sby = (CollapsingSidebar)sender;
            if (sby._collapsedManually)
            {
                return true;
            }
            if (sby._collapsedByWidth)
                return true;

            if(sby._collapsedForced)
                return true;

            return false;
        }

        private static void OnForceCollapseChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            CollapsingSidebar sidebar = (CollapsingSidebar) sender;
            sidebar._collapsedForced = (bool)e.NewValue;
            sidebar.CoerceValue(IsCollapsedProperty);
        }
        #endregion

        #region Routed commands
        public static RoutedCommand ToggleCommand { get; private set; }

        static CollapsingSidebar()
        {
            ToggleCommand = new RoutedCommand("ToggleCommand", typeof(CollapsingSidebar));
        }
        #endregion
        /// <summary>
        /// ToggleCommand is bound on this control, so it runs Toggle when raised from this control
        /// or its content. PopupOpened is caught as it bubbles up from items, and the window hooks
        /// wait for Loaded.
        /// </summary>
        public CollapsingSidebar()
        {
            CommandBindings.Add(new CommandBinding(ToggleCommand, delegate { Toggle(); }));
            _activeItem = new System.WeakReference(null);
            AddHandler(CollapsingSidebarItem.PopupOpenedEvent, new RoutedEventHandler(OnPopupOpened));
            Unloaded += OnElementUnloaded;
            Loaded += OnElementLoaded;
            _startWidth = 350;
        }

        #region Fields
        /// <summary>
        /// Held weakly so tracking does not keep an item alive; Target is the item whose popup was
        /// opened last, or null.
        /// </summary>
        System.WeakReference _activeItem;
        Window _parentWindow;
        bool _collapsedManually;
        bool _collapsedByWidth;

        bool _collapsedForced;
        private readonly double _startWidth;

        #endregion
        #region Eventhandler


        /// <summary>
        /// Removes the handlers added in OnElementLoaded, so a window that outlives this control
        /// holds no reference to it through its events.
        /// </summary>
        private void OnElementUnloaded(object sender, RoutedEventArgs e)
        {
            if (_parentWindow != null)
            {
                _parentWindow.PreviewMouseDown -= OnParentMouseDown;
                _parentWindow.Deactivated -= OnParentLostFocus;
            }
            _parentWindow = null;
        }

        private void OnElementLoaded(object sender, RoutedEventArgs e)
        {
            _parentWindow = this.GetParent<Window>();
            if (_parentWindow != null)
            {
                _parentWindow.PreviewMouseDown += OnParentMouseDown;
                _parentWindow.Deactivated += OnParentLostFocus;
            }
        }


        #region Mouseevent
        /// <summary>
        /// Sets the manual flag to the opposite of the current state and clears the other two, so
        /// after coercion IsCollapsed flips. Example: when collapsed by width, Toggle sets manual
        /// to false and clears the width flag, so the sidebar expands. ForceCollapse keeps its
        /// value; only its flag is cleared until ForceCollapse changes again.
        /// </summary>
        private void Toggle()
        {
            _collapsedManually = !IsCollapsed;
            _collapsedByWidth = false;
            _collapsedForced = false;
            CoerceValue(IsCollapsedProperty);
        }

        /// <summary>
        /// A width at or below MinWidth marks the sidebar collapsed by width. A wider size clears
        /// all flags only during a drag, so dragging a collapsed sidebar wider expands it, while a
        /// wider layout outside a drag leaves the collapse in place.
        /// </summary>
        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);
            if (sizeInfo.NewSize.Width <= MinWidth)
            {
                if (!IsCollapsed)
                {
                    _collapsedByWidth = true;
                }
            }
            else
            {
                if (IsCollapsed && _isResizing)
                {
                    _collapsedManually = false;
                    _collapsedByWidth = false;
                    _collapsedForced = false;
                }
            }
            CoerceValue(IsCollapsedProperty);
        }

        /// <summary>
        /// Clicks inside the item that owns the open popup keep it open; a click anywhere else in
        /// the window closes it.
        /// </summary>
        private void OnParentMouseDown(object sender, RoutedEventArgs e)
        {
            if (_activeItem.Target != null)
            {
                DependencyObject originalSource = (DependencyObject)e.OriginalSource;
                CollapsingSidebarItem cA = originalSource.GetParent<CollapsingSidebarItem>();
                if (cA == null || cA != _activeItem.Target)
                    CloseActivePopup();
            }
        }

        private void OnParentLostFocus(object sender, System.EventArgs e)
        {
            CloseActivePopup();
        }

        /// <summary>
        /// Outside a drag, IsCollapsed sets Width to MinWidth or back to the start width. During a
        /// drag the mouse sets Width instead, so writing it here would fight the drag.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            if (!_isResizing)
            {
                if (e.Property.Name == "IsCollapsed")
                {
                    if ((bool) e.NewValue)
                    {
                        SetValue(WidthProperty, MinWidth);
                    }
                    else
                    {
                        SetValue(WidthProperty, _startWidth);
                    }

                }
            }

            base.OnPropertyChanged(e);
        }

        /// <summary>
        /// A resize starts only if DetermineMouseState has already shown the SizeWE cursor, meaning
        /// the pointer is on the grip. The mouse is captured on every press, so moves and the
        /// release still arrive when the pointer leaves the control.
        /// </summary>
        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            if (Cursor == Cursors.SizeWE)
            {
                _isResizing = true;
            }
            base.OnMouseLeftButtonDown(e);
            CaptureMouse();
        }

        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            if (_isResizing)
            {
                _isResizing = false;
            }
            base.OnMouseLeftButtonUp(e);
            ReleaseMouseCapture();
        }

        protected override void OnMouseEnter(MouseEventArgs e)
        {
            DetermineMouseState(e);
            base.OnMouseEnter(e);

        }

        protected override void OnMouseLeave(MouseEventArgs e)
        {
            DetermineMouseState(e);
            base.OnMouseLeave(e);

        }

        /// <summary>
        /// Right docking measures the width from the pointer back to the right edge: with
        /// ActualWidth 300 and X 40 it is 260. Widths at or below MinWidth + 8 snap to MinWidth,
        /// which OnRenderSizeChanged turns into a collapse. With MinWidth 40, a width of 48 becomes
        /// 40 and 49 stays 49.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (_isResizing)
            {
                Point mousePosition = Mouse.GetPosition(this);

                double newWidth = ActualWidth;
                if (DockingMode == DockingMode.Right)
                {
                    newWidth = ActualWidth - mousePosition.X;
                }
                else
                {
                    newWidth = mousePosition.X;
                }

                //fills the jump gap if the sidebar gets smaller than minwidth de resizer jumps over the uncollapseable part of the control
                if (newWidth >= MaxWidth)
                {
                    Width = MaxWidth;
                }
                else if (newWidth > MinWidth + 8)
                {
                    Width = newWidth;
                }
                else
                {
                    Width = MinWidth;
                }
            }
            else
            {
                DetermineMouseState(e);
            }
            base.OnMouseMove(e);
        }

        /// <summary>
        /// The grip is the 8 pixels at the right edge when DockingMode is Right and at the left
        /// edge otherwise. Inside it the cursor becomes SizeWE, which OnMouseLeftButtonDown checks;
        /// elsewhere the cursor is reset to null.
        /// </summary>
        private void DetermineMouseState(MouseEventArgs e)
        {
            Point mousePosition = Mouse.GetPosition(this);
            double diff = 0.0;
            if (DockingMode == DockingMode.Right)
            {
                diff = ActualWidth - mousePosition.X;
            }
            else
            {
                diff = mousePosition.X;
            }

            if (diff <= 8)
            {
                Cursor = Cursors.SizeWE;
            }
            else
            {
                Cursor = null;
            }
        }
        #endregion
        #region Methods
        /// <summary>
        /// Opening a different item's popup first closes the one tracked before; reopening the same
        /// item keeps it. A source that is not a CollapsingSidebarItem leaves the tracked item
        /// null.
        /// </summary>
        private void OnPopupOpened(object sender, RoutedEventArgs e)
        {
            CollapsingSidebarItem sba = e.OriginalSource as CollapsingSidebarItem;
            if (sba != _activeItem.Target)
            {
                CloseActivePopup();
            }
            _activeItem.Target = sba;
        }

        private void CloseActivePopup()
        {
            var item = _activeItem.Target as CollapsingSidebarItem;
            if (item != null)
            {
                item.ClosePopup();
            }
            _activeItem.Target = null;
        }
        #endregion
        #endregion

        #region Overridden Methods
        /// <summary>
        /// CollapsingSidebarItem and Separator items are used as their own containers; any other
        /// item is wrapped in a new CollapsingSidebarItem.
        /// </summary>
        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is CollapsingSidebarItem || item is Separator;
        }

        protected override System.Windows.DependencyObject GetContainerForItemOverride()
        {
            return new CollapsingSidebarItem();
        }
        #endregion
    }
}
