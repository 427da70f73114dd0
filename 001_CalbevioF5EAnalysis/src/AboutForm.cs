using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Calbevio.F5E_Analysis
{
	public class AboutForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Label lblVersion;
        private System.Windows.Forms.Label lblCopyright;
        private ProgressBar splashProgressBar;
        private Timer splashTimer;
        private PictureBox pictureBox1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private MainForm mainParentForm;
		public int showPeriod=0;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AboutForm));
            this.panel1 = new System.Windows.Forms.Panel();
            this.splashProgressBar = new System.Windows.Forms.ProgressBar();
            this.lblVersion = new System.Windows.Forms.Label();
            this.lblCopyright = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.splashTimer = new System.Windows.Forms.Timer(this.components);
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // panel1
            // 
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.BackColor = System.Drawing.SystemColors.Control;
            this.panel1.Controls.Add(this.splashProgressBar);
            this.panel1.Controls.Add(this.lblVersion);
            this.panel1.Controls.Add(this.lblCopyright);
            this.panel1.Controls.Add(this.pictureBox1);
            this.panel1.Name = "panel1";
            // 
            // splashProgressBar
            // 
            resources.ApplyResources(this.splashProgressBar, "splashProgressBar");
            this.splashProgressBar.Name = "splashProgressBar";
            this.splashProgressBar.Step = 5;
            // 
            // lblVersion
            // 
            resources.ApplyResources(this.lblVersion, "lblVersion");
            this.lblVersion.BackColor = System.Drawing.Color.Transparent;
            this.lblVersion.ForeColor = System.Drawing.Color.White;
            this.lblVersion.Name = "lblVersion";
            // 
            // lblCopyright
            // 
            resources.ApplyResources(this.lblCopyright, "lblCopyright");
            this.lblCopyright.BackColor = System.Drawing.Color.Transparent;
            this.lblCopyright.ForeColor = System.Drawing.Color.White;
            this.lblCopyright.Name = "lblCopyright";
            // 
            // pictureBox1
            // 
            resources.ApplyResources(this.pictureBox1, "pictureBox1");
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.TabStop = false;
            // 
            // splashTimer
            // 
            this.splashTimer.Interval = 1000;
            this.splashTimer.Tick += new System.EventHandler(this.splashTimer_Tick);
            // 
            // AboutForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Black;
            this.Controls.Add(this.panel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "AboutForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Activated += new System.EventHandler(this.AboutForm_Activated);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);

		}

		public AboutForm(object MainParentForm)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			this.mainParentForm = (MainForm) MainParentForm;

			string version = Application.ProductVersion;
			version = version.Substring(0,version.LastIndexOf("."));
			lblVersion.Text = "Ver: (" + version + ")";
			// With the picture as their parent, the labels' transparent backgrounds show the
			// picture instead of the panel.
			lblVersion.Parent = pictureBox1;
			lblCopyright.Parent = pictureBox1;
		}

        private void AboutForm_Activated(object sender, EventArgs e)
        {
            if (showPeriod > 0)
            {
                splashProgressBar.Visible = true;
                // The timer fires every showPeriod/50 ms and each tick adds showPeriod/50 to the
                // bar, up to its maximum, so the bar fills in about 50 ticks; for example, 5000
                // gives 100 ms ticks, each adding 100.
                splashTimer.Interval = showPeriod / 50;
                splashProgressBar.Maximum = showPeriod;
                splashTimer.Enabled = true;
            }
        }

        private void splashTimer_Tick(object sender, EventArgs e)
        {
            // Math.Min keeps Value from passing Maximum, so the equality check below is still
            // reached when the step does not divide showPeriod evenly: for 5010 the step is 100,
            // the bar reaches 5000 after 50 ticks and 5010 on the 51st.
            splashProgressBar.Value = Math.Min(splashProgressBar.Maximum, splashProgressBar.Value + (showPeriod / 50));

            if (splashProgressBar.Value == splashProgressBar.Maximum)
            {
                splashTimer.Enabled = false;
                Close();
            }
        }
	}
}
