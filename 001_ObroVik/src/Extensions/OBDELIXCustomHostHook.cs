using System;

namespace ObroVik.Extensions
{
	/// <summary>
	/// Base of a host's hooks: its message hooks report here which task pane has the focus.
	/// </summary>
	internal abstract class OBDELIXCustomHostHook
	{
		IntPtr fActiveFormHandle = IntPtr.Zero;

		/// <summary>
		/// The task pane that has the focus, or zero.
		/// </summary>
		internal IntPtr ActiveFormHandle
		{
			get
			{
				return fActiveFormHandle;
			}
			set
			{
				fActiveFormHandle = value;
			}
		}
	}
}
