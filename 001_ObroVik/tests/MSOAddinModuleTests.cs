/*
 * Checks, against the OfficeHost program, that registering the test add-in writes and removes its
 * per-application add-in keys, and that a started host loads the module and wires its ribbon,
 * command bar and application events. The constructor registers the assembly and Dispose
 * unregisters it, so each test starts with the keys in place. The load test starts a host and
 * reaches the module it created through CurrentInstance. It then drives the controls both ways,
 * shuts the host down and checks the order of what the module logged.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Office.Core;
using Microsoft.Win32;
using ObroVik.MSO;
using Xunit;

namespace ObroVik.Tests
{
	public class MSOAddinModuleTests : IDisposable
	{
		/// <summary>
		/// Matches the ProgId attribute on MSOTestAddin; the registry key names below are built
		/// from it.
		/// </summary>
		const string ProgId = "ObroVik.Tests.MSOTestAddin";
		static readonly string[] Apps = { "Word", "Excel", "PowerPoint" };
		readonly string assembly = typeof(MSOTestAddin).Assembly.Location;

		public MSOAddinModuleTests()
		{
			OfficeHost.Program.RegisterAssembly(assembly);
		}

		public void Dispose()
		{
			OfficeHost.Program.UnregisterAssembly(assembly);
		}

		/// <summary>
		/// Opens one application's add-in key under HKCU; OpenSubKey gives null when the key is
		/// absent, which the removal checks rely on.
		/// </summary>
		static RegistryKey AddinKey(string app)
		{
			return Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Office\" + app + @"\Addins\" + ProgId);
		}

		[Fact]
		public void RegistrationWritesAndRemovesTheAddinKeyOfEachApplication()
		{
			// Registration in the constructor must have written, for each of the three
			// applications, a FriendlyName equal to the module's AddinName and a LoadBehavior of
			// 3.
			foreach (string app in Apps) {
				using (RegistryKey key = AddinKey(app)) {
					Assert.Equal("MSO Test", key.GetValue("FriendlyName"));
					// Convert.ToInt32 accepts the value whether it was stored as a number or as a
					// string.
					Assert.Equal(3, Convert.ToInt32(key.GetValue("LoadBehavior")));
				}
			}
			// Dispose unregisters again after this, so the test only passes if a second
			// unregistration on absent keys does not throw.
			OfficeHost.Program.UnregisterAssembly(assembly);
			Assert.All(Apps, app => Assert.Null(AddinKey(app)));
			Assert.Null(Registry.ClassesRoot.OpenSubKey(ProgId));
		}

		[Theory]
		[InlineData("word", "Document1")]
		[InlineData("excel", "Book1")]
		[InlineData("powerpoint", "Presentation1")]
		public void TheHostLoadsTheModuleWhichJoinsRibbonCommandBarAndEvents(string app, string document)
		{
			// The host creates the module itself; CurrentInstance is the only way the test reaches
			// that instance.
			OfficeApplication host = OfficeHost.Program.Start(app, null);
			MSOTestAddin addin = (MSOTestAddin)OBDELIXAddinModule.CurrentInstance;
			try {
				Assert.Same(host, addin.HostApplication);
				// The first two entries must be initialize, then startup complete, in that order.
				Assert.Equal(new[] { "AddinInitialize " + addin.HostType, "AddinStartupComplete" }, addin.Log.Take(2));
				Assert.Contains("WindowActivate " + document, addin.Log);
				// Only the Word events component has a Startup handler, so "Startup" is logged in
				// the "word" case alone.
				Assert.Equal(app == "word", addin.Log.Contains("Startup"));
				// Exactly one activation is logged, for the document named in the InlineData row,
				// e.g. "WindowActivate Book1" for Excel.
				Assert.Equal(1, addin.Log.Count(l => l.StartsWith("WindowActivate")));

				// The ribbon: tab, group and buttons as the module describes them.
				Assert.Equal("Test", host.RibbonTabs.TabPages["msoTestTab"].Text);
				// Find with true searches nested controls; Single fails if the id is missing or
				// appears twice.
				Control group = host.RibbonTabs.Controls.Find("msoTestGroup", true).Single();
				Button open = (Button)group.Controls.Find("msoTestOpen", true).Single();
				Button save = (Button)group.Controls.Find("msoTestSave", true).Single();
				Assert.Equal("Documents", group.Text);
				Assert.Equal("Open", open.Text);
				Assert.NotNull(open.Image);
				Assert.False(save.Enabled);
				open.PerformClick();
				Assert.Contains("OnClick msoTestOpen", addin.Log);
				// Changes made on the module's button objects must show on the host's controls at
				// once, with no refresh call.
				addin.Save.Enabled = true;
				addin.Save.Caption = "Save now";
				addin.Open.Visible = false;
				Assert.True(save.Enabled);
				Assert.Equal("Save now", save.Text);
				Assert.False(open.Visible);

				// The command bar.
				CommandBarButton barOpen = (CommandBarButton)host.CommandBars["MSOTestBar"].Controls[1];
				Assert.Equal("Open", barOpen.Caption);
				barOpen.Execute();
				Assert.Contains("Click Open", addin.Log);
				addin.BarOpen.Enabled = false;
				Assert.False(barOpen.Enabled);
			}
			finally {
				// Shutdown sits in finally so that a failed assertion does not leave the host
				// running.
				OfficeHost.Program.Shutdown(host);
			}
			// end starts at AddinBeginShutdown, so end[1] is the very next entry logged after it.
			string[] end = addin.Log.SkipWhile(l => !l.StartsWith("AddinBeginShutdown")).ToArray();
			// For Word, Quit must come before AddinBeginShutdown; the other applications log no
			// Quit at all.
			Assert.Equal(app == "word", addin.Log.IndexOf("Quit") >= 0 && addin.Log.IndexOf("Quit") < addin.Log.IndexOf("AddinBeginShutdown"));
			Assert.Equal("AddinFinalize", end[1]);
			// Nine components go into MSOTestAddin's container (tab, group, two ribbon buttons,
			// bar, bar button, three event objects), and each logs "Disposed" when it is disposed.
			Assert.Equal(9, end.Count(l => l.StartsWith("Disposed")));
			Assert.Null(host.CommandBars["MSOTestBar"]);
			// CurrentInstance must be cleared at shutdown, so a later host's test never reads this
			// module.
			Assert.Null(OBDELIXAddinModule.CurrentInstance);
		}
	}
}
