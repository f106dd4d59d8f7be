using System;
using System.Drawing;
using System.Windows.Forms;

namespace ObroVik.Extensions
{
	/// <summary>
	/// The region a pane is embedded in: it keeps the region's state, which stays ssUnknown until
	/// the pane is first shown or a state is set, and the region's close button.
	/// </summary>
	internal class ObdelixFormRegion
	{
		private OBDELIXForm fForm;
		private ObdelixInternalRegionState fState = ObdelixInternalRegionState.ssUnknown;
		private Button fCloseButton;

		internal ObdelixFormRegion(OBDELIXForm form)
		{
			fForm = form;
		}
		internal ObdelixInternalRegionState State
		{
			get { return fState; }
			set { fState = value; }
		}
		/// <summary>
		/// The close button sits at the pane's top right corner while the window properties ask
		/// for one.
		/// </summary>
		internal void UpdateCloseButton(bool closeButton)
		{
			if (closeButton && fCloseButton == null)
			{
				fCloseButton = new Button();
				fCloseButton.Text = "x";
				fCloseButton.FlatStyle = FlatStyle.Flat;
				fCloseButton.Size = new Size(18, 18);
				fCloseButton.Location = new Point(fForm.ClientSize.Width - fCloseButton.Width - 2, 2);
				fCloseButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
				fCloseButton.Click += new EventHandler(this.CloseButtonClick);
				fForm.Controls.Add(fCloseButton);
				fCloseButton.BringToFront();
			}
			else if (!closeButton && fCloseButton != null)
			{
				fForm.Controls.Remove(fCloseButton);
				fCloseButton.Dispose();
				fCloseButton = null;
			}
		}
		/// <summary>
		/// Tells the receiver window of the pane's manager which pane's close button was clicked.
		/// </summary>
		private void CloseButtonClick(object sender, EventArgs e)
		{
			WindowsAPI.SendMessage(fForm.fAppWindowProperty.ReceiverHandle, (int)SubclassMessages.msgObdelixCommand,
				new IntPtr(OBDELIXForm.CloseButtonClickCommand), fForm.Handle);
		}
	}
}
