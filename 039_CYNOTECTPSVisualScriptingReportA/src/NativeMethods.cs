/*
 * Declares the user32 functions that locate a child window by class and read its screen rectangle.
 * GetClassName and FindWindowEx use Unicode marshalling to match their StringBuilder and string
 * parameters.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
	internal static class NativeMethods
	{
		[DllImport("user32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
		internal static extern int GetClassName(IntPtr hWnd, StringBuilder lpClassName, int nMaxCount);

		[DllImport("user32.dll", CharSet = CharSet.Unicode)]
		internal static extern IntPtr FindWindowEx(IntPtr hwndParent, IntPtr hwndChildAfter, string lpszClass, string lpszWindow);

		internal class User32
		{
			// BOOL GetWindowRect(HWND hwnd, LPRECT lpRect);
			[DllImport("user32.dll")]
			public static extern bool GetWindowRect(IntPtr hWnd, ref Rect rect);

			/// <summary>
			/// The field order left, top, right, bottom matches the Win32 RECT layout that
			/// GetWindowRect fills in.
			/// </summary>
			public struct Rect
			{
				public readonly int left;
				public readonly int top;
				public readonly int right;
				public readonly int bottom;
			}
		}
	}
}
