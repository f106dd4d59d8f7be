using System.ComponentModel;
using System.Runtime.InteropServices;
using ObroVik.MSO;
using ObroVik.XL;

namespace ObroVik.Tests
{
	/// <summary>An Excel pane class of the add-in, as the plugin's OBDELIXExcelTaskPane2.</summary>
	public class XLTestPane : OBDELIXExcelTaskPane
	{
	}

	/// <summary>An add-in module that lays out its Excel task pane as the plugin does.</summary>
	[ComVisible(true), ProgId("ObroVik.Tests.XLTestAddin"), Guid("7B2A3D4E-5F60-4B7C-9D8E-0F1A2B3C4D5E")]
	public class XLTestAddin : OBDELIXAddinModule
	{
		private readonly IContainer components = new Container();
		internal readonly OBDELIXExcelTaskPanesManager Manager;
		internal readonly OBDELIXExcelTaskPanesCollectionItem Item;

		public XLTestAddin()
		{
			Manager = new OBDELIXExcelTaskPanesManager(components);
			Item = new OBDELIXExcelTaskPanesCollectionItem(components);
			Manager.Items.Add(Item);
			Manager.SetOwner(this);
			Item.AllowedDropPositions = OBDELIXExcelAllowedDropPositions.ExcelMsoDockLeft;
			Item.Position = OBDELIXExcelTaskPanePosition.OfficeMsoCTPDockPositionLeft;
			Item.Splitter = OBDELIXExcelSplitter.None;
			Item.TaskPaneClassName = "ObroVik.Tests.XLTestPane";
			Item.UseOfficeThemeForBackground = true;
			SupportedApps = OBDELIXOfficeHostApp.ohaExcel;
		}

		public override IContainer GetContainer()
		{
			return components;
		}
	}
}
