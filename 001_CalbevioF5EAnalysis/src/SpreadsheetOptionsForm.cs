/*
 * Collects the options for showing, copying or saving readings as a spreadsheet, and exposes each
 * one as a bool or uint property backed directly by a control. The caller says whether two extra
 * online channels exist and gives their names. The constructor appends three entries for each
 * present channel after the 21 fixed online entries, and the ext properties pick their list index
 * from the same flags, so list order and property indices must change together. Event handlers
 * keep the modes consistent: point-test display and failures-only both force individual readings
 * and disable the aggregate group. btnOk carries DialogResult.OK, so it closes the form when it is
 * shown with ShowDialog.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Calbevio.F5E_Analysis
{
	public class SpreadsheetOptionsForm : System.Windows.Forms.Form
	{	
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.RadioButton rbAggregate;
		private System.Windows.Forms.RadioButton rbIndividual;
		private System.Windows.Forms.GroupBox gbAggregate;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox tbAggregate;
		private System.Windows.Forms.RadioButton rbMinimum;
		private System.Windows.Forms.RadioButton rbMaximum;
		private System.Windows.Forms.RadioButton rbAverage;
		private System.Windows.Forms.RadioButton rbFirst;
		private System.Windows.Forms.Button btnOk;
		private System.Windows.Forms.CheckBox cbHeaders;
		private System.Windows.Forms.GroupBox groupBox2;
		/// <summary>
		/// MultiSimple lets each entry be toggled on its own. The show* properties below read and
		/// set entries by position, so the first 21 must stay in the order given in
		/// InitializeComponent.
		/// </summary>
		private System.Windows.Forms.ListBox lbOnline;
		private System.Windows.Forms.RadioButton rbPoint;
		private System.Windows.Forms.RadioButton rbOnline;
		private System.Windows.Forms.GroupBox gbPoint;
		private System.Windows.Forms.RadioButton rbPoly;
		private System.Windows.Forms.RadioButton rbNOx;
		private System.Windows.Forms.RadioButton rbSO2;
		private System.Windows.Forms.RadioButton rbOilTube;
		private RadioButton rbOilImpactor;
        private CheckBox cbShowFailures;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
        /// <summary>
        /// Records whether the first extra channel was added. The ext2 properties use it to find
        /// their entries, which start at 24 when it is true and at 21 otherwise.
        /// </summary>
        private bool ext1Exists;
        private bool ext2Exists;
        private string ext1Name;
        private string ext2Name;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SpreadsheetOptionsForm));
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.cbShowFailures = new System.Windows.Forms.CheckBox();
            this.cbHeaders = new System.Windows.Forms.CheckBox();
            this.gbAggregate = new System.Windows.Forms.GroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.tbAggregate = new System.Windows.Forms.TextBox();
            this.rbMinimum = new System.Windows.Forms.RadioButton();
            this.rbMaximum = new System.Windows.Forms.RadioButton();
            this.rbAverage = new System.Windows.Forms.RadioButton();
            this.rbFirst = new System.Windows.Forms.RadioButton();
            this.rbAggregate = new System.Windows.Forms.RadioButton();
            this.rbIndividual = new System.Windows.Forms.RadioButton();
            this.btnOk = new System.Windows.Forms.Button();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.gbPoint = new System.Windows.Forms.GroupBox();
            this.rbPoly = new System.Windows.Forms.RadioButton();
            this.rbNOx = new System.Windows.Forms.RadioButton();
            this.rbSO2 = new System.Windows.Forms.RadioButton();
            this.rbOilTube = new System.Windows.Forms.RadioButton();
            this.rbOilImpactor = new System.Windows.Forms.RadioButton();
            this.lbOnline = new System.Windows.Forms.ListBox();
            this.rbPoint = new System.Windows.Forms.RadioButton();
            this.rbOnline = new System.Windows.Forms.RadioButton();
            this.groupBox1.SuspendLayout();
            this.gbAggregate.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.gbPoint.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left))));
            this.groupBox1.Controls.Add(this.cbShowFailures);
            this.groupBox1.Controls.Add(this.cbHeaders);
            this.groupBox1.Controls.Add(this.gbAggregate);
            this.groupBox1.Controls.Add(this.rbAggregate);
            this.groupBox1.Controls.Add(this.rbIndividual);
            this.groupBox1.Location = new System.Drawing.Point(12, 12);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(231, 289);
            this.groupBox1.TabIndex = 0;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Options";
            // 
            // cbShowFailures
            // 
            this.cbShowFailures.AutoSize = true;
            this.cbShowFailures.Location = new System.Drawing.Point(18, 42);
            this.cbShowFailures.Name = "cbShowFailures";
            this.cbShowFailures.Size = new System.Drawing.Size(172, 17);
            this.cbShowFailures.TabIndex = 4;
            this.cbShowFailures.Text = "Only show failures (Exceptions)";
            this.cbShowFailures.UseVisualStyleBackColor = true;
            this.cbShowFailures.CheckedChanged += new System.EventHandler(this.cbShowFailures_CheckedChanged);
            // 
            // cbHeaders
            // 
            this.cbHeaders.AutoSize = true;
            this.cbHeaders.Checked = true;
            this.cbHeaders.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbHeaders.Location = new System.Drawing.Point(18, 19);
            this.cbHeaders.Name = "cbHeaders";
            this.cbHeaders.Size = new System.Drawing.Size(207, 17);
            this.cbHeaders.TabIndex = 3;
            this.cbHeaders.Text = "Include column names in copy or save";
            this.cbHeaders.UseVisualStyleBackColor = true;
            // 
            // gbAggregate
            // 
            this.gbAggregate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.gbAggregate.Controls.Add(this.label1);
            this.gbAggregate.Controls.Add(this.tbAggregate);
            this.gbAggregate.Controls.Add(this.rbMinimum);
            this.gbAggregate.Controls.Add(this.rbMaximum);
            this.gbAggregate.Controls.Add(this.rbAverage);
            this.gbAggregate.Controls.Add(this.rbFirst);
            this.gbAggregate.Enabled = false;
            this.gbAggregate.Location = new System.Drawing.Point(16, 123);
            this.gbAggregate.Name = "gbAggregate";
            this.gbAggregate.Size = new System.Drawing.Size(200, 154);
            this.gbAggregate.TabIndex = 2;
            this.gbAggregate.TabStop = false;
            this.gbAggregate.Text = "Aggregate Mode";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 129);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(130, 13);
            this.label1.TabIndex = 5;
            this.label1.Text = "Num reading to aggregate";
            // 
            // tbAggregate
            // 
            this.tbAggregate.Location = new System.Drawing.Point(148, 128);
            this.tbAggregate.Name = "tbAggregate";
            this.tbAggregate.Size = new System.Drawing.Size(46, 20);
            this.tbAggregate.TabIndex = 4;
            this.tbAggregate.Text = "100";
            // 
            // rbMinimum
            // 
            this.rbMinimum.AutoSize = true;
            this.rbMinimum.Location = new System.Drawing.Point(17, 98);
            this.rbMinimum.Name = "rbMinimum";
            this.rbMinimum.Size = new System.Drawing.Size(66, 17);
            this.rbMinimum.TabIndex = 3;
            this.rbMinimum.Text = "Minimum";
            this.rbMinimum.UseVisualStyleBackColor = true;
            // 
            // rbMaximum
            // 
            this.rbMaximum.AutoSize = true;
            this.rbMaximum.Location = new System.Drawing.Point(17, 75);
            this.rbMaximum.Name = "rbMaximum";
            this.rbMaximum.Size = new System.Drawing.Size(69, 17);
            this.rbMaximum.TabIndex = 2;
            this.rbMaximum.Text = "Maximum";
            this.rbMaximum.UseVisualStyleBackColor = true;
            // 
            // rbAverage
            // 
            this.rbAverage.AutoSize = true;
            this.rbAverage.Location = new System.Drawing.Point(17, 52);
            this.rbAverage.Name = "rbAverage";
            this.rbAverage.Size = new System.Drawing.Size(65, 17);
            this.rbAverage.TabIndex = 1;
            this.rbAverage.Text = "Average";
            this.rbAverage.UseVisualStyleBackColor = true;
            // 
            // rbFirst
            // 
            this.rbFirst.AutoSize = true;
            this.rbFirst.Checked = true;
            this.rbFirst.Location = new System.Drawing.Point(17, 29);
            this.rbFirst.Name = "rbFirst";
            this.rbFirst.Size = new System.Drawing.Size(87, 17);
            this.rbFirst.TabIndex = 0;
            this.rbFirst.TabStop = true;
            this.rbFirst.Text = "First Reading";
            this.rbFirst.UseVisualStyleBackColor = true;
            // 
            // rbAggregate
            // 
            this.rbAggregate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.rbAggregate.AutoSize = true;
            this.rbAggregate.Location = new System.Drawing.Point(18, 95);
            this.rbAggregate.Name = "rbAggregate";
            this.rbAggregate.Size = new System.Drawing.Size(152, 17);
            this.rbAggregate.TabIndex = 1;
            this.rbAggregate.Text = "Show aggregated readings";
            this.rbAggregate.UseVisualStyleBackColor = true;
            this.rbAggregate.Click += new System.EventHandler(this.rbAggregate_Click);
            // 
            // rbIndividual
            // 
            this.rbIndividual.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.rbIndividual.AutoSize = true;
            this.rbIndividual.Checked = true;
            this.rbIndividual.Location = new System.Drawing.Point(18, 72);
            this.rbIndividual.Name = "rbIndividual";
            this.rbIndividual.Size = new System.Drawing.Size(142, 17);
            this.rbIndividual.TabIndex = 0;
            this.rbIndividual.TabStop = true;
            this.rbIndividual.Text = "Show individual readings";
            this.rbIndividual.UseVisualStyleBackColor = true;
            this.rbIndividual.Click += new System.EventHandler(this.rbIndividual_Click);
            // 
            // btnOk
            // 
            this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Location = new System.Drawing.Point(550, 285);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 1;
            this.btnOk.Text = "Ok";
            this.btnOk.UseVisualStyleBackColor = true;
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.gbPoint);
            this.groupBox2.Controls.Add(this.lbOnline);
            this.groupBox2.Controls.Add(this.rbPoint);
            this.groupBox2.Controls.Add(this.rbOnline);
            this.groupBox2.Location = new System.Drawing.Point(249, 12);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(375, 267);
            this.groupBox2.TabIndex = 2;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Parameters to display";
            // 
            // gbPoint
            // 
            this.gbPoint.Controls.Add(this.rbPoly);
            this.gbPoint.Controls.Add(this.rbNOx);
            this.gbPoint.Controls.Add(this.rbSO2);
            this.gbPoint.Controls.Add(this.rbOilTube);
            this.gbPoint.Controls.Add(this.rbOilImpactor);
            this.gbPoint.Enabled = false;
            this.gbPoint.Location = new System.Drawing.Point(188, 43);
            this.gbPoint.Name = "gbPoint";
            this.gbPoint.Size = new System.Drawing.Size(171, 212);
            this.gbPoint.TabIndex = 3;
            this.gbPoint.TabStop = false;
            this.gbPoint.Text = "Point test parameters";
            // 
            // rbPoly
            // 
            this.rbPoly.AutoSize = true;
            this.rbPoly.Location = new System.Drawing.Point(13, 125);
            this.rbPoly.Name = "rbPoly";
            this.rbPoly.Size = new System.Drawing.Size(69, 17);
            this.rbPoly.TabIndex = 4;
            this.rbPoly.Text = "Poly Test";
            this.rbPoly.UseVisualStyleBackColor = true;
            // 
            // rbNOx
            // 
            this.rbNOx.AutoSize = true;
            this.rbNOx.Location = new System.Drawing.Point(13, 102);
            this.rbNOx.Name = "rbNOx";
            this.rbNOx.Size = new System.Drawing.Size(70, 17);
            this.rbNOx.TabIndex = 3;
            this.rbNOx.Text = "NOx Test";
            this.rbNOx.UseVisualStyleBackColor = true;
            // 
            // rbSO2
            // 
            this.rbSO2.AutoSize = true;
            this.rbSO2.Location = new System.Drawing.Point(13, 79);
            this.rbSO2.Name = "rbSO2";
            this.rbSO2.Size = new System.Drawing.Size(70, 17);
            this.rbSO2.TabIndex = 2;
            this.rbSO2.Text = "SO2 Test";
            this.rbSO2.UseVisualStyleBackColor = true;
            // 
            // rbOilTube
            // 
            this.rbOilTube.AutoSize = true;
            this.rbOilTube.Location = new System.Drawing.Point(13, 56);
            this.rbOilTube.Name = "rbOilTube";
            this.rbOilTube.Size = new System.Drawing.Size(65, 17);
            this.rbOilTube.TabIndex = 1;
            this.rbOilTube.Text = "Oil Tube";
            this.rbOilTube.UseVisualStyleBackColor = true;
            // 
            // rbOilImpactor
            // 
            this.rbOilImpactor.AutoSize = true;
            this.rbOilImpactor.Checked = true;
            this.rbOilImpactor.Location = new System.Drawing.Point(13, 33);
            this.rbOilImpactor.Name = "rbOilImpactor";
            this.rbOilImpactor.Size = new System.Drawing.Size(81, 17);
            this.rbOilImpactor.TabIndex = 0;
            this.rbOilImpactor.TabStop = true;
            this.rbOilImpactor.Text = "Oil Impactor";
            this.rbOilImpactor.UseVisualStyleBackColor = true;
            // 
            // lbOnline
            // 
            this.lbOnline.FormattingEnabled = true;
            this.lbOnline.Items.AddRange(new object[] {
            "Maximum Air Temp",
            "Average Air Temp",
            "Minimum Air Temp",
            "Maximum Ambient Temp",
            "Average Ambient Temp",
            "Minimum Ambient Temp",
            "Maximum Dewpoint",
            "Average Dewpoint",
            "Minimum Dewpoint",
            "Maximum O2",
            "Average O2",
            "Minimum O2",
            "Maximum Bar",
            "Average Bar",
            "Minimum Bar",
            "Maximum CO2",
            "Average CO2",
            "Minimum CO2",
            "Maximum CO",
            "Average CO",
            "Minimum CO"});
            this.lbOnline.Location = new System.Drawing.Point(16, 43);
            this.lbOnline.Name = "lbOnline";
            this.lbOnline.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
            this.lbOnline.Size = new System.Drawing.Size(166, 212);
            this.lbOnline.TabIndex = 2;
            // 
            // rbPoint
            // 
            this.rbPoint.AutoSize = true;
            this.rbPoint.Location = new System.Drawing.Point(193, 23);
            this.rbPoint.Name = "rbPoint";
            this.rbPoint.Size = new System.Drawing.Size(166, 17);
            this.rbPoint.TabIndex = 1;
            this.rbPoint.Text = "Display Point Test Parameters";
            this.rbPoint.UseVisualStyleBackColor = true;
            this.rbPoint.CheckedChanged += new System.EventHandler(this.UpdateAvailableParams);
            // 
            // rbOnline
            // 
            this.rbOnline.AutoSize = true;
            this.rbOnline.Checked = true;
            this.rbOnline.Location = new System.Drawing.Point(16, 23);
            this.rbOnline.Name = "rbOnline";
            this.rbOnline.Size = new System.Drawing.Size(142, 17);
            this.rbOnline.TabIndex = 0;
            this.rbOnline.TabStop = true;
            this.rbOnline.Text = "Display Online Paramters";
            this.rbOnline.UseVisualStyleBackColor = true;
            this.rbOnline.CheckedChanged += new System.EventHandler(this.UpdateAvailableParams);
            // 
            // SpreadsheetOptionsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(637, 313);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.groupBox1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SpreadsheetOptionsForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Spreadsheet Options";
            this.TopMost = true;
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.gbAggregate.ResumeLayout(false);
            this.gbAggregate.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.gbPoint.ResumeLayout(false);
            this.gbPoint.PerformLayout();
            this.ResumeLayout(false);

		}

		/// <summary>
		/// Items are appended in Maximum, Average, Minimum order, ext1 before ext2. With both
		/// present, ext1 fills 21-23 and ext2 fills 24-26; with only ext2 present, its entries take
		/// 21-23.
		/// </summary>
		public SpreadsheetOptionsForm(bool Ext1Exists,bool Ext2Exists,string Ext1Name,string Ext2Name)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            this.ext1Exists = Ext1Exists;
            this.ext2Exists = Ext2Exists;
            this.ext1Name = Ext1Name;
            this.ext2Name = Ext2Name;

            if (ext1Exists)
            {
                lbOnline.Items.Insert(lbOnline.Items.Count, "Maximum " + ext1Name);
                lbOnline.Items.Insert(lbOnline.Items.Count, "Average " + ext1Name);
                lbOnline.Items.Insert(lbOnline.Items.Count, "Minimum " + ext1Name);
            }
            if (ext2Exists)
            {
                lbOnline.Items.Insert(lbOnline.Items.Count, "Maximum " + ext2Name);
                lbOnline.Items.Insert(lbOnline.Items.Count, "Average " + ext2Name);
                lbOnline.Items.Insert(lbOnline.Items.Count, "Minimum " + ext2Name);
            }
		}

		/// <summary>
		/// rbIndividual and rbAggregate share groupBox1, and these Click handlers enable the
		/// aggregate settings only in aggregate mode. Setting Checked in code does not raise Click,
		/// so code that changes the mode sets gbAggregate itself.
		/// </summary>
		private void rbIndividual_Click(object sender, EventArgs e)
		{
			gbAggregate.Enabled = false;
		}

		private void rbAggregate_Click(object sender, EventArgs e)
		{
			gbAggregate.Enabled = true;
		}

		/// <summary>
		/// Wired to CheckedChanged of both rbOnline and rbPoint, so one switch of mode runs it
		/// twice, once per button. Point mode forces individual readings and disables the aggregate
		/// group. Returning to online mode disables the point group but leaves the reading mode as
		/// it is.
		/// </summary>
		private void UpdateAvailableParams(object sender, EventArgs e)
		{
			if (rbOnline.Checked)
			{
				gbPoint.Enabled = false;
			}
			else
			{
				gbPoint.Enabled = true;
				rbIndividual.Checked = true;
				gbAggregate.Enabled = false;
			}
		}
		/// <summary>
		/// cbHeaders starts checked, so headers are included unless the caller or user clears it.
		/// </summary>
		public bool IncludeHeaders
		{
			get
			{
				return cbHeaders.Checked;
			}
			set
			{
				cbHeaders.Checked = value;
			}
		}
        public bool Aggregate
        {
            get
            {
                return rbAggregate.Checked;
            }
            set
            {
                rbAggregate.Checked = value;
                // Clearing rbAggregate alone would leave neither mode button checked, so
                // rbIndividual is checked to keep one selected. gbAggregate follows the mode, as
                // it does on a click.
                if (!value) rbIndividual.Checked = true;
                gbAggregate.Enabled = value;
            }
        }

        /// <summary>
        /// rbFirst, rbAverage, rbMaximum and rbMinimum share gbAggregate, so setting one to true
        /// clears the other three; setting one to false checks none of them.
        /// </summary>
        public bool First
        {
            get
            {
                return rbFirst.Checked;
            }
            set
            {
                rbFirst.Checked = value;
            }
        }

        public bool Average
        {
            get
            {
                return rbAverage.Checked;
            }
            set
            {
                rbAverage.Checked = value;
            }
        }

        public bool Maximum
        {
            get
            {
                return rbMaximum.Checked;
            }
            set
            {
                rbMaximum.Checked = value;
            }
        }

        public bool Minimum
        {
            get
            {
                return rbMinimum.Checked;
            }
            set
            {
                rbMinimum.Checked = value;
            }
        }

        /// <summary>
        /// UInt32.Parse throws FormatException for empty or non-numeric text, and OverflowException
        /// for negative values or values above 4294967295. The text starts as "100".
        /// </summary>
        public uint Interval
        {
            get
            {
                return UInt32.Parse(tbAggregate.Text);
            }
            set
            {
                tbAggregate.Text = value.ToString();
            }
        }

        public bool showFailuresOnly
        {
            get
            {
                return cbShowFailures.Checked;
            }
            set
            {
                cbShowFailures.Checked = value;
            }
        }
		/// <summary>
		/// Setting this or showPointParameters raises UpdateAvailableParams when the value changes.
		/// Setting one to false does not check the other, and with neither checked
		/// UpdateAvailableParams treats the form as in point mode.
		/// </summary>
		public bool showOnlineParameters
		{
			get
			{
				return rbOnline.Checked;
			}
			set
			{
				rbOnline.Checked = value;
			}
		}
		public bool showPointParameters
		{
			get
			{
				return rbPoint.Checked;
			}
			set
			{
				rbPoint.Checked = value;
			}
		}
		/// <summary>
		/// Index 0 is "Maximum Air Temp"; this and the next twenty properties map one to one onto
		/// the fixed list entries 0 to 20.
		/// </summary>
		public bool showMaxAirTemp
		{
			get
			{
				return lbOnline.GetSelected(0);
			}
			set
			{
				lbOnline.SetSelected(0,value);
			}
		}
		public bool showAveAirTemp
		{
			get
			{
				return lbOnline.GetSelected(1);
			}
			set
			{
				lbOnline.SetSelected(1,value);
			}
		}
		public bool showMinAirTemp
		{
			get
			{
				return lbOnline.GetSelected(2);
			}
			set
			{
				lbOnline.SetSelected(2,value);
			}
		}
		public bool showMaxAmbTemp
		{
			get
			{
				return lbOnline.GetSelected(3);
			}
			set
			{
				lbOnline.SetSelected(3,value);
			}
		}
		public bool showAveAmbTemp
		{
			get
			{
				return lbOnline.GetSelected(4);
			}
			set
			{
				lbOnline.SetSelected(4,value);
			}
		}
		public bool showMinAmbTemp
		{
			get
			{
				return lbOnline.GetSelected(5);
			}
			set
			{
				lbOnline.SetSelected(5,value);
			}
		}
		public bool showMaxDewpoint
		{
			get
			{
				return lbOnline.GetSelected(6);
			}
			set
			{
				lbOnline.SetSelected(6,value);
			}
		}
		public bool showAveDewpoint
		{
			get
			{
				return lbOnline.GetSelected(7);
			}
			set
			{
				lbOnline.SetSelected(7,value);
			}
		}
		public bool showMinDewpoint
		{
			get
			{
				return lbOnline.GetSelected(8);
			}
			set
			{
				lbOnline.SetSelected(8,value);
			}
		}
		public bool showMaxO2
		{
			get
			{
				return lbOnline.GetSelected(9);
			}
			set
			{
				lbOnline.SetSelected(9,value);
			}
		}
		public bool showAveO2
		{
			get
			{
				return lbOnline.GetSelected(10);
			}
			set
			{
				lbOnline.SetSelected(10,value);
			}
		}
		public bool showMinO2
		{
			get
			{
				return lbOnline.GetSelected(11);
			}
			set
			{
				lbOnline.SetSelected(11,value);
			}
		}
		public bool showMaxBar
		{
			get
			{
				return lbOnline.GetSelected(12);
			}
			set
			{
				lbOnline.SetSelected(12,value);
			}
		}
		public bool showAveBar
		{
			get
			{
				return lbOnline.GetSelected(13);
			}
			set
			{
				lbOnline.SetSelected(13,value);
			}
		}
		public bool showMinBar
		{
			get
			{
				return lbOnline.GetSelected(14);
			}
			set
			{
				lbOnline.SetSelected(14,value);
			}
		}
		public bool showMaxCO2
		{
			get
			{
				return lbOnline.GetSelected(15);
			}
			set
			{
				lbOnline.SetSelected(15,value);
			}
		}
		public bool showAveCO2
		{
			get
			{
				return lbOnline.GetSelected(16);
			}
			set
			{
				lbOnline.SetSelected(16,value);
			}
		}
		public bool showMinCO2
		{
			get
			{
				return lbOnline.GetSelected(17);
			}
			set
			{
				lbOnline.SetSelected(17,value);
			}
		}
		public bool showMaxCO
		{
			get
			{
				return lbOnline.GetSelected(18);
			}
			set
			{
				lbOnline.SetSelected(18,value);
			}
		}
		public bool showAveCO
		{
			get
			{
				return lbOnline.GetSelected(19);
			}
			set
			{
				lbOnline.SetSelected(19,value);
			}
		}
		public bool showMinCO
		{
			get
			{
				return lbOnline.GetSelected(20);
			}
			set
			{
				lbOnline.SetSelected(20,value);
			}
		}
        /// <summary>
        /// Index 21 is the first extra channel only when ext1Exists. Without it, 21 holds the ext2
        /// maximum, or no entry at all if neither channel exists, in which case GetSelected and
        /// SetSelected throw ArgumentOutOfRangeException.
        /// </summary>
        public bool showMaxExt1
        {
            get
            {
                return lbOnline.GetSelected(21);
            }
            set
            {
                lbOnline.SetSelected(21, value);
            }
        }
        public bool showAveExt1
        {
            get
            {
                return lbOnline.GetSelected(22);
            }
            set
            {
                lbOnline.SetSelected(22, value);
            }
        }
        public bool showMinExt1
        {
            get
            {
                return lbOnline.GetSelected(23);
            }
            set
            {
                lbOnline.SetSelected(23, value);
            }
        }
        public bool showMaxExt2
        {
            get
            {
                // The ext1 block takes three slots ahead of ext2, so ext2's maximum moves from 21
                // to 24 when ext1 is present.
                if (ext1Exists)
                {
                    return lbOnline.GetSelected(24);
                }
                else
                {
                    return lbOnline.GetSelected(21);
                }
            }
            set
            {
                if (ext1Exists)
                {
                    lbOnline.SetSelected(24,value);
                }
                else
                {
                    lbOnline.SetSelected(21,value);
                }
            }
        }
        public bool showAveExt2
        {
            get
            {
                if (ext1Exists)
                {
                    return lbOnline.GetSelected(25);
                }
                else
                {
                    return lbOnline.GetSelected(22);
                }
            }
            set
            {
                if (ext1Exists)
                {
                    lbOnline.SetSelected(25, value);
                }
                else
                {
                    lbOnline.SetSelected(22, value);
                }
            }
        }
        public bool showMinExt2
        {
            get
            {
                // Same shift of three as showMaxExt2: index 26 with ext1, 23 without.
                if (ext1Exists)
                {
                    return lbOnline.GetSelected(26);
                }
                else
                {
                    return lbOnline.GetSelected(23);
                }
            }
            set
            {
                if (ext1Exists)
                {
                    lbOnline.SetSelected(26, value);
                }
                else
                {
                    lbOnline.SetSelected(23, value);
                }
            }
        }
		/// <summary>
		/// The five point-test buttons share gbPoint, so at most one is checked; rbOilImpactor is
		/// checked at start.
		/// </summary>
		public bool showOilImpactor
		{
			get
			{
				return rbOilImpactor.Checked;
			}
			set
			{
				rbOilImpactor.Checked = value;
			}
		}
		public bool showOilTube
		{
			get
			{
				return rbOilTube.Checked;
			}
			set
			{
				rbOilTube.Checked = value;
			}
		}
		public bool showSO2
		{
			get
			{
				return rbSO2.Checked;
			}
			set
			{
				rbSO2.Checked = value;
			}
		}
		public bool showNOx
		{
			get
			{
				return rbNOx.Checked;
			}
			set
			{
				rbNOx.Checked = value;
			}
		}
		public bool showPoly
		{
			get
			{
				return rbPoly.Checked;
			}
			set
			{
				rbPoly.Checked = value;
			}
		}
        /// <summary>
        /// Only the checked transition acts: it forces individual readings and disables the
        /// aggregate group, while clearing the box leaves the mode and group as they are.
        /// CheckedChanged also fires when showFailuresOnly changes the value.
        /// </summary>
        private void cbShowFailures_CheckedChanged(object sender, EventArgs e)
        {
            if (cbShowFailures.Checked)
            {
                rbIndividual.Checked = true;
                gbAggregate.Enabled = false;
            }
        }
	}

}
