using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace item.FenriVo.Wpf.Controls
{
    /// <summary>
    /// This class is used to present a overlay to the user which looks likes the main controls of the window are disabled.
    /// </summary>
    public class LoadingScreen : Border
    {
        private IInputElement _focusedElement;

        /// <summary>
        /// Shows the overlay, remembers where keyboard focus was and takes focus itself, so key
        /// input does not reach the covered controls.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);

            if (e.Property == VisibilityProperty)
            {
                if ((Visibility)e.NewValue == Visibility.Visible)
                {
                    this._focusedElement = Keyboard.FocusedElement;
                    this.Focus();
                }
                else
                {
                    // If nothing had focus when the overlay appeared, no focus is restored.
                    if (this._focusedElement != null)
                    {
                        this._focusedElement.Focus();
                        this._focusedElement = null;
                    }
                }
            }
        }
    }
}
