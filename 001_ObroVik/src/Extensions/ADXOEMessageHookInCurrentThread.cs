/*
 * Keeps the parent's ActiveFormHandle in step with focus changes: it reads the CWPSTRUCT only for
 * hook code 0 and always calls the next hook.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ObroVik.MSO;
using ObroVik.OL;
using ObroVik.XP;

namespace ObroVik.Extensions
{
	internal class ADXOEMessageHookInCurrentThread : OBDELIXMessageHook
	{
		ADXOEHook fParent;
		protected ADXOEHook Parent
		{
			get
			{
				return fParent;
			}
		}
		protected WindowsAPI.CWPSTRUCT msg = new WindowsAPI.CWPSTRUCT();
		public ADXOEMessageHookInCurrentThread (IntPtr ObdelixHostHandle, ADXOEHook parent)
		{
			fParent = parent;
		}
		protected override int CallbackFunction(int code, IntPtr wParam, IntPtr lParam)
		{
			IntPtr hFormHandle = IntPtr.Zero;

			if (code == 0)
			{
				msg = (WindowsAPI.CWPSTRUCT)System.Runtime.InteropServices.Marshal.PtrToStructure(lParam, typeof(WindowsAPI.CWPSTRUCT));

				switch (msg.message)
				{
					// On focus gain, the focused window itself decides the active form.
					case 00000007:
						{
							if (!Utils.IsObdelixFormHandle(msg.hWnd, ref hFormHandle))
								fParent.ActiveFormHandle = IntPtr.Zero;
							else
								fParent.ActiveFormHandle = hFormHandle;
							break;
						}
					case 00000008:
						{
							// On focus loss, the wParam names the window gaining focus, so that
							// window decides; a window that is not a form clears the handle.
							if (!Utils.IsObdelixFormHandle(msg.wParam, ref hFormHandle))
								fParent.ActiveFormHandle = IntPtr.Zero;
							else
								fParent.ActiveFormHandle = hFormHandle;
							break;
						}
				}
			}
			return WindowsAPI.CallNextHookEx(HookHandle, code, wParam, lParam);
		}
	}
}
