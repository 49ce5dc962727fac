/*
 * An adorner that draws a templated copy of the dragged content on the adorner layer of the
 * AdornerDecorator obtained from a DragDropContainer. The copy is at least as large as that
 * container and follows the mouse cursor. Its position comes from GetDesiredTransform, which reads
 * the cursor through the Win32 GetCursorPos call and subtracts the container's drag origin;
 * UpdatePosition makes the layer ask for that transform again. The constructor adds the adorner to
 * the layer, and RemoveContent takes it off.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Runtime.InteropServices;
using System.Windows.Media;
using LanriRen.AFW.Shared;
using item.FenriVo.Wpf.ViewModels;

namespace item.FenriVo.Wpf.Controls
{
    internal class DragDropAdorner : Adorner
    {
        private ContentPresenter _contentPresenter;
        private AdornerDecorator _adornerDecorator;
        private AdornerLayer _adornerLayer;
        private Point _offset;

        protected override int VisualChildrenCount { get { return 1; } }

        /// <summary>
        /// The parent's DragOrigin must be set, since reading Value from an empty nullable throws.
        /// The offset it gives keeps the point where the drag started under the cursor.
        /// </summary>
        public DragDropAdorner(DragDropContainer parent, object content, DataTemplate template) : base(parent)
        {
            _adornerDecorator = parent.GetVisual<AdornerDecorator>();
            _adornerLayer = _adornerDecorator.AdornerLayer;
            HorizontalAlignment = HorizontalAlignment.Left;
            VerticalAlignment = VerticalAlignment.Top;
            _offset = parent.DragOrigin.Value;
            _contentPresenter = new ContentPresenter
            {
                MinHeight = parent.ActualHeight,
                MinWidth = parent.ActualWidth,
                ContentTemplate = template,
                Content = content,
            };
            AddVisualChild(_contentPresenter);
            _adornerLayer.Add(this);
        }

        /// <summary>
        /// The incoming transform is not combined, so this translation alone places the adorner.
        /// Example: a cursor at (200,150) in layer coordinates with a drag origin of (30,10) puts
        /// the content's top-left corner at (170,140).
        /// </summary>
        public override GeneralTransform GetDesiredTransform(GeneralTransform transform)
        {
            var position = GetAdornerPosition();
            var result = new GeneralTransformGroup();
            var translateTransform = new TranslateTransform(position.X, position.Y);
            result.Children.Add(translateTransform);
            return result;
        }
        
        private Point GetMousePosition(UIElement fromElement)
        {
            GetCursorPos(out var lpMousePoint);
            // GetCursorPos gives screen coordinates; PointFromScreen converts them into the
            // element's own coordinates.
            return fromElement.PointFromScreen(lpMousePoint);
        }

        private Point GetAdornerPosition()
        {
            var position = GetMousePosition(_adornerLayer);
            position.X -= _offset.X;
            position.Y -= _offset.Y;
            return position;
        }

        [DllImport("user32.dll")]
        private static extern bool GetCursorPos(out lpPoint point);

        protected override Size MeasureOverride(Size constraint)
        {
            _contentPresenter.Measure(constraint);
            return _contentPresenter.DesiredSize;
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            _contentPresenter.Arrange(new Rect(finalSize));
            return finalSize;
        }

        protected override Visual GetVisualChild(int index)
        {
            return _contentPresenter;
        }

        public void UpdatePosition()
        {
            if (_adornerLayer != null)
            {
                _adornerLayer.Update(AdornedElement);
            }
        }

        public void RemoveContent()
        {
            _adornerLayer.Remove(this);
        }

        /// <summary>
        /// Laid out as two ints to match the Win32 POINT that GetCursorPos fills; the implicit
        /// conversion lets it be passed straight to PointFromScreen.
        /// </summary>
        public struct lpPoint
        {
            public int X;
            public int Y;

            public static implicit operator Point(lpPoint point)
            {
                return new Point(point.X, point.Y);
            }
        }
    }
}
