using System;
using System.Drawing;
using System.Windows.Forms;

namespace Calbevio.F5E_Analysis
{
	/// <summary>
	/// Progress window shown while a file loads. The reader sets Max to the number of lines and
	/// calls DoStep for each one; Cancel sets CancelRequested, which the reader checks per line.
	/// </summary>
	public class LoadingForm : Form
	{
		private ProgressBar progressBar;
		private Button btnCancel;
		private bool cancelRequested;

		public LoadingForm()
		{
			progressBar = new ProgressBar();
			progressBar.SetBounds(12, 12, 296, 20);
			btnCancel = new Button();
			btnCancel.Text = "Cancel";
			btnCancel.SetBounds(233, 42, 75, 23);
			btnCancel.Click += delegate { cancelRequested = true; };
			Controls.Add(progressBar);
			Controls.Add(btnCancel);
			ControlBox = false;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterScreen;
			Text = "Loading file...";
			// Last, once the border and title that Mono sizes the window by are set.
			ClientSize = new Size(320, 75);
		}

		public int Max
		{
			get { return progressBar.Maximum; }
			set { progressBar.Maximum = value; }
		}

		public void DoStep()
		{
			if (progressBar.Value < progressBar.Maximum)
				progressBar.Value++;
		}

		public bool CancelRequested
		{
			get { return cancelRequested; }
		}
	}
}
