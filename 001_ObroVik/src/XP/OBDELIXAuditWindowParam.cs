using System;
using System.Runtime.InteropServices;
using ObroVik.Extensions;

namespace ObroVik.XP
{
	/// <summary>
	/// The pane parameters sent to the receiver window with msgObdelixCommand.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	internal struct OBDELIXAuditWindowParam
	{
		public ObdelixItemType itemType;
		public IntPtr Handle;
		public IntPtr HostHandle;
		public bool Visible;
	}
}
