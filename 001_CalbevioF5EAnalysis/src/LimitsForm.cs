/*
 * A modal dialog that sets limits for CO, CO₂, O₂ and dewpoint, either typed in by hand or filled
 * from a preset standard picked in a drop-down. Picking an item runs UpdateValues. For the first
 * item, "Custom", it unlocks the six spinners; for every other item it locks them and writes that
 * standard's fixed figures. The caller reads and writes the limits through the properties, which
 * work in tenths of the shown unit for every limit except CO₂. A preset index overwrites any
 * limits set before it, so set SelectedStandard first.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Calbevio.F5E_Analysis
{
    public class LimitsForm : Form
    {
        private IContainer components;
        private GroupBox groupBox7;
        private Label label49;
        private ComboBox cbStandardLimits;
        private Label label48;
        private Label label47;
        private NumericUpDown nudDewMin;
        private Label label46;
        private NumericUpDown nudDewMax;
        private Label label44;
        private NumericUpDown nudO2Min;
        private Label label43;
        private NumericUpDown nudO2Max;
        private Label label42;
        private NumericUpDown nudCO2Max;
        private Label label41;
        private NumericUpDown nudCOMax;
        private Button btnOk;
        private Button BtnCancel;

        public LimitsForm()
        {
            this.InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Spinner ranges use the decimal bit layout. {65,0,0,-2147483648} sets the sign bit,
        /// giving -65, and {1,0,0,65536} has scale 1, giving the 0.1 CO step. The dewpoint minimum
        /// starts disabled while the other spinners start enabled, and this lasts until
        /// UpdateValues first runs.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(LimitsForm));
            this.groupBox7 = new GroupBox();
            this.label49 = new Label();
            this.cbStandardLimits = new ComboBox();
            this.label48 = new Label();
            this.label47 = new Label();
            this.nudDewMin = new NumericUpDown();
            this.label46 = new Label();
            this.nudDewMax = new NumericUpDown();
            this.label44 = new Label();
            this.nudO2Min = new NumericUpDown();
            this.label43 = new Label();
            this.nudO2Max = new NumericUpDown();
            this.label42 = new Label();
            this.nudCO2Max = new NumericUpDown();
            this.label41 = new Label();
            this.nudCOMax = new NumericUpDown();
            this.btnOk = new Button();
            this.BtnCancel = new Button();
            this.groupBox7.SuspendLayout();
            ((ISupportInitialize)(this.nudDewMin)).BeginInit();
            ((ISupportInitialize)(this.nudDewMax)).BeginInit();
            ((ISupportInitialize)(this.nudO2Min)).BeginInit();
            ((ISupportInitialize)(this.nudO2Max)).BeginInit();
            ((ISupportInitialize)(this.nudCO2Max)).BeginInit();
            ((ISupportInitialize)(this.nudCOMax)).BeginInit();
            this.SuspendLayout();
            // 
            // groupBox7
            // 
            this.groupBox7.Controls.Add(this.label49);
            this.groupBox7.Controls.Add(this.cbStandardLimits);
            this.groupBox7.Controls.Add(this.label48);
            this.groupBox7.Controls.Add(this.label47);
            this.groupBox7.Controls.Add(this.nudDewMin);
            this.groupBox7.Controls.Add(this.label46);
            this.groupBox7.Controls.Add(this.nudDewMax);
            this.groupBox7.Controls.Add(this.label44);
            this.groupBox7.Controls.Add(this.nudO2Min);
            this.groupBox7.Controls.Add(this.label43);
            this.groupBox7.Controls.Add(this.nudO2Max);
            this.groupBox7.Controls.Add(this.label42);
            this.groupBox7.Controls.Add(this.nudCO2Max);
            this.groupBox7.Controls.Add(this.label41);
            this.groupBox7.Controls.Add(this.nudCOMax);
            this.groupBox7.Location = new Point(12, 12);
            this.groupBox7.Name = "groupBox7";
            this.groupBox7.Size = new Size(206, 286);
            this.groupBox7.TabIndex = 24;
            this.groupBox7.TabStop = false;
            this.groupBox7.Text = "Parameter Limits";
            // 
            // label49
            // 
            this.label49.AutoSize = true;
            this.label49.Font = new Font("Arial Unicode MS", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.label49.Location = new Point(11, 22);
            this.label49.Name = "label49";
            this.label49.Size = new Size(51, 15);
            this.label49.TabIndex = 43;
            this.label49.Text = "Standard";
            // 
            // cbStandardLimits
            // 
            this.cbStandardLimits.FormattingEnabled = true;
            this.cbStandardLimits.Items.AddRange(new object[] {
            "Custom",
            "BS EN12021",
            "EN12021",
            "CGA G7.1",
            "CSA Z180.1",
            "AS/NZS 1715",
            "AS/NZS 2299.1",
            "HTM 02-01 med & Surg Air"});
            this.cbStandardLimits.Location = new Point(66, 19);
            this.cbStandardLimits.Name = "cbStandardLimits";
            this.cbStandardLimits.Size = new Size(130, 21);
            this.cbStandardLimits.TabIndex = 42;
            this.cbStandardLimits.Text = "Custom";
            this.cbStandardLimits.SelectedIndexChanged += new EventHandler(this.cbStandardLimits_SelectedIndexChanged);
            // 
            // label48
            // 
            this.label48.AutoSize = true;
            this.label48.Font = new Font("Arial Unicode MS", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.label48.Location = new Point(11, 192);
            this.label48.Name = "label48";
            this.label48.Size = new Size(75, 15);
            this.label48.TabIndex = 41;
            this.label48.Text = "below ambient";
            // 
            // label47
            // 
            this.label47.AutoSize = true;
            this.label47.Font = new Font("Arial Unicode MS", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.label47.Location = new Point(11, 179);
            this.label47.Name = "label47";
            this.label47.Size = new Size(95, 15);
            this.label47.TabIndex = 40;
            this.label47.Text = "Dewpoint Min (°C)";
            // 
            // nudDewMin
            // 
            this.nudDewMin.DecimalPlaces = 1;
            this.nudDewMin.Enabled = false;
            this.nudDewMin.Location = new Point(130, 183);
            this.nudDewMin.Maximum = new decimal(new int[] { 10, 0, 0, 0 });
            this.nudDewMin.Minimum = new decimal(new int[] { 65, 0, 0, -2147483648 });
            this.nudDewMin.Name = "nudDewMin";
            this.nudDewMin.Size = new Size(66, 20);
            this.nudDewMin.TabIndex = 39;
            // 
            // label46
            // 
            this.label46.AutoSize = true;
            this.label46.Font = new Font("Arial Unicode MS", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.label46.Location = new Point(11, 159);
            this.label46.Name = "label46";
            this.label46.Size = new Size(99, 15);
            this.label46.TabIndex = 38;
            this.label46.Text = "Dewpoint Max (°C)";
            // 
            // nudDewMax
            // 
            this.nudDewMax.DecimalPlaces = 1;
            this.nudDewMax.Location = new Point(130, 157);
            this.nudDewMax.Maximum = new decimal(new int[] { 10, 0, 0, 0 });
            this.nudDewMax.Minimum = new decimal(new int[] { 65, 0, 0, -2147483648 });
            this.nudDewMax.Name = "nudDewMax";
            this.nudDewMax.Size = new Size(66, 20);
            this.nudDewMax.TabIndex = 37;
            // 
            // label44
            // 
            this.label44.AutoSize = true;
            this.label44.Font = new Font("Arial Unicode MS", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.label44.Location = new Point(11, 133);
            this.label44.Name = "label44";
            this.label44.Size = new Size(85, 15);
            this.label44.TabIndex = 34;
            this.label44.Text = "O₂ Minimum (%)";
            // 
            // nudO2Min
            // 
            this.nudO2Min.DecimalPlaces = 1;
            this.nudO2Min.Location = new Point(130, 131);
            this.nudO2Min.Maximum = new decimal(new int[] { 30, 0, 0, 0 });
            this.nudO2Min.Name = "nudO2Min";
            this.nudO2Min.Size = new Size(66, 20);
            this.nudO2Min.TabIndex = 33;
            // 
            // label43
            // 
            this.label43.AutoSize = true;
            this.label43.Font = new Font("Arial Unicode MS", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.label43.Location = new Point(11, 107);
            this.label43.Name = "label43";
            this.label43.Size = new Size(89, 15);
            this.label43.TabIndex = 32;
            this.label43.Text = "O₂ Maximum (%)";
            // 
            // nudO2Max
            // 
            this.nudO2Max.DecimalPlaces = 1;
            this.nudO2Max.Location = new Point(130, 105);
            this.nudO2Max.Maximum = new decimal(new int[] { 30, 0, 0, 0 });
            this.nudO2Max.Name = "nudO2Max";
            this.nudO2Max.Size = new Size(66, 20);
            this.nudO2Max.TabIndex = 31;
            // 
            // label42
            // 
            this.label42.AutoSize = true;
            this.label42.Font = new Font("Arial Unicode MS", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.label42.Location = new Point(11, 81);
            this.label42.Name = "label42";
            this.label42.Size = new Size(110, 15);
            this.label42.TabIndex = 30;
            this.label42.Text = "CO₂ Maximum (PPM)";
            // 
            // nudCO2Max
            // 
            this.nudCO2Max.Location = new Point(130, 79);
            this.nudCO2Max.Maximum = new decimal(new int[] { 1800, 0, 0, 0 });
            this.nudCO2Max.Name = "nudCO2Max";
            this.nudCO2Max.Size = new Size(66, 20);
            this.nudCO2Max.TabIndex = 29;
            // 
            // label41
            // 
            this.label41.AutoSize = true;
            this.label41.Font = new Font("Arial Unicode MS", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.label41.Location = new Point(11, 55);
            this.label41.Name = "label41";
            this.label41.Size = new Size(106, 15);
            this.label41.TabIndex = 28;
            this.label41.Text = "CO Maximum (PPM)";
            // 
            // nudCOMax
            // 
            this.nudCOMax.DecimalPlaces = 1;
            this.nudCOMax.Increment = new decimal(new int[] { 1, 0, 0, 65536 });
            this.nudCOMax.Location = new Point(130, 53);
            this.nudCOMax.Maximum = new decimal(new int[] { 15, 0, 0, 0 });
            this.nudCOMax.Name = "nudCOMax";
            this.nudCOMax.Size = new Size(66, 20);
            this.nudCOMax.TabIndex = 27;
            // 
            // btnOk
            // 
            this.btnOk.DialogResult = DialogResult.OK;
            this.btnOk.Location = new Point(13, 304);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new Size(75, 23);
            this.btnOk.TabIndex = 25;
            this.btnOk.Text = "Ok";
            this.btnOk.UseVisualStyleBackColor = true;
            // 
            // BtnCancel
            // 
            this.BtnCancel.DialogResult = DialogResult.Cancel;
            this.BtnCancel.Location = new Point(143, 304);
            this.BtnCancel.Name = "BtnCancel";
            this.BtnCancel.Size = new Size(75, 23);
            this.BtnCancel.TabIndex = 26;
            this.BtnCancel.Text = "Cancel";
            this.BtnCancel.UseVisualStyleBackColor = true;
            // 
            // LimitsForm
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.ClientSize = new Size(234, 340);
            this.ControlBox = false;
            this.Controls.Add(this.BtnCancel);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.groupBox7);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "LimitsForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = SizeGripStyle.Hide;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Limits";
            this.TopMost = true;
            this.groupBox7.ResumeLayout(false);
            this.groupBox7.PerformLayout();
            ((ISupportInitialize)(this.nudDewMin)).EndInit();
            ((ISupportInitialize)(this.nudDewMax)).EndInit();
            ((ISupportInitialize)(this.nudO2Min)).EndInit();
            ((ISupportInitialize)(this.nudO2Max)).EndInit();
            ((ISupportInitialize)(this.nudCO2Max)).EndInit();
            ((ISupportInitialize)(this.nudCOMax)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Any change of list position, made by the user or by the SelectedStandard setter,
        /// re-applies the locking and the preset values.
        /// </summary>
        private void cbStandardLimits_SelectedIndexChanged(object sender, EventArgs e)
        {
            UpdateValues();
        }

        private void UpdateValues()
        {
            // Index 0 is Custom, the only case where the user may edit. Any other index locks all
            // six spinners, including -1, which the box keeps until an item is chosen because only
            // its Text is set.
            if (cbStandardLimits.SelectedIndex == 0)
            {
                nudCOMax.Enabled = true;
                nudCO2Max.Enabled = true;
                nudO2Max.Enabled = true;
                nudO2Min.Enabled = true;
                nudDewMax.Enabled = true;
                nudDewMin.Enabled = true;
            }
            else
            {
                nudCOMax.Enabled = false;
                nudCO2Max.Enabled = false;
                nudO2Max.Enabled = false;
                nudO2Min.Enabled = false;
                nudDewMax.Enabled = false;
                nudDewMin.Enabled = false;
            }

            // Each preset writes all six values, so no figure from an earlier choice survives a
            // switch. Every figure lies inside its spinner's range, since the Value setter throws
            // outside it. Index 0 and -1 match no case and keep the current values.
            switch (cbStandardLimits.SelectedIndex)
            {
                case 1: //BS EN12021
                    nudO2Max.Value = 22.0M;
                    nudO2Min.Value = 20.0M;
                    nudCOMax.Value = 5.0M;
                    nudCO2Max.Value = 500;
                    nudDewMax.Value = -10.0M;
                    nudDewMin.Value = 5.0M;
                    break;
                case 2: //EN12021
                    nudO2Max.Value = 22.0M;
                    nudO2Min.Value = 20.0M;
                    nudCOMax.Value = 15.0M;
                    nudCO2Max.Value = 500;
                    nudDewMax.Value = -10.0M;
                    nudDewMin.Value = 5.0M;
                    break;
                case 3: //CGA G7.1
                    nudO2Max.Value = 23.5M;
                    nudO2Min.Value = 19.5M;
                    nudCOMax.Value = 10.0M;
                    nudCO2Max.Value = 1000;
                    nudDewMax.Value = -10.0M;
                    nudDewMin.Value = 5.6M;
                    break;
                case 4: //CSA Z180.1
                    nudO2Max.Value = 22.5M;
                    nudO2Min.Value = 19.5M;
                    nudCOMax.Value = 5.0M;
                    nudCO2Max.Value = 500;
                    nudDewMax.Value = -10.0M;
                    nudDewMin.Value = 5.0M;
                    break;
                case 5: //AS/NZS 1715
                    nudO2Max.Value = 22.0M;
                    nudO2Min.Value = 19.5M;
                    nudCOMax.Value = 10.0M;
                    nudCO2Max.Value = 800;
                    nudDewMax.Value = -10.0M;
                    nudDewMin.Value = 5.0M;
                    break;
                case 6: //AS/NZS 2299.1
                    nudO2Max.Value = 22.0M;
                    nudO2Min.Value = 20.0M;
                    nudCOMax.Value = 10.0M;
                    nudCO2Max.Value = 480;
                    nudDewMax.Value = -10.0M;
                    nudDewMin.Value = 5.0M;
                    break;
                case 7: //HTM 02-01 med & Surg Air
                    nudO2Max.Value = 30.0M;
                    nudO2Min.Value = 10.0M;
                    nudCOMax.Value = 5.0M;
                    nudCO2Max.Value = 500;
                    nudDewMax.Value = -46.0M;
                    nudDewMin.Value = 5.0M;
                    break;
            }
        }

        #region Properties

        public int SelectedStandard
        {
            get
            {
                return cbStandardLimits.SelectedIndex;
            }

            // SelectedIndexChanged fires only when the index actually changes. The explicit call
            // therefore still applies the preset when the same standard is set again, and on a
            // real change UpdateValues runs twice. An index outside -1 to 7 throws.
            set
            {
                cbStandardLimits.SelectedIndex = value;
                UpdateValues();
            }
        }

        /// <summary>
        /// Works in tenths of a percent: setting 225 shows 22.5, and reading 22.5 gives 225. A
        /// value whose tenth falls outside 0 to 30 makes the spinner throw.
        /// </summary>
        public float MaxO2
        {
            get
            {
                return ((float)nudO2Max.Value) * 10.0F;
            }

            set
            {
                nudO2Max.Value = (decimal)(value / 10.0F);
            }
        }

        public float MinO2
        {
            get     {
                return ((float)nudO2Min.Value) * 10.0F;    }
            set
            {
                nudO2Min.Value = (decimal)(value / 10.0F);
            }
        }

        /// <summary>
        /// Works in tenths of a PPM: setting 50 shows 5.0. The spinner stops at 15.0, so 150 is the
        /// highest value accepted.
        /// </summary>
        public float MaxCO
        {
            get
            {
                return ((float)nudCOMax.Value) * 10.0F;
            }

            set
            {
                nudCOMax.Value = (decimal)(value / 10.0F);
            }
        }

        /// <summary>
        /// Not scaled: PPM passes straight through, from 0 to 1800, and the spinner shows whole
        /// numbers.
        /// </summary>
        public float MaxCO2
        {
            get
            {
                return (float)nudCO2Max.Value;
            }

            set
            {
                nudCO2Max.Value = (decimal)value;
            }
        }

        /// <summary>
        /// Works in tenths of a degree: setting -100 shows -10.0 °C, and the accepted range is -650
        /// to 100.
        /// </summary>
        public float MaxDew
        {
            get
            {
                return ((float)nudDewMax.Value) * 10.0F;
            }

            set
            {
                nudDewMax.Value = (decimal)(value / 10.0F);
            }
        }

        /// <summary>
        /// Uses the same tenths scale as MaxDew: setting 50 shows 5.0, which the form labels as
        /// degrees below ambient.
        /// </summary>
        public float MinDew
        {
            get
            {
                return ((float)nudDewMin.Value) * 10.0F;
            }

            set
            {
                nudDewMin.Value = (decimal)(value / 10.0F);
            }
        }

        #endregion Properties
    }
}
