/*
 * Runs WDTestAddin's Word task-pane item through a simulated Word host. The tests check where the
 * pane is embedded and docked, that later activations reuse one instance, and that a hide done in
 * code lasts until ShowTaskPane. They also check that a new position re-embeds the pane, that a
 * dragged position survives a restart, and that disabling the item or renaming its class disposes
 * its panes. Dispose shuts down whatever host a test left in word. The last test checks the item's
 * region rules without any host.
 */
using System;
using System.Windows.Forms;
using Microsoft.Office.Core;
using Microsoft.Win32;
using ObroVik.WD;
using Xunit;

namespace ObroVik.Tests
{
	public class WDTaskPanesTests : IDisposable
	{
		/// <summary>
		/// xUnit builds the class anew for each test, so every test gets a fresh module.
		/// </summary>
		WDTestAddin addin = new WDTestAddin();
		/// <summary>
		/// Tests that shut Word down themselves set this to null, so Dispose does not shut it a
		/// second time.
		/// </summary>
		OfficeApplication word;

		public void Dispose()
		{
			if (word != null) WDTestAddin.Shutdown(addin, word);
		}

		/// <summary>
		/// The pane must be visible, embedded in a parent named "_WwF", and docked at the given
		/// edge.
		/// </summary>
		static void AssertShownAt(OBDELIXWordTaskPane pane, DockStyle dock)
		{
			Assert.True(pane.Visible);
			Assert.Equal("_WwF", pane.Parent.Name);
			Assert.Equal(dock, pane.Dock);
		}

		[Fact]
		public void ThePaneIsShownDockedLeftInTheActivatedWordWindowAndGoesAtShutdown()
		{
			word = WDTestAddin.Start("word", addin);
			OBDELIXWordTaskPane pane = addin.Item.CurrentTaskPaneInstance;
			Assert.IsType<WDTestPane>(pane);
			AssertShownAt(pane, DockStyle.Left);
			// The pane records the handle of the window it was embedded in, here Word's main
			// window.
			Assert.Equal(word.MainWindow.Handle, pane.CurrentWordWindowHandle);
			Assert.Equal(1, addin.Item.TaskPaneInstances.Count);

			// A second activation shows the same pane, not a new one.
			((Microsoft.Office.Interop.Word.Application)word).Documents.Add();
			// Adding a document activates a window again; the same instance must stay current, and
			// the count stays 1.
			Assert.Same(pane, addin.Item.CurrentTaskPaneInstance);
			Assert.Equal(1, addin.Item.TaskPaneInstances.Count);

			WDTestAddin.Shutdown(addin, word);
			// Cleared so Dispose does not run Shutdown again on a closed host.
			word = null;
			Assert.True(pane.IsDisposed);
		}

		[Fact]
		public void ADevelopersHideHoldsOnActivationUntilShowTaskPane()
		{
			word = WDTestAddin.Start("word", addin);
			OBDELIXWordTaskPane pane = addin.Item.CurrentTaskPaneInstance;
			// Hiding in code takes the pane out of its parent as well as making it invisible.
			pane.Hide();
			Assert.False(pane.Visible);
			Assert.Null(pane.Parent);
			((Microsoft.Office.Interop.Word.Application)word).ActiveDocument.Activate();
			// Activation alone must not bring back a pane that was hidden in code.
			Assert.False(pane.Visible);

			addin.Item.ShowTaskPane();
			AssertShownAt(pane, DockStyle.Left);
		}

		[Fact]
		public void ANewPositionReembedsTheVisiblePane()
		{
			word = WDTestAddin.Start("word", addin);
			OBDELIXWordTaskPane pane = addin.Item.CurrentTaskPaneInstance;
			// Changing Position while the pane is shown docks the same instance at the new edge,
			// with no new pane.
			addin.Item.Position = OBDELIXWordTaskPanePosition.Bottom;
			Assert.Same(pane, addin.Item.CurrentTaskPaneInstance);
			AssertShownAt(pane, DockStyle.Bottom);
		}

