using System;
using System.Runtime.InteropServices;

namespace ObroVik.Extensions
{
	/// <summary>
	/// The Outlook host's hooks: installs the message and keyboard hooks, which report here the
	/// focused task pane, IME composition, the explorer window's position and the scroll bar.
	/// </summary>
	internal class ADXOLHook : OBDELIXCustomHostHook, IDisposable
	{
		readonly IntPtr fHostHandle;
		readonly OBDELIXHostVersion fHostVersion;
		ADXOLMessageHook fMessageHook;
		ADXOLKeyboardHook fKeyboardHook;
		bool fIsIMEComposition;
		WindowsAPI.WINDOWPOS fExplorerPos;
		IntPtr fScrollBarHandle = IntPtr.Zero;
		bool fScrollBarVisible;

		internal ADXOLHook(IntPtr hostHandle, OBDELIXHostVersion hostVersion)
		{
			fHostHandle = hostHandle;
			fHostVersion = hostVersion;
			fMessageHook = new ADXOLMessageHook(hostHandle, this);
			fKeyboardHook = new ADXOLKeyboardHook(this);
		}

		internal OBDELIXHostVersion HostVersion
		{
			get { return fHostVersion; }
		}

		internal IntPtr HostHandle
		{
			get { return fHostHandle; }
		}

		internal ADXOLMessageHook MessageHook
		{
			get { return fMessageHook; }
		}

		/// <summary>
		/// True between the IME's start and end of composition.
		/// </summary>
		internal bool IsIMEComposition
		{
			get { return fIsIMEComposition; }
			set { fIsIMEComposition = value; }
		}

		/// <summary>
		/// The last position the explorer (host) window is moving to.
		/// </summary>
		internal WindowsAPI.WINDOWPOS ExplorerPos
		{
			get { return fExplorerPos; }
		}

		internal IntPtr ScrollBarHandle
		{
			get { return fScrollBarHandle; }
		}

		internal bool ScrollBarVisible
		{
			get { return fScrollBarVisible; }
		}

		/// <summary>
		/// Notes the explorer window's new position from the WINDOWPOS that lParam points to.
		/// </summary>
		internal void UpdateOLExplorerParam(IntPtr hWnd, IntPtr lParam)
		{
			if (hWnd == fHostHandle && lParam != IntPtr.Zero)
				fExplorerPos = (WindowsAPI.WINDOWPOS)Marshal.PtrToStructure(lParam, typeof(WindowsAPI.WINDOWPOS));
		}

		/// <summary>
		/// Notes the scroll bar that redraws and whether it is visible.
		/// </summary>
		internal void UpdateOLScrollBar(IntPtr hWnd)
		{
			fScrollBarHandle = hWnd;
			fScrollBarVisible = WindowsAPI.IsWindowVisible(hWnd);
		}

		public void Dispose()
		{
			if (fMessageHook != null)
			{
				fMessageHook.Dispose();
				fMessageHook = null;
			}
			if (fKeyboardHook != null)
			{
				fKeyboardHook.Dispose();
				fKeyboardHook = null;
			}
		}
	}
}
