/*
 * Declares a Control subclass with no members of its own.
 */
using System.Windows;
using System.Windows.Controls;

namespace item.FenriVo.Wpf.Controls
{
	public class NumericTextBlock
		: Control
    {
	}
}
