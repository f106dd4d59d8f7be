/*
 * Coordinates the hooks on an Outlook Express host window. The constructor creates a message hook,
 * a keyboard hook and a current-thread message hook, gives each the host handle and this object as
 * parent, and seeds the audit list with five class paths under the host. The message hook writes
 * focus, activation and menu state back here. It updates the audit list only while this instance
 * owns a named atom. Dispose releases the hooks and the list before giving up the atom.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ObroVik.MSO;
using ObroVik.OL;
using ObroVik.XP;

namespace ObroVik.Extensions
{
	internal class ADXOEHook : OBDELIXCustomHostHook
	{	
		#region Fields
		private ADXOEMessageHook obdelixOeMessageHook;
		private ADXOEKeyboardHook obdelixOeKeyboardHook;
		private ADXOEMessageHookInCurrentThread obdelixOeMessageHookInCurrentThread;
		private const string oeHook_Atom_Name = "@ADXOEHookAtom@";
		private ushort oeHook_Atom = 0;
		/// <summary>
		/// Starts true so that the first read looks the atom up; once this instance has created the
		/// atom, the flag stays false and no more lookups happen.
		/// </summary>
		private bool fHookAlreadyExists = true;
		private ObdelixOEShowWindowHandler showWindowHandler;
		IntPtr fHostHandle;
		OBDELIXAuditWindowList fAuditWindowList;
		bool fMenuActive;
		private IntPtr fReceiverWindowHandle = IntPtr.Zero;

        OBDELIXHostVersion fHostVersion = OBDELIXHostVersion.vUnknown;

		#endregion
		#region Properties
        internal OBDELIXHostVersion HostVersion
        {
            get
            {
                return fHostVersion;
            }
        }

		public IntPtr HostHandle
        {
            get
            {
                return fHostHandle;
            }
            set
            {
                // Only a real change rebuilds the list: the old entries are disposed and cleared,
                // then the five paths are added again for the new host.
                if (fHostHandle != value)
                {
                    RemoveExplorerItems();
                    fHostHandle = value;
                    AddExplorerItems();
                }
            }
        }
        internal bool HookAlreadyExists
		{
			get
			{
				// While the flag is true, each read repeats the lookup, so a waiting instance can
				// take over once the owner deletes the atom. The instance that finds no atom adds
				// it and reports false, which marks it as the one that updates the audit list.
				if(fHookAlreadyExists)
				{					
					fHookAlreadyExists = WindowsAPI.FindAtom(oeHook_Atom_Name) > 0;							
					if(!fHookAlreadyExists)
					{						
						oeHook_Atom = WindowsAPI.AddAtom(oeHook_Atom_Name);
						fHookAlreadyExists = false;						
					}
				}
				return fHookAlreadyExists;
			}
            set
            {
                // oeHook_Atom is non-zero only in the instance that added the atom.
                if (oeHook_Atom > 0)
                {
                    // Only the owner's clearing is acted on: its atom is deleted so a later
                    // instance can take over.
                    if (value == false)
                    {                        
                        oeHook_Atom = WindowsAPI.FindAtom(oeHook_Atom_Name);
                        if (oeHook_Atom > 0)
                            oeHook_Atom = WindowsAPI.DeleteAtom(oeHook_Atom);
                        fHookAlreadyExists = false;
                    }
                }
            }
        }
		public OBDELIXAuditWindowList AuditWindowList
		{
			get
			{
				return fAuditWindowList;
			}
		}
		public bool MenuActive
		{
			get
			{
				return fMenuActive;
			}
			set
			{
				fMenuActive = value;
			}
		}
		public IntPtr ReceiverWindowHandle
		{
			get
			{
				// Searched by caption under the desktop on every read until it is found, then
				// cached.
				if(fReceiverWindowHandle == IntPtr.Zero)
					fReceiverWindowHandle = Utils.FindChildWindow(WindowsAPI.GetDesktopWindow(), Utils.OBDELIXOeReceiverWindowCaption,"","",false);
				return fReceiverWindowHandle;
			}
		}
		#endregion
		#region Hook Internal
		
		internal IntPtr LoseFocusHandle = IntPtr.Zero;
		
		#region Constructor
		internal ADXOEHook(IntPtr ApplicationHostHandle, OBDELIXHostVersion AHostVersion)
		{
			fHostHandle = ApplicationHostHandle;
			fMenuActive = false;
			fHostVersion = AHostVersion;
			obdelixOeMessageHook = new ADXOEMessageHook(fHostHandle, this);
			obdelixOeKeyboardHook = new ADXOEKeyboardHook(fHostHandle, this);
			obdelixOeMessageHookInCurrentThread = new ADXOEMessageHookInCurrentThread(fHostHandle, this);
			
			fAuditWindowList = new OBDELIXAuditWindowList();
			AddExplorerItems();
		}
		/// <summary>
		/// An entry takes a created window's handle only when that window's Utils.GetWindowPath
		/// equals the entry's path exactly.
		/// </summary>
		public void AddExplorerItems()
		{
			string path = "Outlook Express Message View\\Outlook Express Message List";
			fAuditWindowList.AddItem(fHostHandle, ObdelixItemType.OeMail, path);
			
			path = "Outlook Express Navigation Pane\\Outlook Express Pane Frame\\ThorTreeViewWndClass";
			fAuditWindowList.AddItem(fHostHandle, ObdelixItemType.OeFolderList, path);
			
			path = "Outlook Express Navigation Pane\\Outlook Express Pane Frame\\Outlook Express Address Book Control";
			fAuditWindowList.AddItem(fHostHandle, ObdelixItemType.OeContacts, path);
			
			path = "Outlook Express Message View\\ME_DocHost";
			fAuditWindowList.AddItem(fHostHandle, ObdelixItemType.OePreviewPane, path);
			
			path = "Outlook Express Outlook Bar\\Outlook Express Outlook Bar Frame";
			fAuditWindowList.AddItem(fHostHandle, ObdelixItemType.OeOutlookBar, path);
		}
		public void RemoveExplorerItems()
		{
			fAuditWindowList.ClearItems();
		}
		#endregion

        public void DoShowWindowEvent(ObdelixItemType Item, IntPtr Handle, bool Visible)
		{
			// Nothing is raised when there are no subscribers or the handle is zero.
			if (showWindowHandler != null && Handle != IntPtr.Zero)
				showWindowHandler(Item, Handle, Visible);
		}

		#region Public Hook Events
		internal event ObdelixOEShowWindowHandler ShowWindow
		{
			// Synchronized accessors lock this instance, so concurrent subscriptions are not lost.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				showWindowHandler += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				showWindowHandler -= value;
			}
		}
		#endregion
		
		#region Public Methods
		public void Dispose()
		{
			if(obdelixOeMessageHook != null)
				obdelixOeMessageHook.Dispose();
			if(obdelixOeMessageHookInCurrentThread != null)
				obdelixOeMessageHookInCurrentThread.Dispose();
			if(obdelixOeKeyboardHook != null)
				obdelixOeKeyboardHook.Dispose();
			if(fAuditWindowList != null)
				fAuditWindowList.Dispose();
			// Only the owning instance's setter deletes the atom.
			HookAlreadyExists = false;
		}
		#endregion
		#endregion
	}
}
