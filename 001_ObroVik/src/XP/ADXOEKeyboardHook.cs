using System;
using System.Windows.Forms;
using ObroVik.Extensions;

namespace ObroVik.XP
{
	/// <summary>
	/// Keyboard hook of the Outlook Express host: while a task pane has the focus and no menu is open,
	/// the pane gets the keys and the host does not.
	/// </summary>
	internal class ADXOEKeyboardHook : OBDELIXKeyboardHook
	{
		ADXOEHook fParent;

		public ADXOEKeyboardHook(IntPtr ObdelixHostHandle, ADXOEHook parent) : base(ObdelixHostHandle)
		{
			fParent = parent;
		}

		protected override int CallbackFunction(int code, IntPtr wParam, IntPtr lParam)
		{
			lockMessage = false;
			if (code == 0 && !fParent.MenuActive && fFormHandle != IntPtr.Zero)
			{
				int vkCode = (int)((long)wParam & 0xFFFFFFFF);
				int keyCode = (int)((long)lParam & 0xFFFFFFFF);
				bool altPressed = AuditKeys[Keys.Menu].State == AuditKeyState.csPressed && (Keys)vkCode != Keys.Menu;
				lockMessage = PreProcessCustomKey(vkCode, keyCode, altPressed) || ProcessKeyAction(vkCode, keyCode);
			}
			if (lockMessage)
			{
				WindowsAPI.CallNextHookEx(HookHandle, code, IntPtr.Zero, IntPtr.Zero);
				return 1;
			}
			return WindowsAPI.CallNextHookEx(HookHandle, code, wParam, lParam);
		}
	}
}
