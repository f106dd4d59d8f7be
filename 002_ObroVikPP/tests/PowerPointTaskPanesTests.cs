using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;
using ObroVik.Extensions;
using ObroVik.PP;
using Xunit;
using PowerPoint = Microsoft.Office.Interop.PowerPoint;

namespace ObroVikPP.Tests
{
	/// <summary>
	/// The pane manager of a test add-in that the host loads, in the PowerPoint stand-in.
	/// </summary>
	public class PowerPointTaskPanesTests : IDisposable
	{
		readonly string assembly = typeof(PPTestAddin).Assembly.Location;
		PowerPoint.Application host;

		public PowerPointTaskPanesTests()
		{
			OfficeHost.Program.RegisterAssembly(assembly);
		}

		public void Dispose()
		{
			if (host != null)
				OfficeHost.Program.Shutdown(host);
			PPTestAddin.Setup = null;
			TestPane.Created = null;
			OfficeHost.Program.UnregisterAssembly(assembly);
			using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Office\PowerPoint\AddIns\ADXPPForm", true))
				if (key != null) key.DeleteValue("LeftSize", false);
		}

		PPTestAddin Start()
		{
			host = (PowerPoint.Application)OfficeHost.Program.Start("powerpoint", null);
			return PPTestAddin.Instance;
		}

		void Shutdown()
		{
			OfficeHost.Program.Shutdown(host);
			host = null;
		}

		static TestPane Pane(PPTestAddin addin)
		{
			return (TestPane)addin.Item.TaskPaneInstance;
		}

		[Fact]
		public void ThePaneIsDockedInThePowerPointWindowOnActivationAndRemovedAtShutdown()
		{
			PPTestAddin addin = Start();
			TestPane pane = Pane(addin);
			Assert.NotNull(pane);
			Assert.True(pane.Visible);
			Assert.False(pane.TopLevel);
			Assert.Equal(FormBorderStyle.None, pane.FormBorderStyle);
			Assert.Equal(DockStyle.Left, pane.Dock);
			Assert.Same(host.MainWindow, pane.Parent.FindForm());
			Assert.Equal("MDIClient", pane.Parent.Name);
			Assert.Equal(pane.Parent.Controls.Cast<Control>().First(c => c.Dock == DockStyle.Fill).Bottom, pane.Bottom);

			// Each later activation finds the pane shown and leaves it.
			host.ActivePresentation.Activate();
			Assert.Same(pane, Pane(addin));
			Assert.Equal(1, pane.Shown);

			Shutdown();
			Assert.Equal(1, pane.Hidden);
			Assert.True(pane.IsDisposed);
			Assert.Empty(addin.Errors);
		}

		[Fact]
		public void TheActivePowerPointWindowGivesItsPane()
		{
			PPTestAddin addin = Start();
			host.MainWindow.Activate();
			Assert.Same(Pane(addin), addin.Item.GetCurrentTaskPaneInstance(EmbeddedFormStates.Visible));
		}

		[Fact]
		public void ThePaneIsHiddenWhenItsAppWindowIsDestroyed()
		{
			TestPane pane = Pane(Start());
			Control appWindow = pane.Parent;
			// WM_PARENTNOTIFY: WM_DESTROY in the low word of wParam, the child id in the high word, the child handle in lParam.
			pane.DoAppWindowProcessWM_PARENTNOTIFY(appWindow.Parent.Handle, 0x210, new IntPtr(2 | (1 << 16)), appWindow.Handle);
			Assert.False(pane.Visible);
			Assert.Equal(1, pane.Hidden);
		}

		[Fact]
		public void ABeforeShowHandlerCanKeepThePaneHidden()
		{
			TestPane.Created = p => p.OBDELIXBeforeTaskPaneShow += (s, e) => p.Hide();
			TestPane pane = Pane(Start());
			Assert.False(pane.Visible);
			Assert.Null(pane.Parent);
			Assert.Equal(0, pane.Shown + pane.Hidden);
		}

		[Fact]
		public void CreatingASecondInstanceIsRefusedAndACancelledCreationMakesNone()
		{
			PPTestAddin addin = Start();
			Assert.Null(addin.Item.CreateTaskPaneInstance());
			Assert.Equal("An instance of OBDELIXPowerPointTaskPane already exists.", addin.Errors.Single());
			Assert.Equal(1, addin.Item.TaskPaneInstances.Count);
			Shutdown();

			PPTestAddin.Setup = a => a.Manager.OBDELIXBeforeTaskPaneInstanceCreate += (s, e) => e.Cancel = true;
			addin = Start();
			Assert.Null(Pane(addin));
			Assert.Equal(0, addin.Item.TaskPaneInstances.Count);
		}

		[Fact]
		public void TheCloseButtonHidesThePaneOrDisablesTheItem()
		{
			PPTestAddin.Setup = a => a.Item.CloseButton = true;
			PPTestAddin addin = Start();
			TestPane pane = Pane(addin);
			pane.Controls.OfType<Button>().Single().PerformClick();
			Assert.False(pane.Visible);
			Assert.Null(pane.Parent);
			Assert.Equal(1, pane.Hidden);
			// A pane the user closed is not shown again on activation.
			host.ActivePresentation.Activate();
			Assert.False(pane.Visible);

			pane.OBDELIXCloseButtonClick += (s, e) => { e.CloseForm = false; e.DisableItem = true; };
			pane.Show();
			Assert.True(pane.Visible);
			pane.Controls.OfType<Button>().Single().PerformClick();
			Assert.False(addin.Item.Enabled);
			Assert.Equal(0, addin.Item.TaskPaneInstances.Count);
			Assert.True(pane.IsDisposed);
		}

