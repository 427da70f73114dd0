/*
 * Builds a modal dialog of six labelled flat buttons, one per trace, whose BackColor is the trace
 * colour. Clicking a button opens a ColorDialog seeded with that colour and stores the pick back
 * on the button. Callers set and read the colours through Trace1 to Trace6. The static MakeDialog
 * adds OK and Cancel and fixes the window style, and ExternalSensorsForm uses it too.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Calbevio.F5E_Analysis
{
	/// <summary>
	/// Setup -> Colours: one swatch button per trace; clicking it picks that trace's colour.
	/// </summary>
	public class ColoursForm : Form
	{
		/// <summary>
		/// The colours live only in these buttons' BackColor; index 0 is Trace1.
		/// </summary>
		private Button[] swatches = new Button[6];

		public ColoursForm()
		{
			for (int i = 0; i < 6; i++)
			{
				Label label = new Label();
				label.Text = "Trace " + (i + 1);
				// Rows are 30 pixels apart: row 5's label sits at y 166 and its button spans 162
				// to 186, just above the OK row at 200.
				label.SetBounds(12, 16 + i * 30, 70, 20);
				swatches[i] = new Button();
				swatches[i].SetBounds(90, 12 + i * 30, 100, 24);
				swatches[i].FlatStyle = FlatStyle.Flat;
				swatches[i].Click += new EventHandler(swatch_Click);
				Controls.Add(label);
				Controls.Add(swatches[i]);
			}
			MakeDialog(this, "Trace Colours", new Size(204, 236), new Point(12, 200));
		}

		/// <summary>
		/// Lays out a fixed dialog with OK and Cancel buttons, OK's top left at buttons.
		/// </summary>
		internal static void MakeDialog(Form dialog, string title, Size clientSize, Point buttons)
		{
			Button btnOk = new Button();
			btnOk.Text = "OK";
			btnOk.DialogResult = DialogResult.OK;
			// Cancel goes 92 pixels right of OK, leaving a 12-pixel gap between the two 80-pixel
			// buttons.
			btnOk.SetBounds(buttons.X, buttons.Y, 80, 24);
			Button btnCancel = new Button();
			btnCancel.Text = "Cancel";
			btnCancel.DialogResult = DialogResult.Cancel;
			btnCancel.SetBounds(buttons.X + 92, buttons.Y, 80, 24);
			dialog.Controls.Add(btnOk);
			dialog.Controls.Add(btnCancel);
			dialog.AcceptButton = btnOk;
			dialog.CancelButton = btnCancel;
			dialog.ClientSize = clientSize;
			dialog.FormBorderStyle = FormBorderStyle.FixedDialog;
			dialog.MaximizeBox = false;
			dialog.MinimizeBox = false;
			dialog.ShowInTaskbar = false;
			dialog.StartPosition = FormStartPosition.CenterParent;
			dialog.Text = title;
		}

		private void swatch_Click(object sender, EventArgs e)
		{
			Button swatch = (Button)sender;
			using (ColorDialog dialog = new ColorDialog())
			{
				dialog.Color = swatch.BackColor;
				// On Cancel the swatch keeps its old colour.
				if (dialog.ShowDialog(this) == DialogResult.OK)
					swatch.BackColor = dialog.Color;
			}
		}

		public Color Trace1 { get { return swatches[0].BackColor; } set { swatches[0].BackColor = value; } }
		public Color Trace2 { get { return swatches[1].BackColor; } set { swatches[1].BackColor = value; } }
		public Color Trace3 { get { return swatches[2].BackColor; } set { swatches[2].BackColor = value; } }
		public Color Trace4 { get { return swatches[3].BackColor; } set { swatches[3].BackColor = value; } }
		public Color Trace5 { get { return swatches[4].BackColor; } set { swatches[4].BackColor = value; } }
		public Color Trace6 { get { return swatches[5].BackColor; } set { swatches[5].BackColor = value; } }
	}
}
