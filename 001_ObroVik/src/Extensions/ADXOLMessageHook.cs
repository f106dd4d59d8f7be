/*
 * Dispatches messages seen by the Outlook message hook. Every message with hook code 0 is first
 * offered to the registered watch objects. It is then used to track the active form, the explorer
 * layout and scrollbars when the host version is v2010, and an IME composition flag on the parent.
 * Watch objects are IProcessHookEvent instances that receive only a fixed set of lifecycle and
 * redraw messages, and they drop out by setting StopWatch. The call is passed on to the next hook
 * unless an exception is caught.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Diagnostics;
using System.Collections;
using ObroVik.MSO;
using ObroVik.OL;

namespace ObroVik.Extensions
{
	internal class ADXOLMessageHook : OBDELIXMessageHook
	{
	    public void AddWatchObjects(IProcessHookEvent watchObject)
	    {
	        // Null is ignored and duplicates are not checked, so an object added twice is notified
	        // twice.
	        if (watchObject != null)
	        {
	            lock (watchObject)
	            {
	                watchObjects.Add(watchObject);
	            }
	        }
	    }

		ADXOLHook fParent;
		ArrayList watchObjects = null;		
		protected IntPtr HostHandle = IntPtr.Zero;
		WindowsAPI.CWPSTRUCT msg = new WindowsAPI.CWPSTRUCT();

		public ADXOLMessageHook(IntPtr ObdelixHostHandle, ADXOLHook parent)
		{
			watchObjects = new ArrayList();
			HostHandle = ObdelixHostHandle;
			fParent = parent;
		}

		public override void Dispose()
		{
			// Watch objects that implement IDisposable are disposed before the list is dropped and
			// the base hook is released.
			for (int i = 0; i < watchObjects.Count; i++)
			{
				if (watchObjects[i] is IDisposable)
					((IDisposable)(watchObjects[i])).Dispose();
			}
			watchObjects = null;
			base.Dispose();
		}
		private void ProcessWatchObjects(IntPtr hWnd, int message, IntPtr wParam, IntPtr lParam)
		{
			// WM_SETREDRAW notifications go to every watch object regardless of its window. A zero
			// wParam (redraw off) calls START and returns; a non-zero wParam calls END and
			// continues to normal dispatch.
			if (message == 11) //WM_SETREDRAW
			{
				for (int i = 0; i < watchObjects.Count; i++)
				{
					if (wParam == IntPtr.Zero)
					{
						((IProcessHookEvent)(watchObjects[i])).START_WM_SETREDRAW(hWnd);
					}else{
						((IProcessHookEvent)(watchObjects[i])).END_WM_SETREDRAW(hWnd);
					}
				}
				if (wParam == IntPtr.Zero) //OL 2010.
				{
					return;
				}
			}
			// Any message outside this list stops here.
			switch (message)
			{
				case 2: //WM_DESTROY
				case 11: //WM_SETREDRAW
				case 16: //WM_CLOSE
				case 24: //WM_SHOWWINDOW
				case 71: //WM_WINDOWPOSCHANGED
				case 130: //WM_NCDESTROY
				case 562: //WM_EXITSIZEMOVE
					break;
				default:
					return;
			}
			
			for (int i = 0; i < watchObjects.Count; i++)
			{
				// A watch object whose WindowHandle is zero receives these messages from every
				// window; any other receives them only from its own window.
				if (((IProcessHookEvent)(watchObjects[i])).WindowHandle == hWnd || ((IProcessHookEvent)(watchObjects[i])).WindowHandle == IntPtr.Zero)
				{
					((IProcessHookEvent)(watchObjects[i])).ProcessHookEvent(hWnd, message, wParam, lParam);
					if (((IProcessHookEvent)(watchObjects[i])).StopWatch)
					{
						if (watchObjects[i] is IDisposable)
							((IDisposable)(watchObjects[i])).Dispose();
						watchObjects.Remove(watchObjects[i]);
						// Stepping back keeps the next object from being skipped. With [A, B] and
						// A stopping at i = 0, A is removed, i goes to -1 and then 0, and B is
						// processed.
						i--;
					}
				}
			}
		}

		protected override int CallbackFunction(int code, IntPtr wParam, IntPtr lParam)
		{
			IntPtr hFormHandle = IntPtr.Zero;
			try
			{
				if (code == 0)
				{
					msg = (WindowsAPI.CWPSTRUCT)System.Runtime.InteropServices.Marshal.PtrToStructure(lParam,
																									  typeof (WindowsAPI.CWPSTRUCT));
					// Watch objects see each message before the focus, layout and IME handling
					// below.
					ProcessWatchObjects(msg.hWnd, msg.message, msg.wParam, msg.lParam);

					switch (msg.message)
					{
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
								if (!Utils.IsObdelixFormHandle(msg.wParam, ref hFormHandle))
									fParent.ActiveFormHandle = IntPtr.Zero;
								else 
									fParent.ActiveFormHandle = hFormHandle;
								break;
							}
                        case 00000070: //WM_WINDOWPOSCHANGING 
					        {
                                if (fParent.HostVersion == OBDELIXHostVersion.v2010)
					            {
					                fParent.UpdateOLExplorerParam(msg.hWnd, msg.lParam);
					            }
        					    
					            break;
					        }
					    case 00000011: //WM_SETREDRAW
					        {
        					    if (fParent.HostVersion == OBDELIXHostVersion.v2010)
					            {
					                if (Utils.GetWindowClassName(msg.hWnd) == "NUIScrollbar")
					                    fParent.UpdateOLScrollBar(msg.hWnd);
					            }
					            break;
					        }
                        // Message 269 sets the parent's IME composition flag and message 270
                        // clears it.
                        case 00000269:
                            {
                                fParent.IsIMEComposition = true;
                                break;
                            }
                        case 00000270:
                            {
                                fParent.IsIMEComposition = false;
                                break;
                            }
						default:
							break;
					}
				}
				return WindowsAPI.CallNextHookEx(HookHandle, code, wParam, lParam);
			}
			catch (Exception ex)
			{
				Log.AddException(ex.Message, string.Format("ADXOLMessageHook.CallbackFunction code = {0}, wParam = {1},  lParam = {2} \n{3}",
				new object[] {code, wParam, lParam, ex.StackTrace}));
				return new int();
			}
		}
	}
}
