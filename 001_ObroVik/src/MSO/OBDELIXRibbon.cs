/*
 * Ribbon tabs, groups and buttons that the add-in module turns into the host's customUI XML and
 * answers ribbon callbacks for. Each control writes its own element in WriteXml and recurses into
 * its Controls, keeping only children whose Ribbons flags include the host's ribbon. Buttons name
 * the module's OBDELIXRibbon_ callbacks, so the host asks the module for a label, enabled or
 * visible state by control Id, and the module finds the component with that Id. Setting Caption,
 * Enabled or Visible calls InvalidateControl once the module holds the host's IRibbonUI, so the
 * host asks again.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using Microsoft.Office.Core;

namespace ObroVik.MSO
{
	/// <summary>The ribbon control a click came from.</summary>
	public interface IRibbonControl
	{
		string Id { get; }
		object Context { get; }
		string Tag { get; }
	}

	internal class OBDELIXRibbonControl : IRibbonControl
	{
		/// <summary>
		/// Nothing is stored; every property reads the host's control at the time of the call.
		/// </summary>
		private readonly Microsoft.Office.Core.IRibbonControl control;

		internal OBDELIXRibbonControl(Microsoft.Office.Core.IRibbonControl control)
		{
			this.control = control;
		}

		public string Id { get { return control.Id; } }
		public object Context { get { return control.Context; } }
		public string Tag { get { return control.Tag; } }
	}

	/// <summary>
	/// The module passes pressed as false for every button click.
	/// </summary>
	public delegate void OBDELIXRibbonOnAction_EventHandler(object sender, IRibbonControl control, bool pressed);

	/// <summary>The child controls of a ribbon tab or group, in the order added.</summary>
	public class OBDELIXRibbonControlCollection : Collection<OBDELIXRibbonControlBase>
	{
	}

	/// <summary>
	/// A ribbon control of the add-in module. The host's ribbon is built from the customUI XML that the module
	/// writes from its tabs, their groups and their buttons.
	/// </summary>
	[ToolboxItem(false)]
	public abstract class OBDELIXRibbonControlBase : Component, IOBDELIXHostComponent
	{
		private string caption = "";
		/// <summary>
		/// Set by Connect and cleared by Disconnect; Invalidate needs it to reach the host's
		/// IRibbonUI.
		/// </summary>
		internal OBDELIXAddinModule Module;

		protected OBDELIXRibbonControlBase()
		{
			Controls = new OBDELIXRibbonControlCollection();
		}

		protected OBDELIXRibbonControlBase(IContainer container) : this()
		{
			if (container != null) container.Add(this);
		}

		/// <summary>
		/// Written as the XML id and used as the key the module's callbacks search by; the first
		/// component in the container with a given Id answers for it.
		/// </summary>
		public string Id { get; set; }
		/// <summary>
		/// Flags; a control is written only when they share a bit with the host ribbon. For
		/// example, WordDocument | ExcelWorkbook (0x480000) shows in Word and Excel but not in
		/// PowerPoint (0x100000).
		/// </summary>
		public OBDELIXRibbons Ribbons { get; set; }
		public string ScreenTip { get; set; }
		public Color ImageTransparentColor { get; set; }
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public OBDELIXRibbonControlCollection Controls { get; private set; }

		public string Caption {
			get { return caption; }
			set { caption = value; Invalidate(); }
		}

		/// <summary>Makes the host ask the control's state again, once the host has given its IRibbonUI.</summary>
		protected void Invalidate()
		{
			// Does nothing before the host's onLoad callback has given the IRibbonUI, or while Id
			// is empty.
			if (Module != null && Module.RibbonUI != null && !string.IsNullOrEmpty(Id)) Module.RibbonUI.InvalidateControl(Id);
		}

		void IOBDELIXHostComponent.Connect(OBDELIXAddinModule module)
		{
			Module = module;
		}

		void IOBDELIXHostComponent.Disconnect()
		{
			Module = null;
		}

		internal abstract void WriteXml(XmlWriter w, string ns, OBDELIXRibbons ribbon);

		protected void WriteCommon(XmlWriter w)
		{
			w.WriteAttributeString("id", Id);
			if (!string.IsNullOrEmpty(ScreenTip)) w.WriteAttributeString("screentip", ScreenTip);
		}

		protected void WriteChildren(XmlWriter w, string ns, OBDELIXRibbons ribbon)
		{
			foreach (OBDELIXRibbonControlBase c in Controls) {
				// A child needs the host's bit in its own Ribbons; its parent having that bit is
				// not enough.
				if ((c.Ribbons & ribbon) != 0) c.WriteXml(w, ns, ribbon);
			}
		}
	}

	public class OBDELIXRibbonTab : OBDELIXRibbonControlBase
	{
		public OBDELIXRibbonTab() { }
		public OBDELIXRibbonTab(IContainer container) : base(container) { }

		internal override void WriteXml(XmlWriter w, string ns, OBDELIXRibbons ribbon)
		{
			w.WriteStartElement("tab", ns);
			WriteCommon(w);
			// Tabs and groups write their label as a fixed attribute, so Caption is read once,
			// when the XML is built; only buttons ask for their label through getLabel.
			w.WriteAttributeString("label", Caption);
			WriteChildren(w, ns, ribbon);
			w.WriteEndElement();
		}
	}

	public class OBDELIXRibbonGroup : OBDELIXRibbonControlBase
	{
		public OBDELIXRibbonGroup() { }
		public OBDELIXRibbonGroup(IContainer container) : base(container) { }

		internal override void WriteXml(XmlWriter w, string ns, OBDELIXRibbons ribbon)
		{
			w.WriteStartElement("group", ns);
			WriteCommon(w);
			w.WriteAttributeString("label", Caption);
			WriteChildren(w, ns, ribbon);
			w.WriteEndElement();
		}
	}

	/// <summary>A ribbon button: OnClick is raised from the host's onAction; Enabled, Visible and Caption are read back by the host.</summary>
	public class OBDELIXRibbonButton : OBDELIXRibbonControlBase
	{
		private bool enabled = true;
		private bool visible = true;

		public OBDELIXRibbonButton() { }
		public OBDELIXRibbonButton(IContainer container) : base(container) { }

		public bool Enabled {
			get { return enabled; }
			set { enabled = value; Invalidate(); }
		}
		public bool Visible {
			get { return visible; }
			set { visible = value; Invalidate(); }
		}
		/// <summary>
		/// -1 means no image is taken from ImageList.
		/// </summary>
		public int Image { get; set; } = -1;
		public ImageList ImageList { get; set; }
		public string ImageMso { get; set; }
		public OBDELIXRibbonXControlSize Size { get; set; }

		public event OBDELIXRibbonOnAction_EventHandler OnClick;

		internal void DoClick(Microsoft.Office.Core.IRibbonControl control, bool pressed)
		{
			OBDELIXRibbonOnAction_EventHandler h = OnClick;
			// The host's control is wrapped so handlers get the module's IRibbonControl instead of
			// Office's.
			if (h != null) h(this, new OBDELIXRibbonControl(control), pressed);
		}

		internal override void WriteXml(XmlWriter w, string ns, OBDELIXRibbons ribbon)
		{
			w.WriteStartElement("button", ns);
			WriteCommon(w);
			// These names must match public methods of the add-in module, because the host calls
			// them by name.
			w.WriteAttributeString("getLabel", "OBDELIXRibbon_GetLabel");
			w.WriteAttributeString("getEnabled", "OBDELIXRibbon_GetEnabled");
			w.WriteAttributeString("getVisible", "OBDELIXRibbon_GetVisible");
			w.WriteAttributeString("onAction", "OBDELIXRibbon_OnAction");
			if (Size == OBDELIXRibbonXControlSize.Large) w.WriteAttributeString("size", "large");
			// imageMso takes priority over ImageList. With an ImageList and Image 2 on a button
			// with Id btnSave, the attribute is image="btnSave_2".
			if (!string.IsNullOrEmpty(ImageMso)) w.WriteAttributeString("imageMso", ImageMso);
			else if (ImageList != null && Image >= 0) w.WriteAttributeString("image", Id + "_" + Image);
			w.WriteEndElement();
		}
	}
}
