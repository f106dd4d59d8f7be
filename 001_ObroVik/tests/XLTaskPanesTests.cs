/*
 * Starts Excel with XLTestAddin in the constructor for each test, using WDTestAddin's Start and
 * Shutdown. The tests check that the Excel pane is embedded under XLDESK, docked left and themed,
 * and that one instance serves every workbook. They also check that a hidden pane stays hidden
 * until shown, and that disabling the item disposes the pane.
 */
using System;
using System.Windows.Forms;
using Microsoft.Office.Core;
using ObroVik.XL;
using Xunit;

namespace ObroVik.Tests
{
	public class XLTaskPanesTests : IDisposable
	{
		readonly XLTestAddin addin = new XLTestAddin();
		OfficeApplication excel;

		public XLTaskPanesTests()
		{
			// Each test begins with Excel running and the pane already shown.
			excel = WDTestAddin.Start("excel", addin);
		}

		public void Dispose()
		{
			// excel is null when the test already shut the host down itself.
			if (excel != null) WDTestAddin.Shutdown(addin, excel);
		}

		static void AssertShownLeft(OBDELIXExcelTaskPane pane)
		{
			Assert.True(pane.Visible);
			Assert.Equal("XLDESK", pane.Parent.Name);
			Assert.Equal(DockStyle.Left, pane.Dock);
		}

		[Fact]
		public void ThePaneIsShownDockedLeftInTheActivatedExcelWindowAndGoesAtShutdown()
		{
			OBDELIXExcelTaskPane pane = addin.Item.TaskPaneInstance;
			Assert.IsType<XLTestPane>(pane);
			AssertShownLeft(pane);
			// With UseOfficeThemeForBackground set in XLTestAddin, the back colour must be exactly
			// this RGB value.
			Assert.Equal(System.Drawing.Color.FromArgb(213, 228, 242), pane.BackColor);

			((Microsoft.Office.Interop.Excel.Application)excel).Workbooks.Add();
			Assert.Same(pane, addin.Item.TaskPaneInstance);

			WDTestAddin.Shutdown(addin, excel);
			excel = null;
			Assert.True(pane.IsDisposed);
		}

		[Fact]
		public void AHiddenPaneStaysHiddenOnActivationUntilShown()
		{
			OBDELIXExcelTaskPane pane = addin.Item.TaskPaneInstance;
			pane.Hide();
			Assert.False(pane.Visible);
			Assert.Null(pane.Parent);
			((Microsoft.Office.Interop.Excel.Application)excel).ActiveWorkbook.Activate();
			Assert.False(pane.Visible);

			// Here the pane's own Show puts the same instance back and docks it left again.
			pane.Show();
			Assert.Same(pane, addin.Item.TaskPaneInstance);
			AssertShownLeft(pane);
		}

		[Fact]
		public void DisablingTheItemDeletesItsPane()
		{
			OBDELIXExcelTaskPane pane = addin.Item.TaskPaneInstance;
			addin.Item.Enabled = false;
			Assert.True(pane.IsDisposed);
			((Microsoft.Office.Interop.Excel.Application)excel).ActiveWorkbook.Activate();
			// While the item is disabled, activation creates no new pane.
			Assert.Null(addin.Item.TaskPaneInstance);
		}
	}
}
