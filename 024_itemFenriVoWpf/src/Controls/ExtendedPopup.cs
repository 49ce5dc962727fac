/*
 * A Popup that follows and reacts to its parent window while open. OnOpened subscribes to that
 * window's move, resize and deactivation events, and to its preview mouse-down when
 * IsMouseSensitive is set; OnClosed removes them. Moves and resizes reposition the popup through
 * Popup's non-public UpdatePosition. On deactivation a mouse-sensitive popup closes, while any
 * other one is hidden by coercing IsOpen to false until the window is activated again.
 */
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Controls.Primitives;

namespace item.FenriVo.Wpf.Controls
{
	public class ExtendedPopup
		: Popup
	{
		#region IsMouseSensitive

		public bool IsMouseSensitive
		{
			get { return (bool)GetValue(IsMouseSensitiveProperty); }
			set { SetValue(IsMouseSensitiveProperty, value); }
		}

		public static DependencyProperty IsMouseSensitiveProperty = DependencyProperty.Register
		(
			"IsMouseSensitive",
			typeof(bool),
			typeof(ExtendedPopup)
		);
		#endregion // IsMouseSensitive

		#region CoerceIsOpen

		static ExtendedPopup()
		{
			// Adds coercion to IsOpen for this type; the requested value stays the base value, so
			// re-coercing later can restore it.
			Popup.IsOpenProperty.OverrideMetadata
			(
				typeof(ExtendedPopup),
				new FrameworkPropertyMetadata
				(
					null,
					new CoerceValueCallback(CoerceIsOpen)
				)
			);
		}

		private static object CoerceIsOpen(DependencyObject sender,object value)
		{
			ExtendedPopup popup = sender as ExtendedPopup;
			bool isOpen = (bool)value;

			// For example, a requested true while _isDeactivated is set yields false; after
			// reactivation the same request yields true.
			return isOpen && !popup._isDeactivated;
		}

		#endregion // CoerceIsOpen

		#region Deactivate

		private bool _isDeactivated = false;

		private void OnParentPlacementChanged(object sender,EventArgs e)
		{
			UpdatePosition();
		}

		private void OnParentMouseDown(object sender,RoutedEventArgs e)
		{
			Window w = this.GetParent<Window>();

			// Any mouse button pressed anywhere in the window closes the popup; the handler
			// detaches itself first.
			w.PreviewMouseDown -= OnParentMouseDown;
			IsOpen = false;
		}

		private void OnParentDeactivated(object sender,EventArgs e)
		{
			Window w = this.GetParent<Window>();

			if (!IsMouseSensitive)
			{
				w.Activated += OnParentActivated;
                _isDeactivated = true;
                this.CoerceValue(Popup.IsOpenProperty);
            }
			else
			{
				IsOpen = false;
			}
		}

		private void OnParentActivated(object sender,EventArgs e)
		{
			Window w = this.GetParent<Window>();

			w.Activated -= OnParentActivated;
            _isDeactivated = false;
			this.CoerceValue(Popup.IsOpenProperty);
		}
		#endregion // Deactivate

		#region OnOpened / OnClosed / UpdatePosition

		protected override void OnOpened(EventArgs e)
		{
			Window w = this.GetParent<Window>();

			if (IsMouseSensitive)
			{
				w.PreviewMouseDown += OnParentMouseDown;
			}
			w.LocationChanged += OnParentPlacementChanged;
			w.SizeChanged += OnParentPlacementChanged;
			w.Deactivated += OnParentDeactivated;

			base.OnOpened(e);
		}

		protected override void OnClosed(EventArgs e)
		{
			Window w = this.GetParent<Window>();

			if (IsMouseSensitive)
			{
				w.PreviewMouseDown -= OnParentMouseDown;
			}
			w.LocationChanged -= OnParentPlacementChanged;
			w.SizeChanged -= OnParentPlacementChanged;
			w.Deactivated -= OnParentDeactivated;

			base.OnClosed(e);
		}

		/// <summary>
		/// Looked up once for all instances; UpdatePosition invokes it on this popup with no
		/// arguments.
		/// </summary>
		private static MethodInfo _updatePosition =
			typeof(Popup).GetMethod
			(
				"UpdatePosition",
				BindingFlags.Instance | BindingFlags.NonPublic
			);

		protected void UpdatePosition()
		{
			_updatePosition.Invoke(this,null);
		}
		#endregion // OnOpened / OnClosed / UpdatePosition
	}
}
