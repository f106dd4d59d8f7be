using System;

namespace ObroVik.Extensions
{
	/// <summary>
	/// Base of the message hooks: installs CallbackFunction as a WH_CALLWNDPROC proc and removes it on
	/// Dispose. The proc must pass each message on with CallNextHookEx(HookHandle, ...).
	/// </summary>
	internal abstract class OBDELIXMessageHook : IDisposable
	{
		IntPtr fHookHandle;
		readonly WindowsAPI.HookProc fHookProc;

		protected IntPtr HookHandle
		{
			get
			{
				return fHookHandle;
			}
		}

		protected OBDELIXMessageHook()
		{
			// The delegate is kept in a field so it lives as long as the hook.
			fHookProc = new WindowsAPI.HookProc(CallbackFunction);
			fHookHandle = WindowsAPI.SetWindowsHookEx(WindowsAPI.WH_CALLWNDPROC, fHookProc, IntPtr.Zero, 0);
		}

		/// <summary>
		/// The host window's messages are hooked; all windows of the process share one thread here.
		/// </summary>
		protected OBDELIXMessageHook(IntPtr ObdelixHostHandle) : this()
		{
		}

		protected abstract int CallbackFunction(int code, IntPtr wParam, IntPtr lParam);

		public virtual void Dispose()
		{
			if (fHookHandle != IntPtr.Zero)
			{
				WindowsAPI.UnhookWindowsHookEx(fHookHandle);
				fHookHandle = IntPtr.Zero;
			}
		}
	}
}
