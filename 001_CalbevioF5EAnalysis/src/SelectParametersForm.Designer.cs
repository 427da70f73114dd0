namespace Calbevio.F5E_Analysis
{
    partial class SelectParametersForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose( bool disposing )
        {
            if ( disposing && ( components != null ) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( SelectParametersForm ) );
            this.btnDone = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.cbMinAmbTemp = new System.Windows.Forms.CheckBox();
            this.cbAveAmbTemp = new System.Windows.Forms.CheckBox();
            this.cbMaxAmbTemp = new System.Windows.Forms.CheckBox();
            this.cbMinAirTemp = new System.Windows.Forms.CheckBox();
            this.cbAveAirTemp = new System.Windows.Forms.CheckBox();
            this.cbMaxAirTemp = new System.Windows.Forms.CheckBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.cbMinDew = new System.Windows.Forms.CheckBox();
            this.cbAveDew = new System.Windows.Forms.CheckBox();
            this.cbMaxDew = new System.Windows.Forms.CheckBox();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.cbMinO2 = new System.Windows.Forms.CheckBox();
            this.cbAveO2 = new System.Windows.Forms.CheckBox();
            this.cbMaxO2 = new System.Windows.Forms.CheckBox();
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.cbMinBar = new System.Windows.Forms.CheckBox();
            this.cbAveBar = new System.Windows.Forms.CheckBox();
            this.cbMaxBar = new System.Windows.Forms.CheckBox();
            this.groupBox5 = new System.Windows.Forms.GroupBox();
            this.cbMinCO2 = new System.Windows.Forms.CheckBox();
            this.cbAveCO2 = new System.Windows.Forms.CheckBox();
            this.cbMaxCO2 = new System.Windows.Forms.CheckBox();
            this.groupBox6 = new System.Windows.Forms.GroupBox();
            this.cbMinCO = new System.Windows.Forms.CheckBox();
            this.cbAveCO = new System.Windows.Forms.CheckBox();
            this.cbMaxCO = new System.Windows.Forms.CheckBox();
            this.groupBox7 = new System.Windows.Forms.GroupBox();
            this.cbMinExt2 = new System.Windows.Forms.CheckBox();
            this.cbAveExt2 = new System.Windows.Forms.CheckBox();
            this.cbMaxExt2 = new System.Windows.Forms.CheckBox();
            this.cbMinExt1 = new System.Windows.Forms.CheckBox();
            this.cbAveExt1 = new System.Windows.Forms.CheckBox();
            this.cbMaxExt1 = new System.Windows.Forms.CheckBox();
            this.groupBox1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.groupBox4.SuspendLayout();
            this.groupBox5.SuspendLayout();
            this.groupBox6.SuspendLayout();
            this.groupBox7.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnDone
            // 
            this.btnDone.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnDone.Location = new System.Drawing.Point( 94, 423 );
            this.btnDone.Name = "btnDone";
            this.btnDone.Size = new System.Drawing.Size( 50, 23 );
            this.btnDone.TabIndex = 18;
            this.btnDone.Text = "Done";
            this.btnDone.UseVisualStyleBackColor = true;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add( this.cbMinAmbTemp );
            this.groupBox1.Controls.Add( this.cbAveAmbTemp );
            this.groupBox1.Controls.Add( this.cbMaxAmbTemp );
            this.groupBox1.Controls.Add( this.cbMinAirTemp );
            this.groupBox1.Controls.Add( this.cbAveAirTemp );
            this.groupBox1.Controls.Add( this.cbMaxAirTemp );
            this.groupBox1.Location = new System.Drawing.Point( 12, 12 );
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size( 200, 161 );
            this.groupBox1.TabIndex = 19;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Frame 1";
            // 
            // cbMinAmbTemp
            // 
            this.cbMinAmbTemp.AutoSize = true;
            this.cbMinAmbTemp.Location = new System.Drawing.Point( 21, 132 );
            this.cbMinAmbTemp.Name = "cbMinAmbTemp";
            this.cbMinAmbTemp.Size = new System.Drawing.Size( 138, 17 );
            this.cbMinAmbTemp.TabIndex = 5;
            this.cbMinAmbTemp.Text = "Minimum Ambient Temp";
            this.cbMinAmbTemp.UseVisualStyleBackColor = true;
            this.cbMinAmbTemp.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbAveAmbTemp
            // 
            this.cbAveAmbTemp.AutoSize = true;
            this.cbAveAmbTemp.Location = new System.Drawing.Point( 21, 109 );
            this.cbAveAmbTemp.Name = "cbAveAmbTemp";
            this.cbAveAmbTemp.Size = new System.Drawing.Size( 137, 17 );
            this.cbAveAmbTemp.TabIndex = 4;
            this.cbAveAmbTemp.Text = "Average Ambient Temp";
            this.cbAveAmbTemp.UseVisualStyleBackColor = true;
            this.cbAveAmbTemp.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbMaxAmbTemp
            // 
            this.cbMaxAmbTemp.AutoSize = true;
            this.cbMaxAmbTemp.Location = new System.Drawing.Point( 21, 86 );
            this.cbMaxAmbTemp.Name = "cbMaxAmbTemp";
            this.cbMaxAmbTemp.Size = new System.Drawing.Size( 141, 17 );
            this.cbMaxAmbTemp.TabIndex = 3;
            this.cbMaxAmbTemp.Text = "Maximum Ambient Temp";
            this.cbMaxAmbTemp.UseVisualStyleBackColor = true;
            this.cbMaxAmbTemp.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbMinAirTemp
            // 
            this.cbMinAirTemp.AutoSize = true;
            this.cbMinAirTemp.Location = new System.Drawing.Point( 21, 63 );
            this.cbMinAirTemp.Name = "cbMinAirTemp";
            this.cbMinAirTemp.Size = new System.Drawing.Size( 112, 17 );
            this.cbMinAirTemp.TabIndex = 2;
            this.cbMinAirTemp.Text = "Minimum Air Temp";
            this.cbMinAirTemp.UseVisualStyleBackColor = true;
            this.cbMinAirTemp.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbAveAirTemp
            // 
            this.cbAveAirTemp.AutoSize = true;
            this.cbAveAirTemp.Location = new System.Drawing.Point( 21, 40 );
            this.cbAveAirTemp.Name = "cbAveAirTemp";
            this.cbAveAirTemp.Size = new System.Drawing.Size( 111, 17 );
            this.cbAveAirTemp.TabIndex = 1;
            this.cbAveAirTemp.Text = "Average Air Temp";
            this.cbAveAirTemp.UseVisualStyleBackColor = true;
            this.cbAveAirTemp.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbMaxAirTemp
            // 
            this.cbMaxAirTemp.AutoSize = true;
            this.cbMaxAirTemp.Location = new System.Drawing.Point( 21, 19 );
            this.cbMaxAirTemp.Name = "cbMaxAirTemp";
            this.cbMaxAirTemp.Size = new System.Drawing.Size( 115, 17 );
            this.cbMaxAirTemp.TabIndex = 0;
            this.cbMaxAirTemp.Text = "Maximum Air Temp";
            this.cbMaxAirTemp.UseVisualStyleBackColor = true;
            this.cbMaxAirTemp.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add( this.cbMinDew );
            this.groupBox2.Controls.Add( this.cbAveDew );
            this.groupBox2.Controls.Add( this.cbMaxDew );
            this.groupBox2.Location = new System.Drawing.Point( 12, 179 );
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size( 200, 97 );
            this.groupBox2.TabIndex = 20;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Frame 2";
            // 
            // cbMinDew
            // 
            this.cbMinDew.AutoSize = true;
            this.cbMinDew.Location = new System.Drawing.Point( 21, 66 );
            this.cbMinDew.Name = "cbMinDew";
            this.cbMinDew.Size = new System.Drawing.Size( 125, 17 );
            this.cbMinDew.TabIndex = 5;
            this.cbMinDew.Text = "Minimum Dew / H2O";
            this.cbMinDew.UseVisualStyleBackColor = true;
            this.cbMinDew.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbAveDew
            // 
            this.cbAveDew.AutoSize = true;
            this.cbAveDew.Location = new System.Drawing.Point( 21, 43 );
            this.cbAveDew.Name = "cbAveDew";
            this.cbAveDew.Size = new System.Drawing.Size( 124, 17 );
            this.cbAveDew.TabIndex = 4;
            this.cbAveDew.Text = "Average Dew / H2O";
            this.cbAveDew.UseVisualStyleBackColor = true;
            this.cbAveDew.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbMaxDew
            // 
            this.cbMaxDew.AutoSize = true;
            this.cbMaxDew.Location = new System.Drawing.Point( 21, 22 );
            this.cbMaxDew.Name = "cbMaxDew";
            this.cbMaxDew.Size = new System.Drawing.Size( 128, 17 );
            this.cbMaxDew.TabIndex = 3;
            this.cbMaxDew.Text = "Maximum Dew / H2O";
            this.cbMaxDew.UseVisualStyleBackColor = true;
            this.cbMaxDew.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add( this.cbMinO2 );
            this.groupBox3.Controls.Add( this.cbAveO2 );
            this.groupBox3.Controls.Add( this.cbMaxO2 );
            this.groupBox3.Location = new System.Drawing.Point( 12, 282 );
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size( 200, 91 );
            this.groupBox3.TabIndex = 21;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "Frame 3";
            // 
            // cbMinO2
            // 
            this.cbMinO2.AutoSize = true;
            this.cbMinO2.Location = new System.Drawing.Point( 21, 63 );
            this.cbMinO2.Name = "cbMinO2";
            this.cbMinO2.Size = new System.Drawing.Size( 84, 17 );
            this.cbMinO2.TabIndex = 8;
            this.cbMinO2.Text = "Minimum O2";
            this.cbMinO2.UseVisualStyleBackColor = true;
            this.cbMinO2.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbAveO2
            // 
            this.cbAveO2.AutoSize = true;
            this.cbAveO2.Location = new System.Drawing.Point( 21, 40 );
            this.cbAveO2.Name = "cbAveO2";
            this.cbAveO2.Size = new System.Drawing.Size( 83, 17 );
            this.cbAveO2.TabIndex = 7;
            this.cbAveO2.Text = "Average O2";
            this.cbAveO2.UseVisualStyleBackColor = true;
            this.cbAveO2.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbMaxO2
            // 
            this.cbMaxO2.AutoSize = true;
            this.cbMaxO2.Location = new System.Drawing.Point( 21, 19 );
            this.cbMaxO2.Name = "cbMaxO2";
            this.cbMaxO2.Size = new System.Drawing.Size( 87, 17 );
            this.cbMaxO2.TabIndex = 6;
            this.cbMaxO2.Text = "Maximum O2";
            this.cbMaxO2.UseVisualStyleBackColor = true;
            this.cbMaxO2.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // groupBox4
            // 
            this.groupBox4.Controls.Add( this.cbMinBar );
            this.groupBox4.Controls.Add( this.cbAveBar );
            this.groupBox4.Controls.Add( this.cbMaxBar );
            this.groupBox4.Location = new System.Drawing.Point( 232, 19 );
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Size = new System.Drawing.Size( 197, 93 );
            this.groupBox4.TabIndex = 22;
            this.groupBox4.TabStop = false;
            this.groupBox4.Text = "Frame 4";
            // 
            // cbMinBar
            // 
            this.cbMinBar.AutoSize = true;
            this.cbMinBar.Location = new System.Drawing.Point( 21, 63 );
            this.cbMinBar.Name = "cbMinBar";
            this.cbMinBar.Size = new System.Drawing.Size( 86, 17 );
            this.cbMinBar.TabIndex = 8;
            this.cbMinBar.Text = "Minimum Bar";
            this.cbMinBar.UseVisualStyleBackColor = true;
            this.cbMinBar.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbAveBar
            // 
            this.cbAveBar.AutoSize = true;
            this.cbAveBar.Location = new System.Drawing.Point( 21, 40 );
            this.cbAveBar.Name = "cbAveBar";
            this.cbAveBar.Size = new System.Drawing.Size( 85, 17 );
            this.cbAveBar.TabIndex = 7;
            this.cbAveBar.Text = "Average Bar";
            this.cbAveBar.UseVisualStyleBackColor = true;
            this.cbAveBar.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbMaxBar
            // 
            this.cbMaxBar.AutoSize = true;
            this.cbMaxBar.Location = new System.Drawing.Point( 21, 19 );
            this.cbMaxBar.Name = "cbMaxBar";
            this.cbMaxBar.Size = new System.Drawing.Size( 89, 17 );
            this.cbMaxBar.TabIndex = 6;
            this.cbMaxBar.Text = "Maximum Bar";
            this.cbMaxBar.UseVisualStyleBackColor = true;
            this.cbMaxBar.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // groupBox5
            // 
            this.groupBox5.Controls.Add( this.cbMinCO2 );
            this.groupBox5.Controls.Add( this.cbAveCO2 );
            this.groupBox5.Controls.Add( this.cbMaxCO2 );
            this.groupBox5.Location = new System.Drawing.Point( 232, 118 );
            this.groupBox5.Name = "groupBox5";
            this.groupBox5.Size = new System.Drawing.Size( 197, 93 );
            this.groupBox5.TabIndex = 23;
            this.groupBox5.TabStop = false;
            this.groupBox5.Text = "Frame 5";
            // 
            // cbMinCO2
            // 
            this.cbMinCO2.AutoSize = true;
            this.cbMinCO2.Location = new System.Drawing.Point( 21, 63 );
            this.cbMinCO2.Name = "cbMinCO2";
            this.cbMinCO2.Size = new System.Drawing.Size( 91, 17 );
            this.cbMinCO2.TabIndex = 8;
            this.cbMinCO2.Text = "Minimum CO2";
            this.cbMinCO2.UseVisualStyleBackColor = true;
            this.cbMinCO2.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbAveCO2
            // 
            this.cbAveCO2.AutoSize = true;
            this.cbAveCO2.Location = new System.Drawing.Point( 21, 40 );
            this.cbAveCO2.Name = "cbAveCO2";
            this.cbAveCO2.Size = new System.Drawing.Size( 90, 17 );
            this.cbAveCO2.TabIndex = 7;
            this.cbAveCO2.Text = "Average CO2";
            this.cbAveCO2.UseVisualStyleBackColor = true;
            this.cbAveCO2.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbMaxCO2
            // 
            this.cbMaxCO2.AutoSize = true;
            this.cbMaxCO2.Location = new System.Drawing.Point( 21, 19 );
            this.cbMaxCO2.Name = "cbMaxCO2";
            this.cbMaxCO2.Size = new System.Drawing.Size( 94, 17 );
            this.cbMaxCO2.TabIndex = 6;
            this.cbMaxCO2.Text = "Maximum CO2";
            this.cbMaxCO2.UseVisualStyleBackColor = true;
            this.cbMaxCO2.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // groupBox6
            // 
            this.groupBox6.Controls.Add( this.cbMinCO );
            this.groupBox6.Controls.Add( this.cbAveCO );
            this.groupBox6.Controls.Add( this.cbMaxCO );
            this.groupBox6.Location = new System.Drawing.Point( 232, 217 );
            this.groupBox6.Name = "groupBox6";
            this.groupBox6.Size = new System.Drawing.Size( 197, 93 );
            this.groupBox6.TabIndex = 24;
            this.groupBox6.TabStop = false;
            this.groupBox6.Text = "Frame 6";
            // 
            // cbMinCO
            // 
            this.cbMinCO.AutoSize = true;
            this.cbMinCO.Location = new System.Drawing.Point( 21, 63 );
            this.cbMinCO.Name = "cbMinCO";
            this.cbMinCO.Size = new System.Drawing.Size( 85, 17 );
            this.cbMinCO.TabIndex = 8;
            this.cbMinCO.Text = "Minimum CO";
            this.cbMinCO.UseVisualStyleBackColor = true;
            this.cbMinCO.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbAveCO
            // 
            this.cbAveCO.AutoSize = true;
            this.cbAveCO.Location = new System.Drawing.Point( 21, 40 );
            this.cbAveCO.Name = "cbAveCO";
            this.cbAveCO.Size = new System.Drawing.Size( 84, 17 );
            this.cbAveCO.TabIndex = 7;
            this.cbAveCO.Text = "Average CO";
            this.cbAveCO.UseVisualStyleBackColor = true;
            this.cbAveCO.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbMaxCO
            // 
            this.cbMaxCO.AutoSize = true;
            this.cbMaxCO.Location = new System.Drawing.Point( 21, 19 );
            this.cbMaxCO.Name = "cbMaxCO";
            this.cbMaxCO.Size = new System.Drawing.Size( 88, 17 );
            this.cbMaxCO.TabIndex = 6;
            this.cbMaxCO.Text = "Maximum CO";
            this.cbMaxCO.UseVisualStyleBackColor = true;
            this.cbMaxCO.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // groupBox7
            // 
            this.groupBox7.Controls.Add( this.cbMinExt2 );
            this.groupBox7.Controls.Add( this.cbAveExt2 );
            this.groupBox7.Controls.Add( this.cbMaxExt2 );
            this.groupBox7.Controls.Add( this.cbMinExt1 );
            this.groupBox7.Controls.Add( this.cbAveExt1 );
            this.groupBox7.Controls.Add( this.cbMaxExt1 );
            this.groupBox7.Location = new System.Drawing.Point( 232, 316 );
            this.groupBox7.Name = "groupBox7";
            this.groupBox7.Size = new System.Drawing.Size( 197, 163 );
            this.groupBox7.TabIndex = 25;
            this.groupBox7.TabStop = false;
            this.groupBox7.Text = "Frame 7";
            // 
            // cbMinExt2
            // 
            this.cbMinExt2.AutoSize = true;
            this.cbMinExt2.Location = new System.Drawing.Point( 21, 130 );
            this.cbMinExt2.Name = "cbMinExt2";
            this.cbMinExt2.Size = new System.Drawing.Size( 91, 17 );
            this.cbMinExt2.TabIndex = 11;
            this.cbMinExt2.Text = "Minimum Ext2";
            this.cbMinExt2.UseVisualStyleBackColor = true;
            this.cbMinExt2.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbAveExt2
            // 
            this.cbAveExt2.AutoSize = true;
            this.cbAveExt2.Location = new System.Drawing.Point( 21, 107 );
            this.cbAveExt2.Name = "cbAveExt2";
            this.cbAveExt2.Size = new System.Drawing.Size( 90, 17 );
            this.cbAveExt2.TabIndex = 10;
            this.cbAveExt2.Text = "Average Ext2";
            this.cbAveExt2.UseVisualStyleBackColor = true;
            this.cbAveExt2.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbMaxExt2
            // 
            this.cbMaxExt2.AutoSize = true;
            this.cbMaxExt2.Location = new System.Drawing.Point( 21, 86 );
            this.cbMaxExt2.Name = "cbMaxExt2";
            this.cbMaxExt2.Size = new System.Drawing.Size( 94, 17 );
            this.cbMaxExt2.TabIndex = 9;
            this.cbMaxExt2.Text = "Maximum Ext2";
            this.cbMaxExt2.UseVisualStyleBackColor = true;
            this.cbMaxExt2.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbMinExt1
            // 
            this.cbMinExt1.AutoSize = true;
            this.cbMinExt1.Location = new System.Drawing.Point( 21, 63 );
            this.cbMinExt1.Name = "cbMinExt1";
            this.cbMinExt1.Size = new System.Drawing.Size( 91, 17 );
            this.cbMinExt1.TabIndex = 8;
            this.cbMinExt1.Text = "Minimum Ext1";
            this.cbMinExt1.UseVisualStyleBackColor = true;
            this.cbMinExt1.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbAveExt1
            // 
            this.cbAveExt1.AutoSize = true;
            this.cbAveExt1.Location = new System.Drawing.Point( 21, 40 );
            this.cbAveExt1.Name = "cbAveExt1";
            this.cbAveExt1.Size = new System.Drawing.Size( 90, 17 );
            this.cbAveExt1.TabIndex = 7;
            this.cbAveExt1.Text = "Average Ext1";
            this.cbAveExt1.UseVisualStyleBackColor = true;
            this.cbAveExt1.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // cbMaxExt1
            // 
            this.cbMaxExt1.AutoSize = true;
            this.cbMaxExt1.Location = new System.Drawing.Point( 21, 19 );
            this.cbMaxExt1.Name = "cbMaxExt1";
            this.cbMaxExt1.Size = new System.Drawing.Size( 94, 17 );
            this.cbMaxExt1.TabIndex = 6;
            this.cbMaxExt1.Text = "Maximum Ext1";
            this.cbMaxExt1.UseVisualStyleBackColor = true;
            this.cbMaxExt1.Click += new System.EventHandler( this.UpdateSelected );
            // 
            // SelectParametersForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size( 443, 490 );
            this.ControlBox = false;
            this.Controls.Add( this.groupBox7 );
            this.Controls.Add( this.groupBox6 );
            this.Controls.Add( this.groupBox5 );
            this.Controls.Add( this.groupBox4 );
            this.Controls.Add( this.groupBox3 );
            this.Controls.Add( this.groupBox2 );
            this.Controls.Add( this.groupBox1 );
            this.Controls.Add( this.btnDone );
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ( (System.Drawing.Icon)( resources.GetObject( "$this.Icon" ) ) );
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SelectParametersForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Select Parameters To Display";
            this.groupBox1.ResumeLayout( false );
            this.groupBox1.PerformLayout();
            this.groupBox2.ResumeLayout( false );
            this.groupBox2.PerformLayout();
            this.groupBox3.ResumeLayout( false );
            this.groupBox3.PerformLayout();
            this.groupBox4.ResumeLayout( false );
            this.groupBox4.PerformLayout();
            this.groupBox5.ResumeLayout( false );
            this.groupBox5.PerformLayout();
            this.groupBox6.ResumeLayout( false );
            this.groupBox6.PerformLayout();
            this.groupBox7.ResumeLayout( false );
            this.groupBox7.PerformLayout();
            this.ResumeLayout( false );
        }

        #endregion

        private System.Windows.Forms.Button btnDone;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.CheckBox cbMinAmbTemp;
        private System.Windows.Forms.CheckBox cbAveAmbTemp;
        private System.Windows.Forms.CheckBox cbMaxAmbTemp;
        private System.Windows.Forms.CheckBox cbMinAirTemp;
        private System.Windows.Forms.CheckBox cbAveAirTemp;
        private System.Windows.Forms.CheckBox cbMaxAirTemp;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.CheckBox cbMinDew;
        private System.Windows.Forms.CheckBox cbAveDew;
        private System.Windows.Forms.CheckBox cbMaxDew;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.CheckBox cbMinO2;
        private System.Windows.Forms.CheckBox cbAveO2;
        private System.Windows.Forms.CheckBox cbMaxO2;
        private System.Windows.Forms.GroupBox groupBox4;
        private System.Windows.Forms.CheckBox cbMinBar;
        private System.Windows.Forms.CheckBox cbAveBar;
        private System.Windows.Forms.CheckBox cbMaxBar;
        private System.Windows.Forms.GroupBox groupBox5;
        private System.Windows.Forms.CheckBox cbMinCO2;
        private System.Windows.Forms.CheckBox cbAveCO2;
        private System.Windows.Forms.CheckBox cbMaxCO2;
        private System.Windows.Forms.GroupBox groupBox6;
        private System.Windows.Forms.CheckBox cbMinCO;
        private System.Windows.Forms.CheckBox cbAveCO;
        private System.Windows.Forms.CheckBox cbMaxCO;
        private System.Windows.Forms.GroupBox groupBox7;
        private System.Windows.Forms.CheckBox cbMinExt1;
        private System.Windows.Forms.CheckBox cbAveExt1;
        private System.Windows.Forms.CheckBox cbMaxExt1;
        private System.Windows.Forms.CheckBox cbMinExt2;
        private System.Windows.Forms.CheckBox cbAveExt2;
        private System.Windows.Forms.CheckBox cbMaxExt2;
    }
}
