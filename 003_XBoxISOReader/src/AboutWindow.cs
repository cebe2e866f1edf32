/*
 * Builds a fixed-size, centred About dialog in code: a label fills the window above an OK button
 * docked at the bottom, and that button closes the modal dialog with an OK result.
 */
using System.Drawing;
using System.Windows.Forms;
namespace XBoxISOReader {
	/// <summary>
	/// The Help > About window.
	/// </summary>
	public class AboutWindow : Form {
		public AboutWindow() {
			Label name = new Label();
			name.Text = "XBox ISO Reader by Jamie Sample";
			name.TextAlign = ContentAlignment.MiddleCenter;
			name.Dock = DockStyle.Fill;
			Button ok = new Button();
			ok.Text = "OK";
			ok.DialogResult = DialogResult.OK;
			ok.Dock = DockStyle.Bottom;
			Controls.AddRange(new Control[] {name, ok});
			// Pressing Enter also presses OK.
			AcceptButton = ok;
			ClientSize = new Size(260, 90);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = "About";
		}
	}
}
