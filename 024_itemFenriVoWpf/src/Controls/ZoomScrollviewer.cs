/*
 * Extends ScrollViewer. Ctrl+wheel runs the IncreaseZoom or DecreaseZoom command and then, on the
 * next scroll change, rescrolls so the content point under the mouse stays put. Shift+wheel
 * scrolls horizontally and a middle-button drag pans. During drag-and-drop, hovering within 60
 * pixels of an edge scrolls, while OnDragOver reports no drop effect. The fields carry the zoom
 * origin and the drag point from the input handlers to OnScrollChanged and OnMouseMove.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace item.FenriVo.Wpf.Controls
{
    public class ZoomScrollViewer : ScrollViewer
    {
        #region Fields

        private Point _dragOrigin;
        private Point _zoomOrigin;
        private Point _zoomOffset;
        private bool _isWheelZoom;

        #endregion

        #region Overridden Methods

        /// <summary>
        /// Scales the old offset about the mouse point by the ratio of the extents. Example: extent
        /// 1000 to 1200 is 1.2, with mouse x 100 and old offset 200. Then (200+100)*1.2-100 = 260,
        /// which keeps content x 300 (now 360) under the pointer. An old extent of zero gives a
        /// factor of 1.
        /// </summary>
        protected override void OnScrollChanged(ScrollChangedEventArgs e)
        {
            base.OnScrollChanged(e);

            if (_isWheelZoom)
            {
                if (e.ExtentWidthChange != 0 || e.ExtentHeightChange != 0)
                {
                    double oldExtentWidth = e.ExtentWidth - e.ExtentWidthChange;
                    double xMagnification = oldExtentWidth > 0 ? e.ExtentWidth / oldExtentWidth : 1;
                    double oldExtentHeight = e.ExtentHeight - e.ExtentHeightChange;
                    double yMagnification = oldExtentHeight > 0 ? e.ExtentHeight / oldExtentHeight : 1;
                    var scaleTransform = new ScaleTransform(xMagnification, yMagnification)
                     {
                         CenterX = -_zoomOrigin.X,
                         CenterY = -_zoomOrigin.Y
                     };
                    var newOffset = scaleTransform.Transform(_zoomOffset);
                    ScrollToHorizontalOffset(newOffset.X);
                    ScrollToVerticalOffset(newOffset.Y);
                }
                //note that Dispatcher.BeginInvoke() and explicitly set the _isWheelZoom to false can not work, becasue Dispatcher.BeginInvoke will be executed asynchronously.
                //so scrollviewer has no time to calculate the extent and scollviewer and the mouse is no longer at the same position
                //we should set the _isWheelZoom at the last line in the OnScrollChanged method.
            }
            // Cleared after every scroll change, so only the first change after a wheel zoom is
            // corrected.
            _isWheelZoom = false;
        }

        /// <summary>
        /// Ctrl or Shift must be the only modifier held; any other mix falls through to the base
        /// scrolling. A delta of zero runs no command but still records the origin.
        /// </summary>
        protected override void OnPreviewMouseWheel(MouseWheelEventArgs e)
        {
            base.OnPreviewMouseWheel(e);

            if (Keyboard.Modifiers == ModifierKeys.Control)
            {
                e.Handled = true;
                if (e.Delta > 0)
                    NavigationCommands.IncreaseZoom.Execute(null, this);
                else if (e.Delta < 0)
                    NavigationCommands.DecreaseZoom.Execute(null, this);

                _zoomOrigin = e.GetPosition(this);
                _zoomOffset = new Point(HorizontalOffset, VerticalOffset);
                _isWheelZoom = true;
            }
            else if (Keyboard.Modifiers == ModifierKeys.Shift)
            {
                e.Handled = true;

                // Subtracting Delta makes a wheel turn away from the user (positive, such as 120)
                // scroll left by 120.
                ScrollToHorizontalOffset(HorizontalOffset - e.Delta);
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            // The offset moves opposite to the pointer: moving the mouse 10 right gives a delta of
            // -10, so the content follows the pointer.
            if (IsMouseCaptured)
            {
                Point newDragOrigin = e.GetPosition(this);
                Vector delta = _dragOrigin - newDragOrigin;
                _dragOrigin = newDragOrigin;
                ScrollToHorizontalOffset(ScrollInfo.HorizontalOffset + delta.X);
                ScrollToVerticalOffset(ScrollInfo.VerticalOffset + delta.Y);
            }
        }

        protected override void OnMouseDown(MouseButtonEventArgs e)
        {
            base.OnMouseDown(e);

            if (e.ChangedButton == MouseButton.Middle)
            {
                _dragOrigin = e.GetPosition(this);
                CaptureMouse();
            }
        }

        protected override void OnMouseUp(MouseButtonEventArgs e)
        {
            base.OnMouseUp(e);

            if (e.ChangedButton == MouseButton.Middle)
                ReleaseMouseCapture();
        }

        /// <summary>
        /// Each drag-over event within 60 pixels of an edge scrolls 20 toward it, so holding still
        /// near an edge keeps scrolling as events repeat.
        /// </summary>
        protected override void OnPreviewDragOver(DragEventArgs e)
        {
            Point pos = e.GetPosition(this);

            double zone = 60;
            double flowSpeed = 20;

            if (pos.X < zone)
                ScrollToHorizontalOffset(HorizontalOffset - flowSpeed);
            else if (pos.X > ActualWidth - zone)
                ScrollToHorizontalOffset(HorizontalOffset + flowSpeed);

            if (pos.Y < zone)
                ScrollToVerticalOffset(VerticalOffset - flowSpeed);
            else if (pos.Y > ActualHeight - zone)
                ScrollToVerticalOffset(VerticalOffset + flowSpeed);
        }

        protected override void OnDragOver(DragEventArgs e)
        {
            e.Effects = DragDropEffects.None;
            e.Handled = true;
        }

        #endregion
    }
}
