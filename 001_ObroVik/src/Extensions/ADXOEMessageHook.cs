/*
 * Watches messages sent to the host's windows and always passes the call on to the next hook. It
 * reads the CWPSTRUCT only when the hook code is 0. Focus messages set the parent's
 * ActiveFormHandle, and activation records LoseFocusHandle. Create, show and position messages
 * keep the audit list in step, but only while the parent owns the hook atom.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ObroVik.MSO;
using ObroVik.OL;
using ObroVik.XP;

namespace ObroVik.Extensions
{
	internal class ADXOEMessageHook : OBDELIXMessageHook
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
		public ADXOEMessageHook(IntPtr ObdelixHostHandle, ADXOEHook parent):base(ObdelixHostHandle)
		{
			fParent = parent;
		}
		protected override int CallbackFunction(int code, IntPtr wParam, IntPtr lParam)
		{
			IntPtr hFormHandle = IntPtr.Zero;
			if (code == 0)
			{
				msg = (WindowsAPI.CWPSTRUCT)Marshal.PtrToStructure(lParam, typeof(WindowsAPI.CWPSTRUCT));
				switch (msg.message)
				{
					case 6: //WM_ACTIVATE. This is for Escape to Browse.
						{
							// The low word is the activation state (0 means deactivated) and the
							// high word is the minimized flag, so only activation of a
							// non-minimized window is recorded.
							int nStateCode = unchecked((int)(long)msg.wParam) & 0xFFFF;
							int fIsMinimized = (unchecked((int)(long)msg.wParam) >> 16);
							if (nStateCode != 0 && fIsMinimized == 0)
							{
								string strWndClassName = WindowsAPI.GetClassName(msg.hWnd);
								if (strWndClassName == "Outlook Express Browser Class" || strWndClassName == "ATH_Note")
								{
									fParent.LoseFocusHandle = msg.hWnd;
								}
							}
							break;
						}
					case 7: //WM_SETFOCUS
						{
							if (!Utils.IsObdelixFormHandle(msg.hWnd, ref hFormHandle))
								fParent.ActiveFormHandle = IntPtr.Zero;
							else
								fParent.ActiveFormHandle = hFormHandle;
							break;
						}
					case 8: //WM_KILLFOCUS
						{
							// For WM_KILLFOCUS the wParam is the window gaining focus, so that
							// window, not msg.hWnd, decides the active form.
							if (!Utils.IsObdelixFormHandle(msg.wParam, ref hFormHandle))
								fParent.ActiveFormHandle = IntPtr.Zero;
							else 
								fParent.ActiveFormHandle = hFormHandle;
							break;
						}
					case 24: //WM_SHOWWINDOW
						{
							if (!Parent.HookAlreadyExists)
							{
								// Only a wParam of exactly 1 counts as shown.
								bool visible = (int)msg.wParam == 1;
								Parent.AuditWindowList.UpdateVisible(msg.hWnd, visible);
							}
							break;
						}
					// When this message comes from a ToolbarWindow32 window, it sets MenuActive if
					// wParam is 1 and clears it otherwise.
					case 1097:
						{
							if (WindowsAPI.GetClassName(msg.hWnd) == "ToolbarWindow32")
								fParent.MenuActive = (int)msg.wParam == 1;
							break;
						}
					case 1: //WM_CREATE
						{
							if (!Parent.HookAlreadyExists)
							{
								// before WM_SHOWWINDOW
								Parent.AuditWindowList.UpdateHandle(msg.hWnd);
							}
							break;
						}
					case 70: //WM_WINDOWPOSCHANGING. This is for Outlook Express Preview Pane
						{						
							if (Utils.GetWindowClassName(msg.hWnd) == "Outlook Express Message List")
							{							
								WindowsAPI.WINDOWPOS wp = (WindowsAPI.WINDOWPOS)Marshal.PtrToStructure(msg.lParam, typeof(WindowsAPI.WINDOWPOS));

								//visible if size is bigger than 10
								WindowsAPI.RECT wr;
								WindowsAPI.GetWindowRect(WindowsAPI.GetParent(msg.hWnd), out wr);
								// The preview pane counts as visible when the message list's
								// proposed size leaves at least 10 pixels of its parent free in
								// height or width. A 600-high parent with cy 400 leaves 200, so it
								// is visible; cy 595 with equal widths leaves 5 and 0, so it is
								// hidden.
								bool IsVisible = (((wr.Bottom - wr.Top - wp.cy) >= 10) || ((wr.Right - wr.Left - wp.cx) >= 10));
								IntPtr previewWindow = IntPtr.Zero;
								previewWindow = Parent.AuditWindowList.GetHandleOfItem(ObdelixItemType.OePreviewPane);
								if (previewWindow != IntPtr.Zero)
									Parent.AuditWindowList.UpdateVisible(previewWindow, IsVisible);
							}
							break;
						}
				}
			}
			return WindowsAPI.CallNextHookEx(HookHandle, code, wParam, lParam);
		}
	}
}
