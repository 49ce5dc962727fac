using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace item.FenriVo.Wpf.Controls
{
    // custom Panel which positions elements for use as the ItemsPanel of TabControl
    // [eager and lazy] layout the tab which is "selected"
    // 	and collapse the others
    public class AccordeonTabPanel : Panel
    {
        #region Dependency properties

        public static readonly DependencyProperty ItemSpacingProperty =
            DependencyProperty.Register("ItemSpacing", typeof(double), typeof(AccordeonTabPanel),
              new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.AffectsMeasure));

        public double ItemSpacing
        {
            get { return (double)GetValue(ItemSpacingProperty); }
            set { SetValue(ItemSpacingProperty, value); }
        }

        #endregion
        #region Overrides

        /// <summary>
        /// The desired height is the spacing between children plus every collapsed header, plus the
        /// selected tab measured in what is left. Example: 3 tabs, spacing 4, headers 30, available
        /// height 300. That gives 8 + 60 = 68, and the selected tab is measured with 232.
        /// </summary>
        protected override Size MeasureOverride(Size availableSize)
        {
            Size finalSize = new Size(0, ItemSpacing * Math.Max(Children.Count - 1, 0));

            // pass availableSize on to the collapsed tabs (header-only)
            var unselectedChildren = Children.Cast<TabItem>().Where(x => !x.IsSelected);
            // Cast throws if any child is not a TabItem. SingleOrDefault throws if more than one
            // child is selected.
            var selectedChild = Children.OfType<TabItem>().SingleOrDefault(x => x.IsSelected);

            foreach (var tabItem in unselectedChildren)
            {
                tabItem.Measure(availableSize);
                finalSize.Height += tabItem.DesiredSize.Height;
            }

            // pass the remaining height to the selected tab (or 0 if there's none selected)
            if (selectedChild != null)
            {
                // The height is clamped at zero for when the headers alone are taller than the
                // available height.
                var remainingSize = new Size(availableSize.Width, Math.Max(availableSize.Height - finalSize.Height, 0));
                selectedChild.Measure(remainingSize);
                finalSize.Height += selectedChild.DesiredSize.Height;
            }

            return finalSize;
        }

        /// <summary>
        /// Children are stacked top-down in child order. The selected tab gets whatever height the
        /// spacing and collapsed headers leave, and every other tab keeps its measured height.
        /// </summary>
        protected override Size ArrangeOverride(Size finalSize)
        {
            // This is the complicated part to manually layout each TabItem

            var y = ItemSpacing * (Children.Count - 1);

            // we advance [y] by the header height for each collapsed tab
            foreach (TabItem child in Children)
            {
                if (!child.IsSelected)
                {
                    y += child.DesiredSize.Height;
                }
            }

            // the remaining area belongs to the selected tab
            var childSelectedHeight = finalSize.Height - y;

            // having these precalculated, we need to go over tabs again and set OffsetY before calling arrange() on each tab
            var offsetY = 0.0;

            foreach (TabItem child in Children)
            {
                var origin = new Point(0, offsetY);

                var size = new Size(finalSize.Width, child.DesiredSize.Height);

                if (child.IsSelected)
                {
                    size.Height = childSelectedHeight;
                }

                child.Arrange(new Rect(origin, size));

                // Each tab is followed by ItemSpacing, including the last one.
                offsetY += size.Height;
                offsetY += ItemSpacing;
            }

            return finalSize;
        }

        #endregion
    }
}
