/*
 * Makes an Expander that starts expanded and can't be collapsed while IsCollapsible is false. The
 * IsExpanded coercion enforces this and decides the final state each time IsExpanded is set or
 * coerced.
 */
using System.Windows;
using System.Windows.Controls;

namespace item.FenriVo.Wpf.Controls
{
    public class GroupBox : Expander
    {
        #region Dependency Properties

        /// <summary>
        /// Records whether the current <see cref="GroupBox"/> can be collapsed.
        /// </summary>
        public static readonly DependencyProperty IsCollapsibleProperty =
            DependencyProperty.Register("IsCollapsible",
                                         typeof(bool),
                                         typeof(GroupBox),
                                         new FrameworkPropertyMetadata(true));

        public bool IsCollapsible
        {
            get { return (bool)GetValue(IsCollapsibleProperty); }
            set { SetValue(IsCollapsibleProperty, value); }
        }


        /// <summary>
        /// Defines whether there is some spacing between the header and the content or not.
        /// </summary>
        public static readonly DependencyProperty HasSpacingProperty =
            DependencyProperty.Register("HasSpacing",
                                         typeof(bool),
                                         typeof(GroupBox),
                                         new FrameworkPropertyMetadata(true));

        public bool HasSpacing
        {
            get { return (bool)GetValue(HasSpacingProperty); }
            set { SetValue(HasSpacingProperty, value); }
        }

        #endregion


        /// <summary>
        /// Replaces the IsExpanded default for this type with true and adds the coercion below.
        /// </summary>
        static GroupBox()
        {
            IsExpandedProperty.OverrideMetadata(typeof(GroupBox),
                new FrameworkPropertyMetadata(
                    true, null,
                    new CoerceValueCallback(CoerceIsExpanded)));
        }

        /// <summary>
        /// Returns true whenever the box is not collapsible: with IsCollapsible false, setting
        /// IsExpanded to false is coerced back to true. IsCollapsible has no change callback, so
        /// changing it re-evaluates nothing until IsExpanded is set or coerced again.
        /// </summary>
        private static object CoerceIsExpanded(DependencyObject target, object baseValue)
        {
            GroupBox grp = (GroupBox)target;
            bool expanded = (bool)baseValue;

            return expanded || !grp.IsCollapsible;
        }
    }
}
