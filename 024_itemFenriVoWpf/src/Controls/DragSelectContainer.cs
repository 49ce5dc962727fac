/*
 * Lets the user drag a rectangle over the content with the left mouse button, flags matching
 * descendants while dragging, and passes their data contexts to a command on release. A
 * left-button press captures the mouse and adds a SelectionAdorner to the adorner layer. Each
 * captured mouse move rebuilds the rectangle from the press point, hit-tests the visual tree and
 * sets the InSelection attached property on the hits. Release drops capture, removes the adorner,
 * clears the flags and runs Command. _elements carries the flagged set from one update to the next
 * so old flags can be cleared before new ones are set.
 */
namespace item.FenriVo.Wpf.Controls
{
    using System;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Documents;
    using System.Windows.Media;

    public class DragSelectContainer : ContentControl
    {
        /// <summary>
        /// Draws the selection as its single visual child, a Rectangle sized to SelectionRect and
        /// shifted to the rectangle's top-left corner.
        /// </summary>
        public class SelectionAdorner : Adorner
        {
            private readonly System.Windows.Shapes.Rectangle _rectangle =
                new System.Windows.Shapes.Rectangle();

            public SelectionAdorner(DragSelectContainer container) : base(container)
            {
                this.AddVisualChild(this._rectangle);
            }

            #region Public Properties

            public Rect SelectionRect { get; set; }

            public Style RectangleStyle
            {
                get => this._rectangle.Style;
                set => this._rectangle.Style = value;
            }

            #endregion

            /// <summary>
            /// Appends a translation by the selection's top-left to the layer's transform, so the
            /// rectangle, laid out at its own origin, appears at the selection's position; for
            /// example, a selection at (40,30) is shifted 40 right and 30 down.
            /// </summary>
            public override GeneralTransform GetDesiredTransform(GeneralTransform transform)
            {
                var group = new GeneralTransformGroup();
                group.Children.Add(transform);
                group.Children.Add(new TranslateTransform(this.SelectionRect.Left, this.SelectionRect.Top));
                return group;
            }

            /// <summary>
            /// Sets the rectangle's size explicitly from SelectionRect and ignores the constraint,
            /// so the adorner always reports the selection's size.
            /// </summary>
            protected override Size MeasureOverride(Size constraint)
            {
                this._rectangle.Width = this.SelectionRect.Width;
                this._rectangle.Height = this.SelectionRect.Height;
                this._rectangle.Measure(this.SelectionRect.Size);
                return this._rectangle.DesiredSize;
            }

            protected override Size ArrangeOverride(Size finalSize)
            {
                this._rectangle.Arrange(new Rect(finalSize));
                return finalSize;
            }

            /// <summary>
            /// The index is not checked, because VisualChildrenCount reports exactly one child.
            /// </summary>
            protected override Visual GetVisualChild(int index)
            {
                return this._rectangle;
            }

            protected override int VisualChildrenCount => 1;
        }

        public static readonly DependencyProperty ElementTypeProperty =
            DependencyProperty.Register(nameof(ElementType), typeof(Type), typeof(DragSelectContainer));

        public static readonly DependencyProperty RectangleStyleProperty =
            DependencyProperty.Register(nameof(RectangleStyle), typeof(Style), typeof(DragSelectContainer));

        public static readonly DependencyProperty CommandProperty =
            DependencyProperty.Register(nameof(Command), typeof(System.Windows.Input.ICommand), typeof(DragSelectContainer));

        public Type ElementType
        {
            get => (Type) this.GetValue(ElementTypeProperty);
            set => this.SetValue(ElementTypeProperty, value);
        }

        public Style RectangleStyle
        {
            get => (Style) this.GetValue(RectangleStyleProperty);
            set => this.SetValue(RectangleStyleProperty, value);
        }

        public System.Windows.Input.ICommand Command
        {
            get => (System.Windows.Input.ICommand) this.GetValue(CommandProperty);
            set => this.SetValue(CommandProperty, value);
        }

        /// <summary>
        /// The adorner is created once and reused; _adornerLayer is non-null only between
        /// BeginSelection and EndSelection, which is what UpdateSelection tests.
        /// </summary>
        private SelectionAdorner _adorner;
        private AdornerLayer _adornerLayer;
        private Point _selectOrigin;
        /// <summary>
        /// Elements currently flagged with InSelection; it is replaced on each update and emptied
        /// by ClearElementState.
        /// </summary>
        private System.Collections.Generic.ISet<DependencyObject> _elements;

        public DragSelectContainer()
        {
            this._adorner = new SelectionAdorner(this);
            this._elements = new System.Collections.Generic.HashSet<DependencyObject>();
        }

        /// <summary>
        /// Resets the rectangle to empty at the press point and applies the current RectangleStyle.
        /// </summary>
        private void BeginSelection(Point mousePosition)
        {
            this._selectOrigin = mousePosition;
            this._adorner.RectangleStyle = this.RectangleStyle;
            this._adorner.SelectionRect = new Rect();
            this._adornerLayer = AdornerLayer.GetAdornerLayer(this);
            // Removing first keeps the adorner from being added to the layer twice if a previous
            // drag left it there.
            this._adornerLayer.Remove(this._adorner);
            this._adornerLayer.Add(this._adorner);
        }

