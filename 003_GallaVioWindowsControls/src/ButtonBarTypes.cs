using System;
using System.Drawing;
using System.Runtime.InteropServices;

namespace GallaVio.Windows.Controls
{
	/// <summary>
	/// How an area is filled. The four gradient values equal the LinearGradientMode values,
	/// because GraphicsHelper.FillGradient casts them to that enum.
	/// </summary>
	public enum FillStyle
	{
		Horizontal = 0,
		Vertical = 1,
		ForwardDiagonal = 2,
		BackwardDiagonal = 3,
		Solid = 4,
		HorizontalCenter = 5,
		VerticalCenter = 6,
		Inherit = 7
	}

	/// <summary>
	/// The visual style of the bar.
	/// </summary>
	public enum ButtonBarStyle
	{
		OutlookXP = 0,
		Outlook = 1,
		VisualStudio = 2,
		OfficeXP = 3,
		Office = 4
	}

	/// <summary>
	/// Whether a group shows large or small icons.
	/// </summary>
	public enum ButtonBarView
	{
		LargeIcons = 0,
		SmallIcons = 1
	}

	/// <summary>
	/// The area of an item that takes the fill and border: the image only, or the whole item.
	/// </summary>
	public enum ButtonBarItemBorder
	{
		Image = 0,
		Full = 1
	}

	/// <summary>
	/// The state a header or item was last drawn in; None means it has not been drawn yet.
	/// </summary>
	internal enum ItemState
	{
		None = 0,
		Normal = 1,
		Hover = 2,
		Hot = Hover,
		Pressed = 3
	}

	internal enum MouseAction
	{
		Down = 0,
		Move = 1,
		Up = 2,
		MouseDown = Down,
		MouseMove = Move,
		MouseUp = Up
	}

	/// <summary>
	/// The Win32 RECT that the uxtheme calls take.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	internal struct RECT
	{
		public int Left;
		public int Top;
		public int Right;
		public int Bottom;

		public RECT(Rectangle r)
		{
			Left = r.Left;
			Top = r.Top;
			Right = r.Right;
			Bottom = r.Bottom;
		}
	}
}
