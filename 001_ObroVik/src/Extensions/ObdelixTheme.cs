using System;
using System.Drawing;
using System.Windows.Forms;

namespace ObroVik.Extensions
{
	/// <summary>
	/// Colours and frames of the host's theme.
	/// </summary>
	internal class ObdelixTheme
	{
		/// <summary>
		/// Office 2007 and 2010 (versions 12 and 14) paint task panes light blue; older versions
		/// use the system control colour.
		/// </summary>
		internal Color GetBackColor(int hostVersion)
		{
			if (hostVersion >= (int)OBDELIXHostVersion.v2007)
				return Color.FromArgb(213, 228, 242);
			return SystemColors.Control;
		}
		/// <summary>
		/// Draws a frame of width size on the given sides of the window, offset pixels inside its
		/// edge: a flat line in simple mode, the theme's border colour in themed mode.
		/// </summary>
		internal void DrawFrameAPI(IntPtr handle, int size, DrawMode mode, int offset, Border3DSide sides)
		{
			Control control = Control.FromHandle(handle);
			if (control == null || size <= 0)
				return;
			Color color = mode == DrawMode.drwThemed ? Color.FromArgb(101, 147, 207) : SystemColors.ControlDark;
			Rectangle r = control.ClientRectangle;
			r.Inflate(-offset, -offset);
			using (Graphics g = control.CreateGraphics())
			{
				ControlPaint.DrawBorder(g, r,
					color, (sides & Border3DSide.Left) != 0 ? size : 0, ButtonBorderStyle.Solid,
					color, (sides & Border3DSide.Top) != 0 ? size : 0, ButtonBorderStyle.Solid,
					color, (sides & Border3DSide.Right) != 0 ? size : 0, ButtonBorderStyle.Solid,
					color, (sides & Border3DSide.Bottom) != 0 ? size : 0, ButtonBorderStyle.Solid);
			}
		}
	}
}
