/*
 * Fades an ItemsControl's item containers in turn by applying clones of one DoubleAnimationBase to
 * their Opacity inside a single storyboard that repeats forever. Each container gets a start time
 * from its index, so neighbouring fades overlap by AnimationOverlap. The first item also gets an
 * extra closing animation that overlaps the last item's fade. The storyboard starts once the
 * container for the last index has been prepared.
 */
namespace item.FenriVo.Wpf.Controls
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Media.Animation;

    public class FadingTextBlock : ItemsControl
    {
        private Storyboard _storyboard = new Storyboard();

        public FadingTextBlock()
        {
        }

        public static readonly DependencyProperty AnimationProperty =
            DependencyProperty.Register(nameof(Animation), typeof(DoubleAnimationBase), typeof(FadingTextBlock));

        public static readonly DependencyProperty AnimationOverlapProperty =
            DependencyProperty.Register(nameof(AnimationOverlap), typeof(TimeSpan), typeof(FadingTextBlock));

        public static readonly DependencyProperty AnimationOffsetProperty =
            DependencyProperty.Register(nameof(AnimationOffset), typeof(TimeSpan), typeof(FadingTextBlock));

        public DoubleAnimationBase Animation
        {
            get => (DoubleAnimationBase)this.GetValue(AnimationProperty);
            set => this.SetValue(AnimationProperty, value);
        }

        public TimeSpan AnimationOverlap
        {
            get => (TimeSpan)this.GetValue(AnimationOverlapProperty);
            set => this.SetValue(AnimationOverlapProperty, value);
        }

        public TimeSpan AnimationOffset
        {
            get => (TimeSpan)this.GetValue(AnimationOffsetProperty);
            set => this.SetValue(AnimationOffsetProperty, value);
        }

        /// <summary>
        /// Assumes Animation is set and has a TimeSpan duration, since CreateAnimation clones it
        /// and reads Duration.TimeSpan.
        /// </summary>
        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);

            // IndexOf returns the first match, so equal items get the same index.
            var index = this.Items.IndexOf(item);
            var target = element as UIElement;

            // Add each animation to the storyboard with the appropriated offset and overlap.
            this._storyboard.Children.Add(this.CreateAnimation(target, index));

            if (index == 0)
            {
                // First item needs to have another animation at the end to wait.
                var last = this.CreateAnimation(target, this.Items.Count);
                // The extra animation starts at the end of the cycle and lasts only the overlap;
                // with 3 items, a 2 s duration and a 0.5 s overlap it starts at (2 − 0.5) × 3 −
                // 0.5 = 4 s and ends at 4.5 s.
                last.Duration = this.AnimationOverlap;
                this._storyboard.Children.Add(last);
            }
            if (index == this.Items.Count - 1)
            {
                this._storyboard.RepeatBehavior = RepeatBehavior.Forever;
                this._storyboard.BeginTime = this.AnimationOffset;
                this._storyboard.Begin(this, isControllable: true);
            }
        }

        /// <summary>
        /// Staggers the start time so each fade begins one overlap before the previous one ends;
        /// with a 2 s duration and a 0.5 s overlap, index 0 starts at −0.5 s, index 1 at 1 s and
        /// index 2 at 2.5 s.
        /// </summary>
        private AnimationTimeline CreateAnimation(UIElement target, int index)
        {
            var anim = this.Animation.Clone();

            if (index == 0)
            {
                // Make the first one "start" before the storyboard so the last item
                // can overlap when it's from 1 to 0.
                anim.BeginTime = this.AnimationOverlap.Negate();
            }
            else
            {
                var delay = anim.Duration.TimeSpan.TotalSeconds;
                var overlap = this.AnimationOverlap.TotalSeconds;
                anim.BeginTime = TimeSpan.FromSeconds((delay - overlap) * index - overlap);
            }

            Storyboard.SetTarget(anim, target);
            Storyboard.SetTargetProperty(anim, new PropertyPath(OpacityProperty));
            // Sets the target's local Opacity to 1 for index 0 and to 0 for any other index,
            // including the extra closing animation.
            target.SetValue(OpacityProperty, index == 0 ? 1.0 : 0.0);

            return anim;
        }
    }
}