		[Fact]
		public void WithDragAndDropTheNewPositionIsSavedAndReadBackAtTheNextStart()
		{
			// true turns IsDragDropAllowed on.
			addin = new WDTestAddin(true);
			word = WDTestAddin.Start("word", addin);
			addin.Item.Position = OBDELIXWordTaskPanePosition.Right;
			// Moving to Right with drag-and-drop on adds Right to the Left set in the constructor.
			Assert.Equal(OBDELIXWordAllowedDropPositions.Left | OBDELIXWordAllowedDropPositions.Right, addin.Item.AllowedDropPositions);
			Array custom = new object[0];
			// Shutdown is done by hand, without the registry key deletion that
			// WDTestAddin.Shutdown ends with, so whatever the module saved is kept for the second
			// start.
			addin.OnBeginShutdown(ref custom);
			addin.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, ref custom);
			word.MainWindow.Close();

			// A new module stands for a new session and must read Right back, then dock the pane
			// there.
			addin = new WDTestAddin(true);
			word = WDTestAddin.Start("word", addin);
			Assert.Equal(OBDELIXWordTaskPanePosition.Right, addin.Item.Position);
			AssertShownAt(addin.Item.CurrentTaskPaneInstance, DockStyle.Right);
		}

		[Fact]
		public void DisablingTheItemOrNamingAnotherClassDeletesItsPanes()
		{
			word = WDTestAddin.Start("word", addin);
			OBDELIXWordTaskPane pane = addin.Item.CurrentTaskPaneInstance;
			// Disabling disposes each instance at once and empties TaskPaneInstances.
			addin.Item.Enabled = false;
			Assert.True(pane.IsDisposed);
			Assert.Equal(0, addin.Item.TaskPaneInstances.Count);
			((Microsoft.Office.Interop.Word.Application)word).ActiveDocument.Activate();
			// While the item is disabled, activation creates no pane.
			Assert.Null(addin.Item.CurrentTaskPaneInstance);

			addin.Item.Enabled = true;
			addin.Item.ShowTaskPane();
			pane = addin.Item.CurrentTaskPaneInstance;
			Assert.NotNull(pane);
			// Naming a class, even the same one by its short name, disposes the existing instance.
			addin.Item.TaskPaneClassName = "WDTestPane";
			Assert.True(pane.IsDisposed);
			// A name without a dot is looked up in the add-in's assembly.
			addin.Item.ShowTaskPane();
			Assert.IsType<WDTestPane>(addin.Item.CurrentTaskPaneInstance);
		}

		[Fact]
		public void ClearingTheItemsAfterACopyDisposesEachOnce()
		{
			word = WDTestAddin.Start("word", addin);
			OBDELIXWordTaskPane pane = addin.Item.CurrentTaskPaneInstance;
			// The copy shares the items: clearing the original empties the copy too and disposes
			// the pane once.
			OBDELIXWordTaskPanesCollection copy = addin.Manager.Items.Copy();
			addin.Manager.Items.Clear();
			Assert.Empty(addin.Manager.Items);
			Assert.Empty(copy);
			Assert.True(pane.IsDisposed);
		}

		[Fact]
		public void TheRegionRulesOfTheItemHold()
		{
			// An item built with no container or host, so only its property rules are tested.
			OBDELIXWordTaskPanesCollectionItem item = new OBDELIXWordTaskPanesCollectionItem();
			// While hiding is not allowed, a Hidden default becomes Minimized, which needs the header.
			item.IsHiddenStateAllowed = false;
			item.DefaultRegionState = OBDELIXRegionState.Hidden;
			Assert.Equal(OBDELIXRegionState.Minimized, item.DefaultRegionState);
			Assert.True(item.AlwaysShowHeader);
			// Hidden is only kept while hiding is allowed; turning the flag off again turns a
			// stored Hidden into Minimized.
			item.IsHiddenStateAllowed = true;
			item.DefaultRegionState = OBDELIXRegionState.Hidden;
			item.IsHiddenStateAllowed = false;
			Assert.Equal(OBDELIXRegionState.Minimized, item.DefaultRegionState);

			// Drag-and-drop keeps the header on.
			item = new OBDELIXWordTaskPanesCollectionItem();
			item.IsDragDropAllowed = true;
			// While drag-and-drop is allowed, setting AlwaysShowHeader to false has no effect.
			item.AlwaysShowHeader = false;
			Assert.True(item.AlwaysShowHeader);
		}
	}
}
