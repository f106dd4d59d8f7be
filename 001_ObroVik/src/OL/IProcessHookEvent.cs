using System;

namespace ObroVik.OL
{
	/// <summary>
	/// An object that watches a window's messages through the Outlook message hook.
	/// </summary>
	internal interface IProcessHookEvent
	{
		/// <summary>
		/// The watched window; zero watches every window.
		/// </summary>
		IntPtr WindowHandle { get; }
		/// <summary>
		/// True when the object wants no more messages; the hook then removes and disposes it.
		/// </summary>
		bool StopWatch { get; }
		void ProcessHookEvent(IntPtr hWnd, int message, IntPtr wParam, IntPtr lParam);
		void START_WM_SETREDRAW(IntPtr hWnd);
		void END_WM_SETREDRAW(IntPtr hWnd);
	}
}
