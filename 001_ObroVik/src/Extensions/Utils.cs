using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace ObroVik.Extensions
{
	/// <summary>
	/// Window helpers over WindowsAPI.
	/// </summary>
	internal static class Utils
	{
		/// <summary>
		/// Caption of the window that receives the Outlook Express pane notifications.
		/// </summary>
		public const string OBDELIXOeReceiverWindowCaption = "OBDELIXOeReceiverWindow";

		public static string GetWindowClassName(IntPtr hWnd)
		{
			return hWnd == IntPtr.Zero ? string.Empty : WindowsAPI.GetClassName(hWnd);
		}

		/// <summary>
		/// An empty caption or class name matches any window.
		/// </summary>
		static bool Matches(IntPtr hWnd, string caption, string className)
		{
			return (string.IsNullOrEmpty(caption) || WindowsAPI.GetWindowText(hWnd) == caption)
				&& (string.IsNullOrEmpty(className) || WindowsAPI.GetClassName(hWnd) == className);
		}

		/// <summary>
		/// The first child of hParent (any descendant when recursive) with the caption and class name;
		/// a non-empty parentClassName also asks for a direct parent of that class.
		/// </summary>
		public static IntPtr FindChildWindow(IntPtr hParent, string caption, string className, string parentClassName, bool recursive)
		{
			foreach (IntPtr child in WindowsAPI.GetChildWindows(hParent))
			{
				if (Matches(child, caption, className)
					&& (string.IsNullOrEmpty(parentClassName) || WindowsAPI.GetClassName(hParent) == parentClassName))
					return child;
				if (recursive)
				{
					IntPtr found = FindChildWindow(child, caption, className, parentClassName, true);
					if (found != IntPtr.Zero)
						return found;
				}
			}
			return IntPtr.Zero;
		}

		/// <summary>
		/// A main window of this process with the class name whose caption is the given one, or, when not
		/// exactCaption, contains it (a host frame shows "Document1 - ...").
		/// </summary>
		public static IntPtr FindMainWindowInProcess(IntPtr hParent, string caption, string className, bool exactCaption)
		{
			foreach (IntPtr child in WindowsAPI.GetChildWindows(hParent))
			{
				if (WindowsAPI.GetClassName(child) != className)
					continue;
				string text = WindowsAPI.GetWindowText(child);
				if (exactCaption ? text == caption : text.IndexOf(caption ?? string.Empty, StringComparison.Ordinal) >= 0)
					return child;
			}
			return IntPtr.Zero;
		}

		/// <summary>
		/// Sends the message to every child of hParent (every descendant when recursive) that follows
		/// hChildAfter and has the caption and class name; returns how many got it.
		/// </summary>
		public static int SendMessageFindWindows(IntPtr hParent, IntPtr hChildAfter, string caption, string className, int msg, IntPtr wParam, IntPtr lParam, bool recursive)
		{
			int count = 0;
			List<IntPtr> children = WindowsAPI.GetChildWindows(hParent);
			int start = hChildAfter == IntPtr.Zero ? 0 : children.IndexOf(hChildAfter) + 1;
			for (int i = start; i < children.Count; i++)
			{
				if (Matches(children[i], caption, className))
				{
					WindowsAPI.SendMessage(children[i], msg, wParam, lParam);
					count++;
				}
				if (recursive)
					count += SendMessageFindWindows(children[i], IntPtr.Zero, caption, className, msg, wParam, lParam, true);
			}
			return count;
		}

		/// <summary>
		/// The class names from below hostHandle down to hWnd, joined by backslashes; empty when hWnd is
		/// not under hostHandle.
		/// </summary>
		public static string GetWindowPath(IntPtr hostHandle, IntPtr hWnd)
		{
			string path = string.Empty;
			for (IntPtr h = hWnd; h != IntPtr.Zero; h = WindowsAPI.GetParent(h))
			{
				if (h == hostHandle)
					return path;
				path = path.Length == 0 ? GetWindowClassName(h) : GetWindowClassName(h) + "\\" + path;
			}
			return string.Empty;
		}

		/// <summary>
		/// True when hWnd is a task pane or inside one; formHandle then gets the pane's handle.
		/// </summary>
		public static bool IsObdelixFormHandle(IntPtr hWnd, ref IntPtr formHandle)
		{
			for (Control c = hWnd == IntPtr.Zero ? null : Control.FromHandle(hWnd); c != null; c = c.Parent)
			{
				if (c is OBDELIXForm)
				{
					formHandle = c.Handle;
					return true;
				}
			}
			return false;
		}

		const string WebBrowserClassName = "Internet Explorer_Server";

		/// <summary>
		/// The web browser hWnd belongs to: a WebBrowser control or the browser's document window.
		/// </summary>
		public static Control GetWebBrowserFromChildHandle(IntPtr hWnd)
		{
			for (Control c = hWnd == IntPtr.Zero ? null : Control.FromHandle(hWnd); c != null; c = c.Parent)
			{
				if (c is WebBrowser || c.Name == WebBrowserClassName)
					return c;
			}
			return null;
		}

		public static bool IsWebBrowser(IntPtr hWnd)
		{
			return GetWebBrowserFromChildHandle(hWnd) != null;
		}

		/// <summary>
		/// The window under the host's main window that panes of the item type are embedded in: the
		/// document area of Word, Excel or PowerPoint.
		/// </summary>
		public static IntPtr GetAppWindowHandle(int hostVersion, ObdelixItemType itemType, IntPtr hostHandle)
		{
			string className;
			switch (itemType)
			{
				case ObdelixItemType.PPMain:
				case ObdelixItemType.PPDocument:
					className = "MDIClient";
					break;
				case ObdelixItemType.WDMain:
				case ObdelixItemType.WDDocument:
					className = "_WwF";
					break;
				case ObdelixItemType.XLMain:
				case ObdelixItemType.XLWorkbook:
					className = "XLDESK";
					break;
				default:
					return IntPtr.Zero;
			}
			return FindChildWindow(hostHandle, "", className, "", true);
		}

		/// <summary>
		/// The width (Left, Right) or height (Top, Bottom) of the task pane docked at that edge of the app
		/// window, or 0 when there is none.
		/// </summary>
		public static int GetSize(IntPtr appHandle, OBDELIXWindowLayout layout)
		{
			foreach (IntPtr child in WindowsAPI.GetChildWindows(appHandle))
			{
				Control c = Control.FromHandle(child);
				if (!(c is OBDELIXForm))
					continue;
				switch (layout)
				{
					case OBDELIXWindowLayout.Left:
						if (c.Dock == DockStyle.Left) return c.Width;
						break;
					case OBDELIXWindowLayout.Right:
						if (c.Dock == DockStyle.Right) return c.Width;
						break;
					case OBDELIXWindowLayout.Top:
						if (c.Dock == DockStyle.Top) return c.Height;
						break;
					case OBDELIXWindowLayout.Bottom:
						if (c.Dock == DockStyle.Bottom) return c.Height;
						break;
				}
			}
			return 0;
		}

		/// <summary>
		/// Copies every value of source into destination (created when null), so later changes to the
		/// source do not reach it.
		/// </summary>
		public static void CopyAppWindowProperty(ref AppWindowProperty destination, AppWindowProperty source)
		{
			if (destination == null)
				destination = new AppWindowProperty();
			destination.HostHandle = source.HostHandle;
			destination.WindowHandle = source.WindowHandle;
			destination.ReceiverHandle = source.ReceiverHandle;
			destination.ItemType = source.ItemType;
			destination.Offset = source.Offset;
			destination.Layout = source.Layout;
			destination.ContainerType = source.ContainerType;
			destination.HostVersion = source.HostVersion;
			destination.Splitter = source.Splitter;
			destination.AlwaysShowHeader = source.AlwaysShowHeader;
			destination.CloseButton = source.CloseButton;
			destination.SplitterButton = source.SplitterButton;
			destination.RegionBorder = source.RegionBorder;
			destination.Caption = source.Caption;
		}

		/// <summary>
		/// The class of PowerPoint's main window for a version (9 = 2000 ... 14 = 2010).
		/// </summary>
		public static string PowerPointWindowClass(int hostVersion)
		{
			switch (hostVersion)
			{
				case 9: return "PP9FrameClass";
				case 10: return "PP10FrameClass";
				case 11: return "PP11FrameClass";
				case 12: return "PP12FrameClass";
				default: return "PPTFrameClass";
			}
		}
	}
}
