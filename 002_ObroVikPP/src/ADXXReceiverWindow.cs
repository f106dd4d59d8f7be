using System;
using System.Collections;
using System.Windows.Forms;

namespace ObroVik.PP
{
	/// <summary>
	/// A hidden window that the panes send their commands to; each command goes to the custom
	/// message added for it.
	/// </summary>
	internal sealed class ADXXReceiverWindow : Control
	{
		private ArrayList messages = new ArrayList();

		internal ADXXReceiverWindow(string caption)
		{
			this.Text = caption;
			this.Visible = false;
			this.CreateHandle();
		}
		internal void AddReceiverCustomMessage(RegionCloseButtonClickMessage message)
		{
			this.messages.Add(message);
		}
		protected override void WndProc(ref Message m)
		{
			foreach (RegionCloseButtonClickMessage message in this.messages)
			{
				if (message.Process(ref m))
					return;
			}
			base.WndProc(ref m);
		}
		protected override void Dispose(bool disposing)
		{
			this.messages.Clear();
			base.Dispose(disposing);
		}
	}

	/// <summary>
	/// A region's close button was clicked: the receiver gets msgObdelixCommand with wParam
	/// OBDELIXForm.CloseButtonClickCommand and the pane's handle in lParam, and the manager
	/// handles the click.
	/// </summary>
	internal sealed class RegionCloseButtonClickMessage
	{
		private IntPtr receiverHandle;
		private OBDELIXPowerPointTaskPanesManager manager;

		internal RegionCloseButtonClickMessage(IntPtr receiverHandle, OBDELIXPowerPointTaskPanesManager manager)
		{
			this.receiverHandle = receiverHandle;
			this.manager = manager;
		}
		internal bool Process(ref Message m)
		{
			if (m.HWnd != this.receiverHandle || m.Msg != (int)ObroVik.Extensions.SubclassMessages.msgObdelixCommand || m.WParam.ToInt32() != ObroVik.Extensions.OBDELIXForm.CloseButtonClickCommand)
				return false;
			this.manager.DoRegionCloseButtonClick(m.LParam);
			return true;
		}
	}
}
