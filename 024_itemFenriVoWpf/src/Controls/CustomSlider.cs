/*
 * Extends Slider so its template can draw a filled bar and hide the min and max labels when the
 * thumb would cover them. OnApplyTemplate looks up the named parts. After that, every change of
 * Minimum, Maximum or Value, and the Loaded event, runs RefreshVisualBoundaries. That method
 * writes BorderFilledWidth, HideMinText and HideMaxText for the template to bind to.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System;

namespace item.FenriVo.Wpf.Controls
{
    public class CustomSlider : Slider
    {
        #region Properties

        public static readonly DependencyProperty BorderMarginProperty =
            DependencyProperty.Register("BorderMargin", typeof(Thickness), typeof(CustomSlider));

        public static readonly DependencyProperty AccuracyProperty =
            DependencyProperty.Register("Accuracy", typeof(int), typeof(CustomSlider));

        public static readonly DependencyProperty AtMaxValueProperty =
            DependencyProperty.Register("AtMaxValue", typeof(bool), typeof(CustomSlider));

        public static readonly DependencyProperty AtMinValueProperty =
            DependencyProperty.Register("AtMinValue", typeof(bool), typeof(CustomSlider));

        public static readonly DependencyProperty HideMinTextProperty =
            DependencyProperty.Register("HideMinText", typeof(bool), typeof(CustomSlider));

        public static readonly DependencyProperty HideMaxTextProperty =
            DependencyProperty.Register("HideMaxText", typeof(bool), typeof(CustomSlider));

        public static readonly DependencyProperty BorderFilledWidthProperty =
            DependencyProperty.Register("BorderFilledWidth", typeof(double), typeof(CustomSlider));

        public static readonly DependencyProperty HideThumbProperty =
            DependencyProperty.Register("HideThumb", typeof(bool), typeof(CustomSlider));

        public static readonly DependencyProperty UnitProperty =
            DependencyProperty.Register("Unit", typeof(string), typeof(CustomSlider));

        /// <summary>
        /// Set only by RefreshVisualBoundaries through the private setter; it is the width of the
        /// bar up to the current value.
        /// </summary>
        public double BorderFilledWidth
        {
            get { return (double)GetValue(BorderFilledWidthProperty); }
            private set { SetValue(BorderFilledWidthProperty, value); }
        }

        public double Accuracy
        {
            get { return (int)GetValue(AccuracyProperty); }
            set { SetValue(AccuracyProperty, (int)value); }
        }

        public bool AtMaxValue
        {
            get { return (bool)GetValue(AtMaxValueProperty); }
            private set { SetValue(AtMaxValueProperty, value); }
        }

        public bool AtMinValue
        {
            get { return (bool)GetValue(AtMinValueProperty); }
            set { SetValue(AtMinValueProperty, value); }
        }

        public bool HideMinText
        {
            get { return (bool)GetValue(HideMinTextProperty); }
            set { SetValue(HideMinTextProperty, value); }
        }

        public bool HideMaxText
        {
            get { return (bool)GetValue(HideMaxTextProperty); }
            set { SetValue(HideMaxTextProperty, value); }
        }

        public bool HideThumb
        {
            get { return (bool)GetValue(HideThumbProperty); }
            set { SetValue(HideThumbProperty, value); }
        }

        public string Unit
        {
            get { return (string)GetValue(UnitProperty); }
            set { SetValue(UnitProperty, value); }
        }

        #endregion

        #region Fields

        private Thumb _thumb;
        private Border _border;
        private Track _track;
        private TextBlock _minText;
        private TextBlock _maxText;

        #endregion

        #region Constructors

        public CustomSlider()
        {
            Loaded += OnLoadingFinished;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Maps Value linearly onto the border width, then compares the thumb's half-width with the
        /// label widths. Example: range 0 to 100, Value 25 and border 200 give a fill of 50; with a
        /// 20 thumb and 30-wide labels, 50+10 &gt;= 170 is false and 50-10 &lt;= 30 is false, so
        /// both labels show. At Value 10 the fill is 20, 20-10 &lt;= 30, and the min label is
        /// hidden.
        /// </summary>
        private void RefreshVisualBoundaries()
        {
            double length = Maximum - Minimum;
            double borderWidth = _border.ActualWidth;
            double thumbWidth = _thumb.ActualWidth;
            double fillWidth = (borderWidth / length) * (Value - Minimum);
            HideMaxText = fillWidth + (thumbWidth / 2) >= borderWidth - _maxText.ActualWidth;
            HideMinText = fillWidth - (thumbWidth / 2) <= _minText.ActualWidth;
            BorderFilledWidth = fillWidth;
        }

        /// <summary>
        /// Until the template parts are found the fields are null, so property changes made before
        /// the template is applied do not refresh.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            if (_border != null && _thumb != null && _maxText != null &&_minText != null)
            {
                if (e.Property == MinimumProperty || e.Property == MaximumProperty || e.Property == ValueProperty)
                {
                    RefreshVisualBoundaries();
                }
            }

            base.OnPropertyChanged(e);
        }

        /// <summary>
        /// Runs one refresh once the control is loaded, so the values hold even if no range
        /// property changes afterwards.
        /// </summary>
        private void OnLoadingFinished(object sender, EventArgs e)
        {
            if (_border != null && _thumb != null && _maxText != null && _minText != null)
            {
                RefreshVisualBoundaries();
            }
        }

        /// <summary>
        /// The template must have MinText and MaxText TextBlocks, a BaseBorder Border and a
        /// PART_Track Track. The direct casts throw on a part of another type, and a missing
        /// PART_Track makes the Thumb lookup throw.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            _minText = (TextBlock)GetTemplateChild("MinText");
            _maxText = (TextBlock)GetTemplateChild("MaxText");
            _border = (Border)GetTemplateChild("BaseBorder");
            _track = (Track)GetTemplateChild("PART_Track");
            _thumb = _track.Thumb;
        }

        #endregion
    }
}
