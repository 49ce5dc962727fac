/*
 * Keeps the dotted string inside a StringData Value in step with four byte properties, with Byte4
 * as the first octet and Byte1 as the last. Changing any byte rebuilds the string through
 * UpdateString; a PropertyChanged for Value on the StringData, or applying the template, parses
 * the string back into the bytes through UpdateBytes. The _isUpdating flag stops each direction
 * from triggering the other while it runs.
 */
using item.FenriVo.Models.DataObjects;
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace item.FenriVo.Wpf.Controls
{
	public class IPAddress
		: Control
	{
		#region Value

		public static readonly DependencyProperty ValueProperty =
			DependencyProperty.Register
			(
				"Value",
				typeof(StringData),
				typeof(IPAddress),
				new FrameworkPropertyMetadata
				(
					new PropertyChangedCallback(ValueChanged)
				)
			);
		public StringData Value
		{
			get { return (StringData)GetValue(ValueProperty); }
			set { SetValue(ValueProperty,value); }
		}
		#endregion // Value
		#region Byte1

		public static readonly DependencyProperty Byte1Property =
			DependencyProperty.Register
			(
				"Byte1",
				typeof(byte),
				typeof(IPAddress),
				new FrameworkPropertyMetadata
				(
					new PropertyChangedCallback(ByteChanged)
				)
			);
		public byte Byte1
		{
			get { return (byte)GetValue(Byte1Property); }
			set { SetValue(Byte1Property,value); }
		}
		#endregion // Byte1
		#region Byte2

		public static readonly DependencyProperty Byte2Property =
			DependencyProperty.Register
			(
				"Byte2",
				typeof(byte),
				typeof(IPAddress),
				new FrameworkPropertyMetadata
				(
					new PropertyChangedCallback(ByteChanged)
				)
			);
		public byte Byte2
		{
			get { return (byte)GetValue(Byte2Property); }
			set { SetValue(Byte2Property,value); }
		}
		#endregion // Byte2
		#region Byte3

		public static readonly DependencyProperty Byte3Property =
			DependencyProperty.Register
			(
				"Byte3",
				typeof(byte),
				typeof(IPAddress),
				new FrameworkPropertyMetadata
				(
					new PropertyChangedCallback(ByteChanged)
				)
			);
		public byte Byte3
		{
			get { return (byte)GetValue(Byte3Property); }
			set { SetValue(Byte3Property,value); }
		}
		#endregion // Byte3
		#region Byte4

		public static readonly DependencyProperty Byte4Property =
			DependencyProperty.Register
			(
				"Byte4",
				typeof(byte),
				typeof(IPAddress),
				new FrameworkPropertyMetadata
				(
					new PropertyChangedCallback(ByteChanged)
				)
			);
		public byte Byte4
		{
			get { return (byte)GetValue(Byte4Property); }
			set { SetValue(Byte4Property,value); }
		}
		#endregion // Byte4

		#region OnApplyTemplate

		public override void OnApplyTemplate()
		{
			base.OnApplyTemplate();

			UpdateBytes();
		}
		#endregion // OnApplyTemplate

		#region UpdateString / UpdateBytes / ValueChanged / ByteChanged

		/// <summary>
		/// Set while either conversion runs: assigning a byte inside UpdateBytes raises
		/// ByteChanged, and without this guard UpdateString would rewrite the string from
		/// half-updated bytes.
		/// </summary>
		private bool _isUpdating = false;

		private void UpdateString()
		{
			if (!_isUpdating && Value != null)
			{
				try
				{
					_isUpdating = true;

					Value.Value =
						$"{Byte4}." +
						$"{Byte3}." +
						$"{Byte2}." +
						$"{Byte1}";
				}
				finally
				{
					_isUpdating = false;
				}
			}
		}

		private void UpdateBytes()
		{
			if (!_isUpdating && 
				Value != null && 
				Value.Value != null)
			{
				try
				{
					_isUpdating = true;

					string[] bytes = Value.Value.Split('.');

					// Strings without exactly four parts leave the bytes unchanged; a part that is
					// not a number from 0 to 255 makes Convert.ToByte throw, and finally still
					// clears the flag.
					if (bytes.Length == 4)
					{
						Byte1 = Convert.ToByte(bytes[3]);
						Byte2 = Convert.ToByte(bytes[2]);
						Byte3 = Convert.ToByte(bytes[1]);
						Byte4 = Convert.ToByte(bytes[0]);
					}
				}
				finally
				{
					_isUpdating = false;
				}
			}
		}

		private static void ValueChanged(DependencyObject d,DependencyPropertyChangedEventArgs e)
		{
			var i = d as IPAddress;

			if (e.OldValue is StringData oldData)
			{
				// Moves the subscription from the old StringData to the new one, so only the
				// current object's changes reach UpdateBytes.
				oldData.PropertyChanged -= i.ValuePropertyChanged;
			}
			if (e.NewValue is StringData newData)
			{
				newData.PropertyChanged += i.ValuePropertyChanged;
			}
		}

		private static void ByteChanged(DependencyObject d,DependencyPropertyChangedEventArgs e)
		{
			if (d is IPAddress i)
			{
				i.UpdateString();
			}
		}

		private void ValuePropertyChanged(object sender,PropertyChangedEventArgs e)
		{
			// nameof(Value) is "Value", matching the string property of StringData, not this
			// control's property.
			if (e.PropertyName == nameof(Value))
			{
				UpdateBytes();
			}
		}
		#endregion // UpdateString / UpdateBytes / ValueChanged / ByteChanged
	}
}