		[Fact]
		public void AHandlersErrorReachesOBDELIXErrorAndHandledStopsTheDefaultHandling()
		{
			TraceLines trace = new TraceLines();
			Trace.Listeners.Add(trace);
			try
			{
				bool handled = true;
				PPTestAddin.Setup = a => a.Manager.OBDELIXError += (s, e) => e.Handled = handled;
				TestPane.Created = p => p.OBDELIXAfterTaskPaneHide += (s, e) => { throw new InvalidOperationException("hide failed"); };
				TestPane pane = Pane(Start());
				pane.Hide();
				Assert.Equal("hide failed", PPTestAddin.Instance.Errors.Single());
				Assert.DoesNotContain(trace.Lines, l => l.Contains("Exception: ") && l.Contains("hide failed"));

				handled = false;
				pane.Show();
				pane.Hide();
				Assert.Equal(2, PPTestAddin.Instance.Errors.Count);
				Assert.Contains(trace.Lines, l => l.Contains("Exception: ") && l.Contains("hide failed"));
			}
			finally
			{
				Trace.Listeners.Remove(trace);
			}
		}

		[Fact]
		public void AnErrorHandlerThatThrowsIsCalledOnce()
		{
			PPTestAddin.Setup = a => a.Manager.OBDELIXError += (s, e) => { throw new InvalidOperationException("handler failed"); };
			PPTestAddin addin = Start();
			Assert.Null(addin.Item.CreateTaskPaneInstance());
			Assert.Equal("An instance of OBDELIXPowerPointTaskPane already exists.", addin.Errors.Single());
		}

		[Fact]
		public void ASplitterMoveHandlerCanCancelTheMove()
		{
			bool cancel = true;
			TestPane.Created = p => p.OBDELIXSplitterMove += (s, e) => e.Cancel = cancel;
			PPTestAddin addin = Start();
			TestPane pane = Pane(addin);
			Splitter splitter = pane.Parent.Controls.OfType<Splitter>().Single();
			int width = pane.Width;
			splitter.SplitPosition = width + 40;
			Assert.Equal(width, pane.Width);

			cancel = false;
			splitter.SplitPosition = width + 60;
			Assert.Equal(width + 60, pane.Width);
			Assert.Equal(width + 60, addin.Manager.GetPositionSize(OBDELIXPowerPointTaskPanePosition.Left));
		}

		[Fact]
		public void ANewPositionIsStoredWhenDragAndDropIsAllowedAndReadBackAtTheNextStart()
		{
			PPTestAddin.Setup = a => a.Item.IsDragDropAllowed = true;
			PPTestAddin addin = Start();
			addin.Item.Position = OBDELIXPowerPointTaskPanePosition.Right;
			Assert.Equal(DockStyle.Right, Pane(addin).Dock);
			Shutdown();

			addin = Start();
			Assert.Equal(OBDELIXPowerPointTaskPanePosition.Right, addin.Item.Position);
			Assert.Equal(DockStyle.Right, Pane(addin).Dock);
			Assert.Equal(OBDELIXPowerPointAllowedDropPositions.Left | OBDELIXPowerPointAllowedDropPositions.Right, addin.Item.AllowedDropPositions);
		}

		[Fact]
		public void ClearingTheItemsAfterACopyDisposesEachOnce()
		{
			PPTestAddin addin = Start();
			OBDELIXPowerPointTaskPanesCollection copy = addin.Manager.Items.Copy();
			TestPane pane = Pane(addin);
			addin.Manager.Items.Clear();
			Assert.Empty(addin.Manager.Items);
			Assert.Empty(copy);
			Assert.True(pane.IsDisposed);
		}

		[Fact]
		public void AnItemInADesignerTakesTheThemeSetting()
		{
			OBDELIXPowerPointTaskPanesCollectionItem item = new OBDELIXPowerPointTaskPanesCollectionItem(new DesignerContainer());
			item.UseOfficeThemeForBackground = true;
			Assert.True(item.UseOfficeThemeForBackground);
		}

		/// <summary>A container that sites its components in design mode, as a designer does.</summary>
		class DesignerContainer : Container
		{
			protected override ISite CreateSite(IComponent component, string name)
			{
				return new DesignerSite { Component = component, Container = this };
			}
		}

		class DesignerSite : ISite
		{
			public IComponent Component { get; set; }
			public IContainer Container { get; set; }
			public bool DesignMode { get { return true; } }
			public string Name { get; set; }
			public object GetService(Type serviceType) { return null; }
		}

		class TraceLines : TraceListener
		{
			internal readonly System.Collections.Generic.List<string> Lines = new System.Collections.Generic.List<string>();
			public override void Write(string message) { Lines.Add(message); }
			public override void WriteLine(string message) { Lines.Add(message); }
		}
	}
}
