// Stand-in for Office's ribbon: built from an add-in's customUI XML (tabs, groups, buttons) as a tab control
// of the application window; callbacks named in the XML are invoked by name on the add-in object, as Office
// does through IDispatch, and IRibbonUI.Invalidate/InvalidateControl make it ask the get* callbacks again.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;

namespace Microsoft.Office.Core
{
	class RibbonControl : IRibbonControl
	{
		public string Id { get; set; }
		public object Context { get; set; }
		public string Tag { get; set; }
	}

	/// <summary>The ribbon of one add-in: its controls and the IRibbonUI handed to its onLoad.</summary>
	class AddInRibbon : IRibbonUI
	{
		readonly object addIn;
		readonly OfficeApplication app;
		readonly List<KeyValuePair<XmlElement, Control>> controls = new List<KeyValuePair<XmlElement, Control>>();

		internal AddInRibbon(OfficeApplication app, object addIn, string customUI)
		{
			this.app = app;
			this.addIn = addIn;
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(customUI);
			XmlElement root = doc.DocumentElement;
			// Tabs are found at any depth of the XML, and a tab naming a built-in idMso gets a new
			// empty page here rather than Office's built-in tab.
			foreach (XmlElement tab in Elements(root, "tab")) {
				TabPage page = FindTab(Attr(tab, "id") ?? Attr(tab, "idMso"));
				if (page == null) {
					page = new TabPage { Name = Attr(tab, "id") ?? Attr(tab, "idMso") };
					FlowLayoutPanel flow = new FlowLayoutPanel { Dock = DockStyle.Fill, WrapContents = false };
					page.Controls.Add(flow);
					app.RibbonTabs.TabPages.Add(page);
				}
				Track(tab, page);
				foreach (XmlElement group in Elements(tab, "group")) {
					GroupBox box = new GroupBox { Name = Attr(group, "id"), AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink };
					FlowLayoutPanel buttons = new FlowLayoutPanel { Location = box.DisplayRectangle.Location, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false };
					box.Controls.Add(buttons);
					page.Controls[0].Controls.Add(box);
					Track(group, box);
					// Only button elements are built; toggle buttons, menus, galleries, boxes and
					// the other customUI controls Office shows are skipped.
					foreach (XmlElement b in Elements(group, "button")) {
						Button button = new Button { Name = Attr(b, "id"), AutoSize = true, TextImageRelation = TextImageRelation.ImageAboveText };
						// Office shows the given picture or asks getImage for it, but this stub
						// never calls getImage and draws a plain square, 32 pixels for size large,
						// else 16.
						if (Attr(b, "image") != null || Attr(b, "imageMso") != null || Attr(b, "getImage") != null) {
							int size = Attr(b, "size") == "large" ? 32 : 16;
							button.Image = Placeholder(size);
						}
						// Only the fixed screentip is read, and getScreentip, supertip and keytip,
						// which Office uses, are ignored.
						string tip = Attr(b, "screentip");
						if (tip != null) new ToolTip().SetToolTip(button, tip);
						XmlElement element = b;
						button.Click += (s, e) => Callback(Attr(element, "onAction"), Context(element));
						buttons.Controls.Add(button);
						Track(b, button);
					}
				}
			}
			Callback(Attr(root, "onLoad"), this);
		}

		static IEnumerable<XmlElement> Elements(XmlElement parent, string localName)
		{
			foreach (XmlNode n in parent.GetElementsByTagName(localName, parent.NamespaceURI)) yield return (XmlElement)n;
		}

		static string Attr(XmlElement e, string name)
		{
			return e.HasAttribute(name) ? e.GetAttribute(name) : null;
		}

		static Image Placeholder(int size)
		{
			Bitmap bmp = new Bitmap(size, size);
			using (Graphics g = Graphics.FromImage(bmp)) {
				g.Clear(Color.LightSteelBlue);
				g.DrawRectangle(Pens.SteelBlue, 0, 0, size - 1, size - 1);
			}
			return bmp;
		}

		TabPage FindTab(string id)
		{
			foreach (TabPage p in app.RibbonTabs.TabPages) if (p.Name == id) return p;
			return null;
		}

		RibbonControl Context(XmlElement e)
		{
			return new RibbonControl { Id = Attr(e, "id"), Tag = Attr(e, "tag"), Context = app.ActiveWindowObject };
		}

		void Track(XmlElement e, Control c)
		{
			controls.Add(new KeyValuePair<XmlElement, Control>(e, c));
			Refresh(e, c);
		}

		/// <summary>Sets label, enabled and visible from the attributes or, when given, the get* callbacks.</summary>
		void Refresh(XmlElement e, Control c)
		{
			string label = Attr(e, "getLabel") != null ? Convert.ToString(Callback(Attr(e, "getLabel"), Context(e))) : Attr(e, "label");
			if (label != null) c.Text = label;
			if (Attr(e, "getEnabled") != null) c.Enabled = Convert.ToBoolean(Callback(Attr(e, "getEnabled"), Context(e)));
			else if (Attr(e, "enabled") != null) c.Enabled = XmlConvert.ToBoolean(Attr(e, "enabled"));
			bool visible = true;
			if (Attr(e, "getVisible") != null) visible = Convert.ToBoolean(Callback(Attr(e, "getVisible"), Context(e)));
			else if (Attr(e, "visible") != null) visible = XmlConvert.ToBoolean(Attr(e, "visible"));
			TabPage page = c as TabPage;
			if (page != null) {
				// A tab page cannot hide itself; a hidden tab leaves the tab control.
				if (!visible) app.RibbonTabs.TabPages.Remove(page);
				else if (!app.RibbonTabs.TabPages.Contains(page)) app.RibbonTabs.TabPages.Add(page);
			}
			else {
				c.Visible = visible;
			}
		}

		object Callback(string name, params object[] args)
		{
			if (string.IsNullOrEmpty(name)) return null;
			foreach (MethodInfo m in addIn.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance)) {
				if (m.Name == name && m.GetParameters().Length == args.Length) {
					try {
						return m.Invoke(addIn, args);
					}
					catch (TargetInvocationException e) {
						// Office swallows errors of callbacks (it reports them only when asked to show add-in errors).
						Console.Error.WriteLine("Ribbon callback " + name + ": " + e.InnerException);
						return null;
					}
				}
			}
			Console.Error.WriteLine("Ribbon callback " + name + " not found on " + addIn.GetType().FullName);
			return null;
		}

		public void Invalidate()
		{
			foreach (KeyValuePair<XmlElement, Control> p in controls) Refresh(p.Key, p.Value);
		}

		public void InvalidateControl(string ControlID)
		{
			foreach (KeyValuePair<XmlElement, Control> p in controls) if (p.Value.Name == ControlID) Refresh(p.Key, p.Value);
		}
	}
}
