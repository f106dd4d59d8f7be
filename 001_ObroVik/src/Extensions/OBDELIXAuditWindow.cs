/*
 * Tracks one window, identified by its class path below the host, together with a chain of owner
 * entries for its ancestors below the host. Effective visibility is the entry's own flag combined
 * with its owners' flags. When that visibility changes for an entry with a class path, the new
 * state is marshalled and sent to the receiver window while window updates on the host are locked.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ObroVik.MSO;
using ObroVik.OL;
using ObroVik.XP;

namespace ObroVik.Extensions
{
	internal class OBDELIXAuditWindow
	{
		/// <summary>
		/// Set when the tracked window's parent is neither zero nor the host; the owner's own
		/// Handle setter repeats this, so the chain reaches up to the host.
		/// </summary>
		OBDELIXAuditWindow fOwner;
		private IntPtr fHostHandle = IntPtr.Zero;
		private bool fVisible = false;		
		ObdelixItemType fObdelixItem = ObdelixItemType.OlUnknown;
		private string fClassPath;
		internal OBDELIXAuditWindowParam auditWindowParam;
		IntPtr fHandle = IntPtr.Zero;
		
		
		public OBDELIXAuditWindow(IntPtr hostHandle, ObdelixItemType itemType, string classPath)
		{
			fObdelixItem = itemType;
			fClassPath = classPath;
			fHostHandle = hostHandle;
		}
		public void Dispose()
		{
			if(fOwner != null)
			{
				fOwner.Dispose();
				fOwner = null;
			}
		}
		public bool Visible
		{
			get
			{
				// Own flag AND owner chain: own true with a hidden owner gives false, and own
				// false gives false whatever the owners say.
				bool result = fVisible;
				if(fVisible)
				{	
					if(fOwner != null)
						result = fOwner.Visible;
				}
				return result;
			}
		}
		public bool UpdateVisible(IntPtr handle, bool visible)
		{
			bool isFound = false;
			
			bool oldVisible = Visible;
			if(Handle == handle)
			{
				isFound = true;
				fVisible = visible;
			}else{
				if(fOwner != null)
					isFound = fOwner.UpdateVisible(handle, visible);
			}
			
			if(isFound)
			{
				bool newVisible = Visible;			
				// Owner entries have an empty class path, so they never send themselves; a change
				// in an owner is reported by the entry whose Visible it alters.
				if (oldVisible != newVisible && fClassPath != string.Empty)
				{
					// when we use fixed outlook window's parameters - we have to send a message to host form from this place
					auditWindowParam.itemType = fObdelixItem;
					auditWindowParam.Handle = Handle;
					auditWindowParam.HostHandle = fHostHandle;
					auditWindowParam.Visible = newVisible;         
                    
                    WindowsAPI.APILockWindowUpdate(fHostHandle); //Obdelix Form is being created here
                    
                    try
                    {
                        SendMessageToReceiverWindow(ref auditWindowParam);                        
                    }
                    finally
                    {
                        WindowsAPI.APILockWindowUpdate(IntPtr.Zero);
                    }
				}
			}
			return isFound;
		}
		public void UpdateHandle(IntPtr handle)
		{
			string itemPath = Utils.GetWindowPath(fHostHandle, handle);
			if(itemPath == fClassPath)
			{
				// "v" of WS_VISIBLE
				int dwStyle = (int)WindowsAPI.GetWindowLongCheckUnicode(handle, WindowsAPI.GWL_STYLE);
				bool visible = (dwStyle & WindowsAPI.idWS_VISIBLE) > 0;
				
				// A replaced handle is first marked hidden, so a visible old window is reported as
				// hidden before the new one is reported.
				if(handle != Handle)
				{
					UpdateVisible(Handle, false);
				}
				Handle = handle;
				UpdateVisible(handle, visible);
			}
		}
		public void DestroyHandle(IntPtr handle)
		{
		}
		
		//when we use fixed outlook window's parameters - we have to send a message to host form from this place
		internal void SendMessageToReceiverWindow(ref OBDELIXAuditWindowParam awp)
		{
			IntPtr lParamUnmanaged = IntPtr.Zero;
			try
			{
				// The unmanaged copy lives only for the send call, and finally frees it even when
				// the send throws.
				lParamUnmanaged = Marshal.AllocHGlobal(Marshal.SizeOf(awp));
				Marshal.StructureToPtr(awp, lParamUnmanaged, false);

				Utils.SendMessageFindWindows(WindowsAPI.GetDesktopWindow(), IntPtr.Zero,
					Utils.OBDELIXOeReceiverWindowCaption, "",
					(int)SubclassMessages.msgObdelixCommand,
					(IntPtr)88,
					lParamUnmanaged, false);

			}
			finally
			{
                if (lParamUnmanaged != IntPtr.Zero)
				    Marshal.FreeHGlobal(lParamUnmanaged);
			}
		}
						
		public IntPtr Handle
		{
			get
			{
				return fHandle;
			}
			set
			{
				if(value != Handle)
				{
					fHandle = value;

					// audit source Outlook Windows
					IntPtr ownerHandle = WindowsAPI.GetParent(fHandle);
					if (ownerHandle != IntPtr.Zero && ownerHandle != fHostHandle)
					{
						if(fOwner == null)
						{
							fOwner = new OBDELIXAuditWindow(fHostHandle, ObdelixItem, string.Empty);
						}
						fOwner.Handle = ownerHandle;
						// "v" of WS_VISIBLE
						int dwStyle = (int)WindowsAPI.GetWindowLongCheckUnicode(ownerHandle, WindowsAPI.GWL_STYLE);
						// The owner's flag comes straight from WS_VISIBLE and bypasses
						// UpdateVisible, so setting it sends nothing.
						fOwner.fVisible = (dwStyle & WindowsAPI.idWS_VISIBLE) > 0;
					}
				}
			}
		}

		public ObdelixItemType ObdelixItem
		{
			get
			{
				return fObdelixItem;
			}
			set
			{
				fObdelixItem = value;
			}
		}
	}
}
