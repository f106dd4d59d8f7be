/*
 * Checks which keys the keyboard hook of ADXOLHook keeps away from the host window. A host form
 * holds a document panel that logs every key-down it gets, a task pane form with a text box, and a
 * text box named like a browser window. Each test attaches a hook for one host version, moves the
 * focus, posts key presses to the document and treats a key missing from the log as swallowed.
 * Dispose frees the current hook, so every test must call Hook first.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ObroVik.Extensions;
using Xunit;

namespace ObroVik.Tests.Extensions
{
	/// <summary>The host's window: what reaches it was not swallowed by the hook.</summary>
	class HostWindow : Panel
	{
		/// <summary>
		/// Virtual keys of the key-downs that got through, in order; HostGets clears it before each
		/// press.
		/// </summary>
		public readonly List<Keys> Got = new List<Keys>();

		protected override void WndProc(ref Message m)
		{
			if (m.Msg == 0x0100)
				Got.Add((Keys)m.WParam.ToInt32());
			base.WndProc(ref m);
		}
	}

	public class ExtensionsKeyboardHookTests : IDisposable
	{
		const int WM_KEYDOWN = 0x0100, WM_KEYUP = 0x0101;
		readonly Form host = new Form { Name = "rctrl_renwnd32" };
		readonly HostWindow document = new HostWindow { Name = "SUPERGRID", Dock = DockStyle.Fill };
		/// <summary>
		/// TopLevel false lets the form be a child control of host, docked right beside the
		/// document that fills the rest.
		/// </summary>
		readonly OBDELIXForm pane = new OBDELIXForm { TopLevel = false, Name = "Pane", Dock = DockStyle.Right };
		readonly TextBox paneText = new TextBox { Name = "Edit" };
		readonly TextBox browser = new TextBox { Name = "Internet Explorer_Server" };
		ADXOLHook hook;

		public ExtensionsKeyboardHookTests()
		{
			pane.Controls.Add(paneText);
			host.Controls.Add(document);
			host.Controls.Add(pane);
			host.Controls.Add(browser);
			pane.Show();
			Win.Shown(host);
		}

		public void Dispose()
		{
			hook.Dispose();
			host.Dispose();
		}

		void Hook(OBDELIXHostVersion version, Control focus)
		{
			hook = new ADXOLHook(host.Handle, version);
			focus.Focus();
			Application.DoEvents();
		}

		/// <summary>Presses the keys together, as the host's message loop would read them, and answers
		/// whether the last one reached the host.</summary>
		bool HostGets(params Keys[] keys)
		{
			document.Got.Clear();
			// Posting queues the keys so the message loop reads them like real input, rather than
			// reaching WndProc directly as SendMessage would; lParam 1 is a repeat count of one.
			foreach (Keys k in keys)
				WindowsAPI.PostMessage(document.Handle, WM_KEYDOWN, (IntPtr)(int)k, (IntPtr)1);
			// Key-ups run in reverse, so Control, C releases C before Control.
			for (int i = keys.Length - 1; i >= 0; i--)
				WindowsAPI.PostMessage(document.Handle, WM_KEYUP, (IntPtr)(int)keys[i], (IntPtr)1);
			Application.DoEvents();
			// Only the final key decides the result; modifiers before it are not checked.
			return document.Got.Contains(keys[keys.Length - 1]);
		}

		[Fact]
		public void PaneKeysAreSwallowedButEscapeAndPlainLettersReachTheHost()
		{
			// With v2007 and the pane's text box focused, Delete and the clipboard chords stay in
			// the pane, while Escape, letters and arrows reach the host.
			Hook(OBDELIXHostVersion.v2007, paneText);
			Assert.False(HostGets(Keys.Delete));
			Assert.False(HostGets(Keys.ControlKey, Keys.C));
			Assert.False(HostGets(Keys.ControlKey, Keys.V));
			Assert.False(HostGets(Keys.ControlKey, Keys.X));
			Assert.False(HostGets(Keys.ControlKey, Keys.Insert));
			Assert.False(HostGets(Keys.ShiftKey, Keys.Insert));
			Assert.True(HostGets(Keys.Escape));
			Assert.True(HostGets(Keys.A));
			Assert.True(HostGets(Keys.Left));
		}

		[Fact]
		public void WithoutAFocusedPaneTheHostGetsEveryKey()
		{
			Hook(OBDELIXHostVersion.v2007, document);
			Assert.True(HostGets(Keys.Delete));
			Assert.True(HostGets(Keys.ControlKey, Keys.C));
		}

		[Fact]
		public void HostVersionWidensTheSwallowedKeys()
		{
			Hook(OBDELIXHostVersion.v2003, paneText);
			Assert.False(HostGets(Keys.Space));
			Assert.True(HostGets(Keys.Left));
			// Disposed here because the fixture's Dispose frees only the last hook.
			hook.Dispose();

			Hook(OBDELIXHostVersion.v2010, paneText);
			Assert.False(HostGets(Keys.Space));
			Assert.False(HostGets(Keys.Left));
			Assert.False(HostGets(Keys.Back));
			Assert.True(HostGets(Keys.Escape));
		}

		[Fact]
		public void WebBrowserKeepsItsNavigationAndClipboardKeys()
		{
			Hook(OBDELIXHostVersion.v2007, browser);
			Assert.False(HostGets(Keys.Left));
			Assert.False(HostGets(Keys.ControlKey, Keys.C));
			Assert.True(HostGets(Keys.A));
			Assert.True(HostGets(Keys.F5));
			Assert.False(HostGets(Keys.Tab));
		}

		[Fact]
		public void AuditKeysReportKeysHeldDown()
		{
			Hook(OBDELIXHostVersion.v2007, document);
			// Made after the hook, yet it reflects the Shift press posted after it was made.
			OBDELIXAuditKeys keys = new OBDELIXAuditKeys();
			WindowsAPI.PostMessage(document.Handle, WM_KEYDOWN, (IntPtr)(int)Keys.ShiftKey, (IntPtr)1);
			Application.DoEvents();
			Assert.Equal(AuditKeyState.csPressed, keys[Keys.ShiftKey].State);
			Assert.True(keys[Keys.ShiftKey].EnableAction);
			Assert.Equal(AuditKeyState.csReleased, keys[Keys.ControlKey].State);
			WindowsAPI.PostMessage(document.Handle, WM_KEYUP, (IntPtr)(int)Keys.ShiftKey, (IntPtr)1);
			Application.DoEvents();
			Assert.Equal(AuditKeyState.csReleased, keys[Keys.ShiftKey].State);
		}
	}
}
