/*
 * Tests how ADXOEHook reports Outlook Express preview panes. A host form holds a message view with
 * a message list, and a Receiver form records every parameter block sent to it. Tests create
 * hidden preview panes, then show, hide, replace or squeeze them, and check the last record's item
 * type, pane handle, host handle and visibility. Test parallelization is off for the whole
 * assembly, so these windows and hooks never run beside another test's. Every hook made by Hook is
 * disposed with both forms after the test.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ObroVik.Extensions;
using ObroVik.XP;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ObroVik.Tests.Extensions
{
	/// <summary>Windows made of controls named like the host's window classes.</summary>
	static class Win
	{
		public const int WM_CREATE = 1, WM_SETFOCUS = 7, WM_KILLFOCUS = 8, WM_SHOWWINDOW = 24, WM_WINDOWPOSCHANGING = 70;

		public static Control Child(Control parent, string className, bool visible = true)
		{
			Control c = new Panel { Name = className, Visible = visible, Dock = DockStyle.Fill };
			parent.Controls.Add(c);
			// Reading Handle creates the native window now, so it exists before any message is
			// sent to it, even while hidden.
			IntPtr h = c.Handle;
			return c;
		}

		public static Form Shown(Form f)
		{
			f.ShowInTaskbar = false;
			f.Show();
			Application.DoEvents();
			return f;
		}

		public static void Send(Control c, int msg, int wParam = 0, IntPtr lParam = default(IntPtr))
		{
			// SendMessage returns only after the message is handled, so tests can assert right
			// after Send.
			WindowsAPI.SendMessage(c.Handle, msg, new IntPtr(wParam), lParam);
		}

		public static void Send(Control c, int msg, IntPtr wParam)
		{
			WindowsAPI.SendMessage(c.Handle, msg, wParam, IntPtr.Zero);
		}
	}

	/// <summary>The window that receives msgObdelixCommand with the pane parameters.</summary>
	class Receiver : Form
	{
		public readonly List<OBDELIXAuditWindowParam> Got = new List<OBDELIXAuditWindowParam>();

		public Receiver()
		{
			Name = "Receiver";
			Text = Utils.OBDELIXOeReceiverWindowCaption;
		}

		protected override void WndProc(ref Message m)
		{
			// Only msgObdelixCommand with wParam 88 is recorded; the struct behind lParam is
			// copied out while the message is still being handled.
			if (m.Msg == (int)SubclassMessages.msgObdelixCommand && m.WParam == (IntPtr)88)
				Got.Add((OBDELIXAuditWindowParam)Marshal.PtrToStructure(m.LParam, typeof(OBDELIXAuditWindowParam)));
			base.WndProc(ref m);
		}
	}

	public class ExtensionsOutlookExpressHookTests : IDisposable
	{
		readonly Form host = new Form { Name = "Outlook Express Browser Class" };
		readonly Receiver receiver = new Receiver();
		readonly Control view, list;
		readonly List<ADXOEHook> hooks = new List<ADXOEHook>();

		public ExtensionsOutlookExpressHookTests()
		{
			view = Win.Child(host, "Outlook Express Message View");
			list = Win.Child(view, "Outlook Express Message List");
			Win.Shown(host);
			Win.Shown(receiver);
		}

		public void Dispose()
		{
			foreach (ADXOEHook hook in hooks)
				hook.Dispose();
			host.Dispose();
			receiver.Dispose();
		}

		ADXOEHook Hook()
		{
			ADXOEHook hook = new ADXOEHook(host.Handle, OBDELIXHostVersion.v2003);
			hooks.Add(hook);
			return hook;
		}

		/// <summary>A preview pane created hidden and announced as the host would.</summary>
		Control CreatePreview()
		{
			// Created hidden, then WM_CREATE is sent to it by hand.
			Control preview = Win.Child(view, "ME_DocHost", false);
			Win.Send(preview, Win.WM_CREATE);
			return preview;
		}

		void AssertLast(Control pane, bool visible)
		{
			OBDELIXAuditWindowParam p = receiver.Got[receiver.Got.Count - 1];
			Assert.Equal(ObdelixItemType.OePreviewPane, p.itemType);
			Assert.Equal(pane.Handle, p.Handle);
			Assert.Equal(host.Handle, p.HostHandle);
			Assert.Equal(visible, p.Visible);
		}

		[Fact]
		public void PreviewPaneShownAndHiddenReachesReceiver()
		{
			ADXOEHook hook = Hook();
			Control preview = CreatePreview();
			// Creation alone sends no record, but the hook already lists the preview's handle.
			Assert.Empty(receiver.Got);
			Assert.Equal(preview.Handle, hook.AuditWindowList.GetHandleOfItem(ObdelixItemType.OePreviewPane));

			preview.Visible = true;
			Win.Send(preview, Win.WM_SHOWWINDOW, 1);
			AssertLast(preview, true);
			Win.Send(preview, Win.WM_SHOWWINDOW, 0);
			AssertLast(preview, false);
			// One record for the show and one for the hide.
			Assert.Equal(2, receiver.Got.Count);
		}

		[Fact]
		public void FocusInATaskPaneGivesActiveFormHandle()
		{
			ADXOEHook hook = Hook();
			OBDELIXForm pane = new OBDELIXForm { TopLevel = false, Name = "Pane" };
			TextBox edit = new TextBox();
			pane.Controls.Add(edit);
			host.Controls.Add(pane);
			pane.Show();
			Win.Send(edit, Win.WM_SETFOCUS);
			Assert.Equal(pane.Handle, hook.ActiveFormHandle);
			// Focus moving to the message list clears ActiveFormHandle.
			Win.Send(edit, Win.WM_KILLFOCUS, list.Handle);
			Assert.Equal(IntPtr.Zero, hook.ActiveFormHandle);
		}

		[Fact]
		public void ReplacedPaneReportsOldHiddenAndNewByItsOwnStyle()
		{
			Hook();
			Control old = CreatePreview();
			old.Visible = true;
			Win.Send(old, Win.WM_SHOWWINDOW, 1);

			Control replacement = CreatePreview();
			// The old pane is reported hidden; a count of two shows that the new, hidden pane adds
			// no record.
			AssertLast(old, false);
			Assert.Equal(2, receiver.Got.Count);
		}

		[Fact]
		public void OnlyTheAtomOwnerTracksPanesUntilItIsDisposed()
		{
			ADXOEHook first = Hook(), second = Hook();
			Control preview = CreatePreview();
			// Which hook owns the atom depends on order, so the test finds it by HookAlreadyExists
			// rather than assuming the first.
			ADXOEHook owner = first.HookAlreadyExists ? second : first;
			ADXOEHook other = owner == first ? second : first;
			Assert.False(owner.HookAlreadyExists);
			Assert.True(other.HookAlreadyExists);
			Assert.Equal(preview.Handle, owner.AuditWindowList.GetHandleOfItem(ObdelixItemType.OePreviewPane));
			Assert.Equal(IntPtr.Zero, other.AuditWindowList.GetHandleOfItem(ObdelixItemType.OePreviewPane));

			owner.Dispose();
			// Removed so the fixture does not dispose it twice; the WM_CREATE that follows lets
			// the other hook take over tracking.
			hooks.Remove(owner);
			Win.Send(preview, Win.WM_CREATE);
			Assert.False(other.HookAlreadyExists);
			Assert.Equal(preview.Handle, other.AuditWindowList.GetHandleOfItem(ObdelixItemType.OePreviewPane));
		}

		void ListMoving(int cx, int cy)
		{
			// WM_WINDOWPOSCHANGING carries a pointer to WINDOWPOS, so the struct is copied to
			// unmanaged memory, sent synchronously and then freed.
			WindowsAPI.WINDOWPOS wp = new WindowsAPI.WINDOWPOS { hwnd = list.Handle, cx = cx, cy = cy };
			IntPtr p = Marshal.AllocHGlobal(Marshal.SizeOf(wp));
			try
			{
				Marshal.StructureToPtr(wp, p, false);
				Win.Send(list, Win.WM_WINDOWPOSCHANGING, 0, p);
			}
			finally
			{
				Marshal.FreeHGlobal(p);
			}
		}

		[Fact]
		public void PreviewPaneIsVisibleWhileTheListLeavesTenPixels()
		{
			Hook();
			Control preview = CreatePreview();
			// Height down by 10 leaves ten pixels, so the pane is shown; both sizes down by 9 hide
			// it; width down by 10 shows it again.
			ListMoving(view.Width, view.Height - 10);
			AssertLast(preview, true);
			ListMoving(view.Width - 9, view.Height - 9);
			AssertLast(preview, false);
			ListMoving(view.Width - 10, view.Height);
			AssertLast(preview, true);
		}
	}
}