        /// <summary>
        /// The final rectangle is the one set by the last mouse move; the release position does not
        /// change it.
        /// </summary>
        private void EndSelection(Point mousePosition)
        {
            this._adornerLayer.Remove(this._adorner);
            this._adornerLayer = null;
            this.ClearElementState();

            if (this.ElementType != null && this.Command != null)
            {
                // Hit-testing again after the flags are cleared yields the same elements that were
                // flagged during the last move.
                var elements = this.FindSelectedElements(this._adorner.SelectionRect);
                // Only FrameworkElement hits contribute, and each contributes its DataContext,
                // which may be null; the list is the command parameter.
                var query = elements.OfType<FrameworkElement>().Select(x => x.DataContext).ToList();

                if (this.Command.CanExecute(query, this))
                {
                    this.Command.Execute(query, this);
                }
            }
        }

        /// <summary>
        /// Runs only while a selection is active, but the previous flags are cleared first in every
        /// case.
        /// </summary>
        private void UpdateSelection(Point mousePosition)
        {
            this.ClearElementState();

            if (this._adornerLayer != null)
            {
                // Rect(Point, Point) normalizes the corners, so dragging up or to the left still
                // gives a positive size; from (100,80) to (60,20) gives x 60, y 20, width 40,
                // height 60.
                this._adorner.SelectionRect = new Rect(this._selectOrigin, mousePosition);
                this._adornerLayer.Update(this);
                this.UpdateElementState();
            }
        }

        /// <summary>
        /// The set removes duplicates, since several visuals inside one element can be hit and each
        /// can map to the same element.
        /// </summary>
        private System.Collections.Generic.ISet<DependencyObject> FindSelectedElements(Rect selectionRect)
        {
            var elements = new System.Collections.Generic.HashSet<DependencyObject>();

            var geometry = new RectangleGeometry(selectionRect);
            var parameters = new GeometryHitTestParameters(geometry);
            // Each hit visual is passed through GetVisual with ElementType; non-null results are
            // kept, and Continue makes the walk visit every visual in the geometry.
            var callback = new HitTestResultCallback(result =>
            {
                var visual = result.VisualHit.GetVisual(this.ElementType);

                if (visual != null)
                {
                    elements.Add(visual);
                }

                return HitTestResultBehavior.Continue;
            });

            // A null filter means every visual under this control is tested.
            VisualTreeHelper.HitTest(this, null, callback, parameters);

            return elements;
        }

        private void ClearElementState()
        {
            foreach (var element in this._elements)
            {
                element.ClearValue(InSelectionProperty);
            }

            this._elements.Clear();
        }

        /// <summary>
        /// Without ElementType nothing is searched, so _elements stays as left by
        /// ClearElementState: empty.
        /// </summary>
        private void UpdateElementState()
        {
            if (this.ElementType != null)
            {
                this._elements = this.FindSelectedElements(this._adorner.SelectionRect);

                foreach (var element in this._elements)
                {
                    element.SetValue(InSelectionProperty, true);
                }
            }
        }

        /// <summary>
        /// The preview event reaches this control before its children, so it receives the move even
        /// when the pointer is over content.
        /// </summary>
        protected override void OnPreviewMouseMove(System.Windows.Input.MouseEventArgs e)
        {
            base.OnPreviewMouseMove(e);

            if (this.IsMouseCaptured)
            {
                this.UpdateSelection(e.GetPosition(this));
            }
        }

        /// <summary>
        /// The selection starts only if capture succeeds, so later moves and the release are tied
        /// to this control.
        /// </summary>
        protected override void OnMouseLeftButtonDown(System.Windows.Input.MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonDown(e);
            if (this.CaptureMouse())
            {
                this.BeginSelection(e.GetPosition(this));
            }
        }

        protected override void OnMouseLeftButtonUp(System.Windows.Input.MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);
            if (this.IsMouseCaptured)
            {
                // Capture is released first, so IsMouseCaptured is false and any move raised
                // during the release will not update the selection.
                this.ReleaseMouseCapture();
                this.EndSelection(e.GetPosition(this));
            }
        }

        #region InSelection attached property

        /// <summary>
        /// Set to true on elements inside the current drag rectangle and cleared again with
        /// ClearValue, so styles can trigger on it.
        /// </summary>
        public static readonly DependencyProperty InSelectionProperty =
            DependencyProperty.RegisterAttached(
                "InSelection",
                typeof(bool),
                typeof(DragSelectContainer)
            );

        public static void SetInSelection(DependencyObject element, bool value)
        {
            element.SetValue(InSelectionProperty, value);
        }

        public static bool GetInSelection(DependencyObject element)
        {
            return (bool) element.GetValue(InSelectionProperty);
        }

        #endregion
    }
}
