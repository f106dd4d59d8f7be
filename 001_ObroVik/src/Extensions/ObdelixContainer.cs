using System;
using System.Drawing;
using System.Windows.Forms;

namespace ObroVik.Extensions
{
	/// <summary>
	/// Docks a pane at an edge of its app window, with a splitter on the pane's inner side when
	/// the pane has one, and takes it out again.
	/// </summary>
	internal class ObdelixContainer
	{
		private OBDELIXForm fForm;
		private Splitter fSplitter;
		private Size fSize;

		internal ObdelixContainer(OBDELIXForm form)
		{
			fForm = form;
		}
		/// <summary>
		/// Controls dock from the highest child index down, so the pane placed at zOrder docks
		/// before the window's content at index 0, and the splitter, one index below the pane,
		/// docks right after it.
		/// </summary>
		internal void Insert(Control host, OBDELIXWindowLayout layout, int zOrder, bool splitter)
		{
			fForm.Dock = GetDockStyle(layout);
			host.Controls.Add(fForm);
			host.Controls.SetChildIndex(fForm, Math.Min(zOrder, host.Controls.Count - 1));
			if (splitter)
			{
				fSplitter = new Splitter();
				fSplitter.Dock = fForm.Dock;
				host.Controls.Add(fSplitter);
				host.Controls.SetChildIndex(fSplitter, host.Controls.GetChildIndex(fForm));
				fSplitter.SplitterMoved += new SplitterEventHandler(this.SplitterMoved);
			}
		}
		/// <summary>
		/// Called once the pane is shown and laid out in the app window: the size a refused
		/// splitter move goes back to.
		/// </summary>
		internal void KeepSize()
		{
			fSize = fForm.Size;
		}
		internal void Remove()
		{
			if (fSplitter != null)
			{
				fSplitter.SplitterMoved -= new SplitterEventHandler(this.SplitterMoved);
				fSplitter.Parent = null;
				fSplitter.Dispose();
				fSplitter = null;
			}
			fForm.Parent = null;
		}
		/// <summary>
		/// A move the pane refuses puts the pane back at its size before the move.
		/// </summary>
		private void SplitterMoved(object sender, SplitterEventArgs e)
		{
			if (fForm.Size == fSize)
				return;
			if (fForm.OnOBDELIXSplitterMove(fForm.Size))
			{
				fSize = fForm.Size;
				fForm.SaveLayoutSize();
			}
			else
			{
				fForm.Size = fSize;
			}
		}
		private static DockStyle GetDockStyle(OBDELIXWindowLayout layout)
		{
			switch (layout)
			{
				case OBDELIXWindowLayout.Left:
					return DockStyle.Left;
				case OBDELIXWindowLayout.Top:
					return DockStyle.Top;
				case OBDELIXWindowLayout.Right:
					return DockStyle.Right;
				case OBDELIXWindowLayout.Bottom:
					return DockStyle.Bottom;
				default:
					throw new Exception("The layout is not found.");
			}
		}
	}
}
