/*
 * Tests how the message hook of ADXOLHook hands host messages to watch objects. Each Watch, added
 * through MessageHook.AddWatchObjects, records the messages and redraw notices it gets for its
 * window, or for all windows when its handle is zero. Each test makes a v2010 hook on a host form
 * with a grid and a pane child, and it is disposed afterward unless the test already did so.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ObroVik.Extensions;
using ObroVik.OL;
using Xunit;

namespace ObroVik.Tests.Extensions
{
	/// <summary>A watch object that records what the Outlook message hook hands it.</summary>
	class Watch : IProcessHookEvent, IDisposable
	{
		readonly IntPtr handle;
		public readonly List<string> Seen = new List<string>();
		public bool Stop, Disposed;

		public Watch(IntPtr handle) { this.handle = handle; }
		public IntPtr WindowHandle { get { return handle; } }
		public bool StopWatch { get { return Stop; } }
		/// <summary>
		/// Messages are stored as their numbers in text; redraw notices are stored as start and
		/// end.
		/// </summary>
		public void ProcessHookEvent(IntPtr hWnd, int message, IntPtr wParam, IntPtr lParam) { Seen.Add(message.ToString()); }
		public void START_WM_SETREDRAW(IntPtr hWnd) { Seen.Add("start"); }
		public void END_WM_SETREDRAW(IntPtr hWnd) { Seen.Add("end"); }
		public void Dispose() { Disposed = true; }
	}

	public class ExtensionsOutlookHookTests : IDisposable
	{
		const int WM_SETREDRAW = 11, WM_SHOWWINDOW = 24, WM_EXITSIZEMOVE = 562, WM_USER = 0x400;
		readonly Form host = new Form { Name = "rctrl_renwnd32" };
		readonly Control grid, pane;
		ADXOLHook hook;

		public ExtensionsOutlookHookTests()
		{
			grid = Win.Child(host, "SUPERGRID");
			pane = Win.Child(host, "NetUIHWND");
			Win.Shown(host);
			hook = new ADXOLHook(host.Handle, OBDELIXHostVersion.v2010);
		}

		public void Dispose()
		{
			if (hook != null)
				hook.Dispose();
			host.Dispose();
		}

		Watch Watching(Control c)
		{
			Watch w = new Watch(c == null ? IntPtr.Zero : c.Handle);
			hook.MessageHook.AddWatchObjects(w);
			return w;
		}

		[Fact]
		public void WatchObjectsGetLifecycleMessagesOfTheirWindow()
		{
			Watch onGrid = Watching(grid), onPane = Watching(pane), onAll = Watching(null);
			Win.Send(grid, WM_SHOWWINDOW, 1);
			Win.Send(pane, WM_EXITSIZEMOVE);
			Win.Send(grid, WM_USER);
			Assert.Equal(new[] { "24" }, onGrid.Seen);
			Assert.Equal(new[] { "562" }, onPane.Seen);
			// WM_USER reaches no watch, and the zero-handle watch sees both windows' messages.
			Assert.Equal(new[] { "24", "562" }, onAll.Seen);

			hook.Dispose();
			// Cleared so the fixture does not dispose the hook twice; disposing it disposed every
			// watch.
			hook = null;
			Assert.True(onGrid.Disposed && onPane.Disposed && onAll.Disposed);
		}

		[Fact]
		public void RedrawOffReachesEveryWatchOnlyAsStart()
		{
			Watch onGrid = Watching(grid), onPane = Watching(pane);
			Win.Send(grid, WM_SETREDRAW, 0);
			Win.Send(grid, WM_SETREDRAW, 1);
			// Both watches get start and end, but only the grid's watch gets message 11, once,
			// after end.
			Assert.Equal(new[] { "start", "end", "11" }, onGrid.Seen);
			Assert.Equal(new[] { "start", "end" }, onPane.Seen);
		}

		[Fact]
		public void StopWatchRemovesAndDisposesWithoutSkippingTheNext()
		{
			Watch stopping = Watching(grid), next = Watching(grid);
			// After its first message the stopping watch is disposed and dropped, and the watch
			// behind it still gets both.
			stopping.Stop = true;
			Win.Send(grid, WM_SHOWWINDOW, 1);
			Win.Send(grid, WM_SHOWWINDOW, 0);
			Assert.True(stopping.Disposed);
			Assert.Equal(new[] { "24" }, stopping.Seen);
			Assert.Equal(new[] { "24", "24" }, next.Seen);
		}

		[Fact]
		public void ImeCompositionFollowsStartAndEnd()
		{
			// The two messages sent here switch IsIMEComposition on and then off.
			Win.Send(pane, 269);
			Assert.True(hook.IsIMEComposition);
			Win.Send(pane, 270);
			Assert.False(hook.IsIMEComposition);
		}
	}
}
