/*
 * Loads one sensor data file, builds the parameter sets that describe its channels, and shows the
 * readings in a graph docked inside this form. The constructor opens the file through OpenFile,
 * which asks the FileManager to read the header, calls CreateParamSets to build one graph set and
 * five per-device point sets, then hands those sets, their DataStores and the graph to the
 * FileManager to fill. The owning main form supplies colours, limits, decimals, units and
 * spreadsheet show flags. ApplyLimits later re-reads those settings and pushes them into the same
 * parameter objects. Printing, the spreadsheet view and trace smoothing all work on the data
 * loaded at construction.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using System.Globalization;

namespace Calbevio.F5E_Analysis
{
    /// <summary>
    /// Form that holds one opened file's parameter sets and data stores and displays them; most
    /// members cast mainParentForm to MainForm, so the owner passed to the constructor must be a
    /// MainForm or those casts throw InvalidCastException.
    /// </summary>
    public class DisplayForm : System.Windows.Forms.Form
    {

		#region Data members

		/// <summary>
		/// Culture built in the constructor for "en-GB" with user overrides allowed (the second
		/// CultureInfo argument is true).
		/// </summary>
		private IFormatProvider culture;

        private Object mainParentForm;  // the main form object that "owns" this display form
        private string fileName;        // the passed file name
        private string filePath;
        /// <summary>
        /// Starts true and is cleared only when OpenFile fails during construction, so a caller can
        /// check OpenFileOk after creating the form.
        /// </summary>
        private bool openFileOk = true;

        /// <summary>
        /// Created in the constructor with the owner form; OpenFile gives it the parameter sets,
        /// stores, graph and loading form before it reads, and ApplyLimits asks it to recheck
        /// failures.
        /// </summary>
        private FileManager fm;
        private ParameterSet graphParameters;       // graph data parameters
        private ParameterSet[] pointParameters;     // spectra data parameters (possibly 5 devices)
        private DataStore dataStoreGraph;           // graph data storage
        /// <summary>
        /// Five stores, one per entry of pointParameters and built from it, so index n of both
        /// arrays refers to the same device.
        /// </summary>
        private DataStore[] dataStorePoints;        // spectra points storage
        /// <summary>
        /// Graph control created in the constructor and docked into panelGraph; it receives
        /// graphParameters and dataStoreGraph once the file is read.
        /// </summary>
        private Graph dataGraph;                    // the main data graph object

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel panelGraph;
        private System.Windows.Forms.StatusStrip statusStrip;
        private System.Windows.Forms.ToolStripStatusLabel statusBarPanel1;

        #endregion

        public delegate void LoggingCompleteHandler(object sender);

        #region Form housekeeping

        /// <summary>
        /// Builds the form and opens FileName at once. The steps run in a fixed order: designer
        /// set-up creates panelGraph, the graph is created and coloured, and only then is the file
        /// read, because OpenFile fills and attaches to dataGraph.
        /// </summary>
        public DisplayForm(Object MainParentForm, string FileName)
        {
            // Set only when the user agrees to rename an imported "data.csv"; OpenFile then
            // renames the file after its date range.
            bool changeName = false;
            //required for Winform deisgner support
            InitializeComponent();

			culture = new CultureInfo("en-GB", true);

            this.mainParentForm = MainParentForm;
            // Needs mainParentForm to be assigned on the line above.
            this.fm = new FileManager(this.mainParentForm);

            // flicker prevention
            this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            this.SetStyle(ControlStyles.UserPaint, true);
            this.SetStyle(ControlStyles.DoubleBuffer, true);

            // decompose filepath to filename and path elements
            this.fileName = Path.GetFileName(FileName);
            // The path is split here and rejoined with a backslash wherever the file is touched,
            // in OpenFile and in the spreadsheet form's arguments.
            this.filePath = Path.GetDirectoryName(FileName);
            // Temporary title; OpenFile replaces it with the name plus " (ReadOnly)", and with the
            // new name if a rename succeeds.
            this.Text = fileName;

            // create graph object and add it to the panel on this form
            dataGraph = new Graph();
            // Must follow InitializeComponent, which creates panelGraph.
            panelGraph.Controls.Add(dataGraph);
            // Fill docking makes the graph take the whole panel and follow its resizing.
            dataGraph.Dock = DockStyle.Fill;
            dataGraph.Cursor = Cursors.Cross;
            // Called after the graph exists because UpdateColours writes straight to dataGraph.
            UpdateColours();

            // Exact, case-sensitive match on the bare file name, so a name such as "Data.csv" is
            // not offered the rename.
            if (fileName == "data.csv")
            {
                DialogResult res = MessageBox.Show("Do you want to rename the imported file?", "Rename imported file?",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (res == DialogResult.Yes) changeName = true;
            }

            // A failed open leaves openFileOk false for the caller before the form is closed.
            if (OpenFile(changeName) == false)
            {
                openFileOk = false;
                this.Close();   // not the best way to do this but it works
            }
        }

        /// <summary>
        /// Disposes the designer container when disposing is true; the base form then disposes its
        /// controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Designer-managed layout: size, position and text for the form, panel and status strip
        /// come from the resource file, and FormClosed is wired to DisplayForm_FormClosed here.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DisplayForm));
            this.panelGraph = new System.Windows.Forms.Panel();
            this.statusStrip = new System.Windows.Forms.StatusStrip();
            this.statusBarPanel1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.statusStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelGraph
            // 
            this.panelGraph.BackColor = System.Drawing.Color.Transparent;
            this.panelGraph.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.panelGraph, "panelGraph");
            this.panelGraph.Name = "panelGraph";
            // 
            // statusStrip
            // 
            this.statusStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.statusBarPanel1});
            resources.ApplyResources(this.statusStrip, "statusStrip");
            this.statusStrip.Name = "statusStrip";
            // 
            // statusBarPanel1
            // 
            this.statusBarPanel1.Name = "statusBarPanel1";
            resources.ApplyResources(this.statusBarPanel1, "statusBarPanel1");
            // 
            // DisplayForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panelGraph);
            this.Controls.Add(this.statusStrip);
            this.Name = "DisplayForm";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.DisplayForm_FormClosed);
            this.statusStrip.ResumeLayout(false);
            this.statusStrip.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        // refresh graph colours
        public void UpdateColours()
        {
            // Copies the six trace colours from the main form, bracketed by one
            // BeginUpdate/EndUpdate pair on the graph; call again after the owner's colours
            // change.
            dataGraph.BeginUpdate();
            dataGraph.ColorForTrace1 = ((MainForm)mainParentForm).ColorForTrace1;
            dataGraph.ColorForTrace2 = ((MainForm)mainParentForm).ColorForTrace2;
            dataGraph.ColorForTrace3 = ((MainForm)mainParentForm).ColorForTrace3;
            dataGraph.ColorForTrace4 = ((MainForm)mainParentForm).ColorForTrace4;
            dataGraph.ColorForTrace5 = ((MainForm)mainParentForm).ColorForTrace5;
            dataGraph.ColorForTrace6 = ((MainForm)mainParentForm).ColorForTrace6;
            dataGraph.EndUpdate();
        }

        #region Printing

        // Print graph
        public void PrintPage(PrintPageEventArgs e)
        {
            // Builds two header lines and a footer on the graph and then lets the graph draw the
            // page into the supplied print arguments.
            string header1 = "F6100 Safe-Air Monitor Readings";
            // fileName is already a bare name, so GetFileName leaves it unchanged.
            string header2 = "File: " + Path.GetFileName(fileName);
            header2 = header2 + " - (printed: " + DateTime.Now.ToString("dd MMM yyyy") + ")";

            // Adds the chosen limits standard to the first header; values 1 to 7 map to named
            // standards and any other value, including 0, prints as custom limits.
            switch (((MainForm)mainParentForm).SelectedStandard)
            {
                case 1: header1 = header1 + " (BS EN12021)"; break;
                case 2: header1 = header1 + " (EN12021)"; break;
                case 3: header1 = header1 + " (CGA G7.1)"; break;
                case 4: header1 = header1 + " (CSA Z180.1)"; break;
                case 5: header1 = header1 + " (AS/NZS 1715)"; break;
                case 6: header1 = header1 + " (AS/NZS 2299.1)"; break;
                case 7: header1 = header1 + " (HTM 02-01 med & Surg Air)"; break;
                default: header1 = header1 + " (Custom Limits)"; break;
            }

            // The headers and footer stay set on the graph after printing, since nothing here
            // clears them.
            dataGraph.Header1 = header1;
            dataGraph.Header2 = header2;
            dataGraph.Footer = "www.safeair-monitors.example";
            // Only one page is handled here; whether more pages follow depends on what the graph
            // sets in the event arguments.
            dataGraph.PrintPage(e);
        }

        #endregion

        #region Spreadsheet

        // Initiate csv Spreadsheet
        public void ShowSpreadsheet()
        {
            // The spreadsheet form gets the same parameter set and store objects this form holds,
            // together with the current file path and name, so a name changed by a rename is the
            // one it sees.
            SpreadsheetForm mdi_SS = new SpreadsheetForm(mainParentForm,
                                                            graphParameters, pointParameters, 
                                                            dataStoreGraph, dataStorePoints, 
                                                            filePath, fileName);
            // Only exceptions raised while the modal dialog runs are caught here; an exception
            // from the SpreadsheetForm constructor above propagates to the caller.
            try
            {
                mdi_SS.ShowDialog();
            }
            catch (System.Exception e)
            {
                MessageBox.Show("Error creating spreadsheet (" + e.Message + ") - please report this problem");
            }
            // Drops the reference after the modal dialog has returned.
            mdi_SS = null;
        }

        #endregion

        /// <summary>
        /// Passes the smoothing choice straight to the graph.
        /// </summary>
        internal void SetSmoothTraces(bool Smooth)
        {
            dataGraph.SmoothTraces = Smooth;
        }

        #region F5E data file handling

        /// <summary>
        /// Create graph parameter sets for this function
        /// </summary>
        /// <param name="MilligramWaterFile">True if the file holds water content in mg/m3, otherwise dew point</param>
        private void CreateParamSets(string ext1Name, string ext2Name, bool MilligramWaterFile)
        {
            // init graph parameter sets
            graphParameters = new ParameterSet();

            // init point parameter sets
            pointParameters = new ParameterSet[5];
            // Replaces any previous point sets, so calling CreateParamSets again starts from five
            // empty sets.
            for (int i = 0; i < 5; ++i) pointParameters[i] = new ParameterSet();

            //============================================================================================
            //               ID     Name,                 Max,  Min, Dp, Units, Av,      ShowFlag,                  mqa
            //============================================================================================
            graphParameters.AddParameter(new Parameter(0,  "Minimum Air Temp",     100, 0,   0, "°C",    false, ((MainForm)mainParentForm).SS_ShowMinAirTemp, 0));
            // IDs 0 to 20 are added in order, so each parameter's ID equals its position and the
            // numeric indexes used below and in ApplyLimits rely on this order being kept.
            graphParameters.AddParameter(new Parameter(1,  "Maximum Air Temp",     100, 0,   0, "°C",    false, ((MainForm)mainParentForm).SS_ShowMaxAirTemp, 0));
            graphParameters.AddParameter(new Parameter(2,  "Average Air Temp",     100, 0,   0, "°C",    true,  ((MainForm)mainParentForm).SS_ShowAveAirTemp, 0));
            graphParameters.AddParameter(new Parameter(3,  "Minimum Ambient Temp", 100, 0,   0, "°C",    false, ((MainForm)mainParentForm).SS_ShowMinAmbTemp, 0));
            graphParameters.AddParameter(new Parameter(4,  "Maximum Ambient Temp", 100, 0,   0, "°C",    false, ((MainForm)mainParentForm).SS_ShowMaxAmbTemp, 0));
            graphParameters.AddParameter(new Parameter(5,  "Average Ambient Temp", 100, 0,   0, "°C",    true,  ((MainForm)mainParentForm).SS_ShowAveAmbTemp, 0));

            // The water channel's units and range depend on the file type: mg/m3 files use 0 to 50
            // with limit MaxH2O, dew-point files use -80 to 10 °C with limit MaxDew.
            if (MilligramWaterFile == true)
            {
                // mg/m3 based file
                graphParameters.AddParameter(new Parameter(6,  "Minimum Dew / H2O",    50, 0, 1, "mg/m3", false, ((MainForm)mainParentForm).SS_ShowMinDewPoint, 1));
                graphParameters.AddParameter(new Parameter(7,  "Maximum Dew / H2O",    50, 0, 1, "mg/m3", false, ((MainForm)mainParentForm).SS_ShowMaxDewPoint, 1));
                graphParameters.AddParameter(new Parameter(8,  "Average Dew / H2O",    50, 0, 1, "mg/m3", true,  ((MainForm)mainParentForm).SS_ShowAveDewPoint, 1));
                // Limits are set after AddParameter because they are written through the indexer
                // onto parameters that already exist.
                graphParameters[6].LimitMax = ((MainForm)mainParentForm).MaxH2O;
                graphParameters[7].LimitMax = ((MainForm)mainParentForm).MaxH2O;
                graphParameters[8].LimitMax = ((MainForm)mainParentForm).MaxH2O;
            }
            else
            {
                // Dew temp based file (legacy)
                graphParameters.AddParameter(new Parameter(6,  "Minimum Dew / H2O",    10, -80, 1, "°C", false, ((MainForm)mainParentForm).SS_ShowMinDewPoint, 1));
                graphParameters.AddParameter(new Parameter(7,  "Maximum Dew / H2O",    10, -80, 1, "°C", false, ((MainForm)mainParentForm).SS_ShowMaxDewPoint, 1));
                graphParameters.AddParameter(new Parameter(8,  "Average Dew / H2O",    10, -80, 1, "°C", true,  ((MainForm)mainParentForm).SS_ShowAveDewPoint, 1));
                graphParameters[6].LimitMax = ((MainForm)mainParentForm).MaxDew;
                graphParameters[7].LimitMax = ((MainForm)mainParentForm).MaxDew;
                graphParameters[8].LimitMax = ((MainForm)mainParentForm).MaxDew;
            }
            // The last constructor argument is shared by each minimum/maximum/average triple: 0
            // temperatures, 1 water, 2 O2, 3 Bar, 4 CO2, 5 CO and 6 external sensors.
            graphParameters.AddParameter(new Parameter(9,  "Minimum O2",          25, 0, 1, "%",   false, ((MainForm)mainParentForm).SS_ShowMinO2, 2));
            graphParameters.AddParameter(new Parameter(10, "Maximum O2",          25, 0, 1, "%",   false, ((MainForm)mainParentForm).SS_ShowMaxO2, 2));
            graphParameters.AddParameter(new Parameter(11, "Average O2",          25, 0, 1, "%",   true,  ((MainForm)mainParentForm).SS_ShowAveO2, 2));
            graphParameters.AddParameter(new Parameter(12, "Minimum Bar",         10, 0, 1, "Bar", false, ((MainForm)mainParentForm).SS_ShowMinBar, 3));
            graphParameters.AddParameter(new Parameter(13, "Maximum Bar",         10, 0, 1, "Bar", false, ((MainForm)mainParentForm).SS_ShowMaxBar, 3));
            graphParameters.AddParameter(new Parameter(14, "Average Bar",         10, 0, 1, "Bar", true,  ((MainForm)mainParentForm).SS_ShowAveBar, 3));
            graphParameters.AddParameter(new Parameter(15, "Minimum CO2",       1000, 0, 0, "ppm", false, ((MainForm)mainParentForm).SS_ShowMinCO2, 4));
            graphParameters.AddParameter(new Parameter(16, "Maximum CO2",       1000, 0, 0, "ppm", false, ((MainForm)mainParentForm).SS_ShowMaxCO2, 4));
            graphParameters.AddParameter(new Parameter(17, "Average CO2",       1000, 0, 0, "ppm", true,  ((MainForm)mainParentForm).SS_ShowAveCO2, 4));
            graphParameters.AddParameter(new Parameter(18, "Minimum CO",          20, 0, 1, "ppm", false, ((MainForm)mainParentForm).SS_ShowMinCO, 5));
            graphParameters.AddParameter(new Parameter(19, "Maximum CO",          20, 0, 1, "ppm", false, ((MainForm)mainParentForm).SS_ShowMaxCO, 5));
            graphParameters.AddParameter(new Parameter(20, "Average CO",          20, 0, 1, "ppm", true,  ((MainForm)mainParentForm).SS_ShowAveCO, 5));
            // CO2 and CO get only an upper limit here; O2 below is the one built-in channel given
            // both an upper and a lower limit.
            graphParameters[15].LimitMax = ((MainForm)mainParentForm).MaxCO2;
            graphParameters[16].LimitMax = ((MainForm)mainParentForm).MaxCO2;
            graphParameters[17].LimitMax = ((MainForm)mainParentForm).MaxCO2;
            graphParameters[18].LimitMax = ((MainForm)mainParentForm).MaxCO;
            graphParameters[19].LimitMax = ((MainForm)mainParentForm).MaxCO;
            graphParameters[20].LimitMax = ((MainForm)mainParentForm).MaxCO;
			graphParameters[9].LimitMax = ((MainForm)mainParentForm).MaxO2;
			graphParameters[10].LimitMax = ((MainForm)mainParentForm).MaxO2;
			graphParameters[11].LimitMax = ((MainForm)mainParentForm).MaxO2;
			graphParameters[9].LimitMin = ((MainForm)mainParentForm).MinO2;
			graphParameters[10].LimitMin = ((MainForm)mainParentForm).MinO2;
			graphParameters[11].LimitMin = ((MainForm)mainParentForm).MinO2;

#region External sensor parameters

            // Counter of the last ID used; the first sensor added takes id + 1 to id + 3, so
            // sensor 1 gets 21 to 23.
            ushort id = 20;

            // Add in external sensor 1
            if (ext1Name != "")
            {
                // get units and params
                string units = ((MainForm)mainParentForm).Ext1Units;
                float vmax = ((MainForm)mainParentForm).Ext1Max;
                float vmin = ((MainForm)mainParentForm).Ext1Min;
                ushort dp = ((MainForm)mainParentForm).Ext1Decimals;

                // An empty name means the sensor is absent and its three parameters are not added,
                // which changes the total parameter count that ApplyLimits reads.
                graphParameters.AddParameter(new Parameter((ushort)(id + 1), "Minimum " + ext1Name + " (Ext1)", vmax, vmin, dp, units, false, ((MainForm)mainParentForm).SS_ShowMinExt1, 6));
                // The short name marks which sensor sits at position 21 when only one sensor is
                // present; ApplyLimits tests for "MinExt1" and "MinExt2".
                graphParameters[(id + 1)].ShortName = "MinExt1";
                graphParameters.AddParameter(new Parameter((ushort)(id + 2), "Maximum " + ext1Name + " (Ext1)", vmax, vmin, dp, units, false, ((MainForm)mainParentForm).SS_ShowMaxExt1, 6));
                graphParameters[(id + 2)].ShortName = "MaxExt1";
                graphParameters.AddParameter(new Parameter((ushort)(id + 3), "Average " + ext1Name + " (Ext1)", vmax, vmin, dp, units, true,  ((MainForm)mainParentForm).SS_ShowAveExt1, 6));
                graphParameters[(id + 3)].ShortName = "AveExt1";

                // Limits are only set when enabled; when a flag is off the parameter is left
                // without that limit here, while ApplyLimits disables it explicitly.
                if (((MainForm)mainParentForm).Ext1ShowUpperLimit)
                {
                    graphParameters[(id + 1)].LimitMax = ((MainForm)mainParentForm).Ext1UpperLimit;
                    graphParameters[(id + 2)].LimitMax = ((MainForm)mainParentForm).Ext1UpperLimit;
                    graphParameters[(id + 3)].LimitMax = ((MainForm)mainParentForm).Ext1UpperLimit;
                }
                if (((MainForm)mainParentForm).Ext1ShowLowerLimit)
                {
                    graphParameters[(id + 1)].LimitMin = ((MainForm)mainParentForm).Ext1LowerLimit;
                    graphParameters[(id + 2)].LimitMin = ((MainForm)mainParentForm).Ext1LowerLimit;
                    graphParameters[(id + 3)].LimitMin = ((MainForm)mainParentForm).Ext1LowerLimit;
                }
                // Moves the counter so sensor 2, if present, takes IDs 24 to 26; without sensor 1
                // the counter stays 20 and sensor 2 takes 21 to 23.
                id += 3;
            }

            // Add in external sensor 2
            if (ext2Name != "")
            {
                // get units and params
                string units = ((MainForm)mainParentForm).Ext2Units;
                float vmax = ((MainForm)mainParentForm).Ext2Max;
                float vmin = ((MainForm)mainParentForm).Ext2Min;
                ushort dp = ((MainForm)mainParentForm).Ext2Decimals;

                // Same layout as sensor 1 but using the Ext2 settings; the counter is not advanced
                // afterwards since no parameter follows.
                graphParameters.AddParameter(new Parameter((ushort)(id + 1), "Minimum " + ext2Name + " (Ext2)", vmax, vmin, dp, units, false, ((MainForm)mainParentForm).SS_ShowMinExt2, 6));
                graphParameters[(id + 1)].ShortName = "MinExt2";
                graphParameters.AddParameter(new Parameter((ushort)(id + 2), "Maximum " + ext2Name + " (Ext2)", vmax, vmin, dp, units, false, ((MainForm)mainParentForm).SS_ShowMaxExt2, 6));
                graphParameters[(id + 2)].ShortName = "MaxExt2";
                graphParameters.AddParameter(new Parameter((ushort)(id + 3), "Average " + ext2Name + " (Ext2)", vmax, vmin, dp, units, true,  ((MainForm)mainParentForm).SS_ShowAveExt2, 6));
                graphParameters[(id + 3)].ShortName = "AveExt2";

                if (((MainForm)mainParentForm).Ext2ShowUpperLimit)
                {
                    graphParameters[(id + 1)].LimitMax = ((MainForm)mainParentForm).Ext2UpperLimit;
                    graphParameters[(id + 2)].LimitMax = ((MainForm)mainParentForm).Ext2UpperLimit;
                    graphParameters[(id + 3)].LimitMax = ((MainForm)mainParentForm).Ext2UpperLimit;
                }
                if (((MainForm)mainParentForm).Ext2ShowLowerLimit)
                {
                    graphParameters[(id + 1)].LimitMin = ((MainForm)mainParentForm).Ext2LowerLimit;
                    graphParameters[(id + 2)].LimitMin = ((MainForm)mainParentForm).Ext2LowerLimit;
                    graphParameters[(id + 3)].LimitMin = ((MainForm)mainParentForm).Ext2LowerLimit;
                }
            }
#endregion // external sensor data

            //-------------------------------------------------------------------------------------------
            // Init point parameters. They share same params apart from the last one

			for (int df = 0; df < 5; ++df)
			{
				// All five point sets get the same 21 base parameters as the graph set, without
				// external sensors, so IDs 0 to 20 mean the same channel in every set.
				pointParameters[df].AddParameter(new Parameter(0, "Minimum Air Temp", 100, 0, 0, "°C", false, ((MainForm)mainParentForm).SS_ShowMinAirTemp, 0));
				pointParameters[df].AddParameter(new Parameter(1, "Maximum Air Temp", 100, 0, 0, "°C", false, ((MainForm)mainParentForm).SS_ShowMaxAirTemp, 0));
				pointParameters[df].AddParameter(new Parameter(2, "Average Air Temp", 100, 0, 0, "°C", true,  ((MainForm)mainParentForm).SS_ShowAveAirTemp, 0));
				pointParameters[df].AddParameter(new Parameter(3, "Minimum Ambient Temp", 100, 0, 0, "°C", false, ((MainForm)mainParentForm).SS_ShowMinAmbTemp, 0));
				pointParameters[df].AddParameter(new Parameter(4, "Maximum Ambient Temp", 100, 0, 0, "°C", false, ((MainForm)mainParentForm).SS_ShowMaxAmbTemp, 0));
				pointParameters[df].AddParameter(new Parameter(5, "Average Ambient Temp", 100, 0, 0, "°C", true,  ((MainForm)mainParentForm).SS_ShowAveAmbTemp, 0));
				// Uses the same file-type choice as the graph set, although the mg/m3 names here
				// drop the "Dew /" prefix.
				if (MilligramWaterFile == true)
				{
					pointParameters[df].AddParameter(new Parameter(6, "Minimum H2O", 50, 0, 1, "mg/m3", false, ((MainForm)mainParentForm).SS_ShowMinDewPoint, 1));
					pointParameters[df].AddParameter(new Parameter(7, "Maximum H2O", 50, 0, 1, "mg/m3", false, ((MainForm)mainParentForm).SS_ShowMaxDewPoint, 1));
					pointParameters[df].AddParameter(new Parameter(8, "Average H2O", 50, 0, 1, "mg/m3", true,  ((MainForm)mainParentForm).SS_ShowAveDewPoint, 1));
					pointParameters[df][6].LimitMax = ((MainForm)mainParentForm).MaxH2O;
					pointParameters[df][7].LimitMax = ((MainForm)mainParentForm).MaxH2O;
					pointParameters[df][8].LimitMax = ((MainForm)mainParentForm).MaxH2O;
				}
				else
				{
					pointParameters[df].AddParameter(new Parameter(6, "Minimum Dew / H2O", 10, -80, 1, "°C", false, ((MainForm)mainParentForm).SS_ShowMinDewPoint, 1));
					pointParameters[df].AddParameter(new Parameter(7, "Maximum Dew / H2O", 10, -80, 1, "°C", false, ((MainForm)mainParentForm).SS_ShowMaxDewPoint, 1));
					pointParameters[df].AddParameter(new Parameter(8, "Average Dew / H2O", 10, -80, 1, "°C", true,  ((MainForm)mainParentForm).SS_ShowAveDewPoint, 1));
					pointParameters[df][6].LimitMax = ((MainForm)mainParentForm).MaxDew;
					pointParameters[df][7].LimitMax = ((MainForm)mainParentForm).MaxDew;
					pointParameters[df][8].LimitMax = ((MainForm)mainParentForm).MaxDew;
				}
				pointParameters[df].AddParameter(new Parameter(9,  "Minimum O2", 25, 0, 1, "%", false, ((MainForm)mainParentForm).SS_ShowMinO2, 2));
				pointParameters[df].AddParameter(new Parameter(10, "Maximum O2", 25, 0, 1, "%", false, ((MainForm)mainParentForm).SS_ShowMaxO2, 2));
				pointParameters[df].AddParameter(new Parameter(11, "Average O2", 25, 0, 1, "%", true,  ((MainForm)mainParentForm).SS_ShowAveO2, 2));
				pointParameters[df].AddParameter(new Parameter(12, "Minimum Bar", 10, 0, 1, "Bar", false, ((MainForm)mainParentForm).SS_ShowMinBar, 3));
				pointParameters[df].AddParameter(new Parameter(13, "Maximum Bar", 10, 0, 1, "Bar", false, ((MainForm)mainParentForm).SS_ShowMaxBar, 3));
				pointParameters[df].AddParameter(new Parameter(14, "Average Bar", 10, 0, 1, "Bar", true,  ((MainForm)mainParentForm).SS_ShowAveBar, 3));
				pointParameters[df].AddParameter(new Parameter(15, "Minimum CO2", 1000, 0, 0, "ppm", false, ((MainForm)mainParentForm).SS_ShowMinCO2, 4));
				pointParameters[df].AddParameter(new Parameter(16, "Maximum CO2", 1000, 0, 0, "ppm", false, ((MainForm)mainParentForm).SS_ShowMaxCO2, 4));
				pointParameters[df].AddParameter(new Parameter(17, "Average CO2", 1000, 0, 0, "ppm", true,  ((MainForm)mainParentForm).SS_ShowAveCO2, 4));
				pointParameters[df].AddParameter(new Parameter(18, "Minimum CO", 20, 0, 1, "ppm", false, ((MainForm)mainParentForm).SS_ShowMinCO, 5));
				pointParameters[df].AddParameter(new Parameter(19, "Maximum CO", 20, 0, 1, "ppm", false, ((MainForm)mainParentForm).SS_ShowMaxCO, 5));
				pointParameters[df].AddParameter(new Parameter(20, "Average CO", 20, 0, 1, "ppm", true,  ((MainForm)mainParentForm).SS_ShowAveCO, 5));
				// The point sets get the same O2, CO2 and CO limits as the graph set so each
				// device shows the same limit lines.
				pointParameters[df][9].LimitMax = ((MainForm)mainParentForm).MaxO2;
				pointParameters[df][10].LimitMax = ((MainForm)mainParentForm).MaxO2;
				pointParameters[df][11].LimitMax = ((MainForm)mainParentForm).MaxO2;
				pointParameters[df][9].LimitMin = ((MainForm)mainParentForm).MinO2;
				pointParameters[df][10].LimitMin = ((MainForm)mainParentForm).MinO2;
				pointParameters[df][11].LimitMin = ((MainForm)mainParentForm).MinO2;
				pointParameters[df][15].LimitMax = ((MainForm)mainParentForm).MaxCO2;
				pointParameters[df][16].LimitMax = ((MainForm)mainParentForm).MaxCO2;
				pointParameters[df][17].LimitMax = ((MainForm)mainParentForm).MaxCO2;
				pointParameters[df][18].LimitMax = ((MainForm)mainParentForm).MaxCO;
				pointParameters[df][19].LimitMax = ((MainForm)mainParentForm).MaxCO;
				pointParameters[df][20].LimitMax = ((MainForm)mainParentForm).MaxCO;
			}

			// Each device then gets a different parameter 21, with its own name, range, decimals
			// and show flag and no units; index n here is the device stored at dataStorePoints[n].
			pointParameters[0].AddParameter(new Parameter(21, "Oil-Imp", 40, 0, 0, "",  false, ((MainForm)mainParentForm).SS_ShowOilImpactor, 0));
			pointParameters[1].AddParameter(new Parameter(21, "Oil-Tube", 1, 0, 0, "", false, ((MainForm)mainParentForm).SS_ShowOilTube, 0));
			pointParameters[2].AddParameter(new Parameter(21, "SO2", 1, 0, 1, "", false, ((MainForm)mainParentForm).SS_ShowSO2, 0));
			pointParameters[3].AddParameter(new Parameter(21, "NOx", 1, 0, 1, "", false, ((MainForm)mainParentForm).SS_ShowNOx, 0));
			pointParameters[4].AddParameter(new Parameter(21, "Poly", 1, 0, 0, "", false, ((MainForm)mainParentForm).SS_ShowPoly, 0));

        }

        // Update the parameter sets after a limit or resolution change
        public void ApplyLimits()
        {
			// Flags passed to fm.CheckFailures at the end; they are worked out from the size and
			// short names of graphParameters rather than stored when the file was opened.
			bool ext1, ext2;
			ext1 = ext2 = false;

            // Position of each sensor's minimum parameter; its maximum and average follow at +1
            // and +2.
            int ext1Start = 0;
			int ext2Start = 0;

            // check for external sensors
            if (graphParameters.NumberOfParameters > 24)
            {
                // More than 24 parameters means 27: both sensors, at 21 to 23 and 24 to 26.
                ext1 = ext2 = true;		// two external sensors
				ext1Start = 21;
				ext2Start = 24;
            }
            else if (graphParameters.NumberOfParameters > 21)
            {
                // Exactly 24 parameters means one sensor at 21 to 23, and its short name tells
                // which one; for example a file with only sensor 2 gives [21].ShortName "MinExt2"
                // and ext2Start 21. With 21 parameters both flags stay false.
                if (graphParameters[21].ShortName == "MinExt1")
                {
                    ext1 = true;		// just external sensor 1
                    ext1Start = 21;
                }
				else if (graphParameters[21].ShortName == "MinExt2")
				{
					ext2 = true;		// just external sensor 2
					ext2Start = 21;
				}
            }

            // Generic limits; an mg/m3 file keeps its water limit on parameters 6 to 8
            float waterLimit = fm.MilligramWaterFile ? ((MainForm)mainParentForm).MaxH2O : ((MainForm)mainParentForm).MaxDew;
            // Built-in limits are rewritten unconditionally each call; unlike the external sensors
            // they are never disabled.
            graphParameters[6].LimitMax = waterLimit;
            graphParameters[7].LimitMax = waterLimit;
            graphParameters[8].LimitMax = waterLimit;
            graphParameters[9].LimitMax = ((MainForm)mainParentForm).MaxO2;
            graphParameters[10].LimitMax = ((MainForm)mainParentForm).MaxO2;
            graphParameters[11].LimitMax = ((MainForm)mainParentForm).MaxO2;
			graphParameters[9].LimitMin = ((MainForm)mainParentForm).MinO2;
			graphParameters[10].LimitMin = ((MainForm)mainParentForm).MinO2;
			graphParameters[11].LimitMin = ((MainForm)mainParentForm).MinO2;
            graphParameters[15].LimitMax = ((MainForm)mainParentForm).MaxCO2;
            graphParameters[16].LimitMax = ((MainForm)mainParentForm).MaxCO2;
            graphParameters[17].LimitMax = ((MainForm)mainParentForm).MaxCO2;
            graphParameters[18].LimitMax = ((MainForm)mainParentForm).MaxCO;
            graphParameters[19].LimitMax = ((MainForm)mainParentForm).MaxCO;
            graphParameters[20].LimitMax = ((MainForm)mainParentForm).MaxCO;

            if (ext1)       // external sensor 1
            {
                // resolution
                graphParameters[ext1Start].DecimalPlaces = ((MainForm)mainParentForm).Ext1Decimals;
                // Decimals and units are refreshed as well as limits, so a resolution change made
                // in the main form shows up without reopening the file.
                graphParameters[ext1Start].Units = ((MainForm)mainParentForm).Ext1Units;
                graphParameters[ext1Start+1].DecimalPlaces = ((MainForm)mainParentForm).Ext1Decimals;
                graphParameters[ext1Start+1].Units = ((MainForm)mainParentForm).Ext1Units;
                graphParameters[ext1Start+2].DecimalPlaces = ((MainForm)mainParentForm).Ext1Decimals;
                graphParameters[ext1Start+2].Units = ((MainForm)mainParentForm).Ext1Units;

                // high limit on
                if (((MainForm)mainParentForm).Ext1ShowUpperLimit)
                {
                    graphParameters[ext1Start].LimitMax = ((MainForm)mainParentForm).Ext1UpperLimit;
                    graphParameters[ext1Start + 1].LimitMax = ((MainForm)mainParentForm).Ext1UpperLimit;
                    graphParameters[ext1Start + 2].LimitMax = ((MainForm)mainParentForm).Ext1UpperLimit;
                }
                // high limit off
                else
                {
                    // Turning a limit off needs an explicit disable, because simply not assigning
                    // would keep the old value on the parameter.
                    graphParameters[ext1Start].LimitMaxDisable();
                    graphParameters[ext1Start + 1].LimitMaxDisable();
                    graphParameters[ext1Start + 2].LimitMaxDisable();
                }
                // low limit on
                if (((MainForm)mainParentForm).Ext1ShowLowerLimit)
                {
                    graphParameters[ext1Start].LimitMin = ((MainForm)mainParentForm).Ext1LowerLimit;
                    graphParameters[ext1Start + 1].LimitMin = ((MainForm)mainParentForm).Ext1LowerLimit;
                    graphParameters[ext1Start + 2].LimitMin = ((MainForm)mainParentForm).Ext1LowerLimit;
                }
                // low limit off
                else
                {
                    graphParameters[ext1Start].LimitMinDisable();
                    graphParameters[ext1Start + 1].LimitMinDisable();
                    graphParameters[ext1Start + 2].LimitMinDisable();
                }
            }

			// Same handling as sensor 1, applied to the three parameters starting at ext2Start.
			if (ext2)		// external sensor 2
			{
				// resolution
				graphParameters[ext2Start].DecimalPlaces = ((MainForm)mainParentForm).Ext2Decimals;
				graphParameters[ext2Start].Units = ((MainForm)mainParentForm).Ext2Units;
				graphParameters[ext2Start + 1].DecimalPlaces = ((MainForm)mainParentForm).Ext2Decimals;
				graphParameters[ext2Start + 1].Units = ((MainForm)mainParentForm).Ext2Units;
				graphParameters[ext2Start + 2].DecimalPlaces = ((MainForm)mainParentForm).Ext2Decimals;
				graphParameters[ext2Start + 2].Units = ((MainForm)mainParentForm).Ext2Units;

				// high limit on
				if (((MainForm)mainParentForm).Ext2ShowUpperLimit)
				{
					graphParameters[ext2Start].LimitMax = ((MainForm)mainParentForm).Ext2UpperLimit;
					graphParameters[ext2Start + 1].LimitMax = ((MainForm)mainParentForm).Ext2UpperLimit;
					graphParameters[ext2Start + 2].LimitMax = ((MainForm)mainParentForm).Ext2UpperLimit;
				}
				// high limit off
				else
				{
					graphParameters[ext2Start].LimitMaxDisable();
					graphParameters[ext2Start + 1].LimitMaxDisable();
					graphParameters[ext2Start + 2].LimitMaxDisable();
				}
				// low limit on
				if (((MainForm)mainParentForm).Ext2ShowLowerLimit)
				{
					graphParameters[ext2Start].LimitMin = ((MainForm)mainParentForm).Ext2LowerLimit;
					graphParameters[ext2Start + 1].LimitMin = ((MainForm)mainParentForm).Ext2LowerLimit;
					graphParameters[ext2Start + 2].LimitMin = ((MainForm)mainParentForm).Ext2LowerLimit;
				}
				// low limit off
				else
				{
					graphParameters[ext2Start].LimitMinDisable();
					graphParameters[ext2Start + 1].LimitMinDisable();
					graphParameters[ext2Start + 2].LimitMinDisable();
				}
			}


            // Point sets receive the built-in limits only; their device parameter 21 and the
            // graph's external sensor limits are not touched here.
            for (int df = 0; df < 5; ++df)
            {
                pointParameters[df][6].LimitMax = waterLimit;
                pointParameters[df][7].LimitMax = waterLimit;
                pointParameters[df][8].LimitMax = waterLimit;
                pointParameters[df][9].LimitMax = ((MainForm)mainParentForm).MaxO2;
                pointParameters[df][10].LimitMax = ((MainForm)mainParentForm).MaxO2;
                pointParameters[df][11].LimitMax = ((MainForm)mainParentForm).MaxO2;
                pointParameters[df][9].LimitMin = ((MainForm)mainParentForm).MinO2;
                pointParameters[df][10].LimitMin = ((MainForm)mainParentForm).MinO2;
                pointParameters[df][11].LimitMin = ((MainForm)mainParentForm).MinO2;
                pointParameters[df][15].LimitMax = ((MainForm)mainParentForm).MaxCO2;
                pointParameters[df][16].LimitMax = ((MainForm)mainParentForm).MaxCO2;
                pointParameters[df][17].LimitMax = ((MainForm)mainParentForm).MaxCO2;
                pointParameters[df][18].LimitMax = ((MainForm)mainParentForm).MaxCO;
                pointParameters[df][19].LimitMax = ((MainForm)mainParentForm).MaxCO;
                pointParameters[df][20].LimitMax = ((MainForm)mainParentForm).MaxCO;
            }

            // Check failures based on new parameters
            fm.CheckFailures(ext1, ext2);

            // Copy parameters to graph display
            dataGraph.BeginUpdate();
            // Failures are checked before this reassignment, so the graph is given the parameter
            // set after it holds the new limits and failure results.
            dataGraph.ParameterSet = graphParameters;
            dataGraph.EndUpdate();
        }
        

        // Open and read the data file, optionally renaming it after its date range
        private bool OpenFile(bool renameFile)
        {
            // Becomes true only after ReadFile succeeds; a header check that fails leaves it
            // false.
            bool ReturnVal = false;
            // The title marks the file read-only while it is open in this form.
            this.Text = fileName + " (ReadOnly)";
            // Set when the user declines to replace an existing file of the new name; the copy,
            // delete and rename then do not run.
            bool copiedFile = false;


            // Initial setup
            LoadingForm ldr = new LoadingForm();
            // The loading form is shown before reading and given to the file manager, and the
            // finally block closes it on every path, including after an exception.
            ldr.Show();
            try
            {
				bool ext1, ext2;
            
                string ext_1_name;
                string ext_2_name;

                // Reads the header to find which external sensors exist and their names; the names
                // drive CreateParamSets, and the flags are passed to ReadFile below.
                ReturnVal = fm.CheckFileHeaderForExternalSensors(filePath + "\\" + fileName, out ext1, out ext2, out ext_1_name, out ext_2_name);

                if (ReturnVal == true)
                {
                    // The header result is reused as the return value, so it is reset here and set
                    // again only once the data has been read.
                    ReturnVal = false;

                    // create parameter sets
                    CreateParamSets(ext_1_name, ext_2_name, fm.MilligramWaterFile);

                    // init data storage
                    dataStoreGraph = new DataStore(graphParameters, 1);        // graph
                    // One store per point parameter set, created in the same index order so
                    // dataStorePoints[n] matches pointParameters[n].
                    dataStorePoints = new DataStore[5];

                    for (int df = 0; df < 5; ++df)
                    {
                        dataStorePoints[df] = new DataStore(pointParameters[df], 1);    // individual points
                    }

                    // initialize file manager obj     
					fm.ParameterSetGraph = graphParameters;
                    // The file manager needs all of these objects before ReadFile, which fills
                    // these same stores and reports progress on the loading form.
                    fm.ParameterSetPoints = pointParameters;
                    fm.DataStoreGraph = dataStoreGraph;
                    fm.DataStorePoints = dataStorePoints;
                    fm.Graph = dataGraph;
                    fm.Loading = ldr;

                    // read file data
                    if (fm.ReadFile(filePath + "\\" + fileName, ext1, ext2) == true)
                    {
                        // The graph receives its parameters and data only after a successful read;
                        // on failure it keeps whatever it had.
                        this.statusBarPanel1.Text = "opened";
                        ReturnVal = true;

                        // attach the data to the graph
                        dataGraph.ParameterSet = graphParameters;
                        dataGraph.DataStore = dataStoreGraph;

                        // The file is renamed only after a successful read, because the new name
                        // is built from the first and last timestamps that ReadFile found.
                        if (renameFile)
                        {
                            // Rename the imported file (consistent with the file recorder PC program file name)

                            string str = "F6100_";
                            // Each timestamp becomes day, abbreviated month name, year, then
                            // hours, minutes and seconds joined by dashes, giving
                            // "F6100_<first>_to_<last>.csv"; the month name follows the thread's
                            // current culture.
                            str += fm.FirstDateTime.ToString("dd-MMM-yyyy_HH-mm-ss");
                            str += "_to_";
                            str += fm.LastDateTime.ToString("dd-MMM-yyyy_HH-mm-ss");
                            str += ".csv";

                            // Check if file already exists
                            if (File.Exists(filePath + "\\" + str))
                            {
                                // Asks before overwriting, because File.Copy without an overwrite
                                // flag throws when the destination already exists.
                                DialogResult res = MessageBox.Show("A file with the name (" + str + ") already exists.\r\n" +
                                    "Would you like to replace it?", "Confirm replace file?",
                                    MessageBoxButtons.OKCancel, MessageBoxIcon.Question);

                                if (res == DialogResult.OK)
                                {
                                    // Deleting first lets the copy below create the new file.
                                    File.Delete(filePath + "\\" + str);  // destination path of the file includes the file name

                                }
                                else
                                {
                                    // Cancelling keeps both files and leaves the form on the
                                    // original name.
                                    copiedFile = true;     // just do not do the file replacement operation
                                }
                            }

                            // Copy, then check, then delete, so the original is removed only once
                            // the copy exists under the new name.
                            if (copiedFile == false)
                            {
                                // Copy the original file to a new name and location ready for deletion of the old
                                // Use the date range of the file to create a unique file name

                                File.Copy(filePath + "\\" + fileName, filePath + "\\" + str);  // destination path of the file includes the file name

                                if (File.Exists(filePath + "\\" + str))
                                {
                                    File.Delete(filePath + "\\" + fileName);  // destination path of the file includes the file name
                                    // Later printing, spreadsheet export and the FileName property
                                    // use the new name.
                                    fileName = str;
                                    this.Text = str + " (ReadOnly)";
                                }
                                else
                                {
                                    // The original file and name are kept when the copy is not
                                    // found.
                                    MessageBox.Show("Could not rename file", "Error");
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // A copy or delete that fails during the rename leaves the data read and shown
                // under the name it was opened with.
                MessageBox.Show(ex.Message, "Error");
            }
            finally
            {
                ldr.Close();
            }

            // True when the data was read, even if a later rename step failed inside the try.
            return ReturnVal;
        }

        #endregion

        /// <summary>
        /// Tells the main form that this display has closed.
        /// </summary>
        private void DisplayForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            ((MainForm)mainParentForm).MdiFormClosed();
        }

        #region Public Properties

        /// <summary>
        /// False only when the constructor's OpenFile call failed.
        /// </summary>
        public bool OpenFileOk
        {
            get { return openFileOk; }
        }
        /// <summary>
        /// Setting this changes only the stored name; the title bar and the file on disk stay as
        /// they are.
        /// </summary>
        public string FileName
        {
            set { this.fileName = value; }
            get { return fileName; }
        }

        /// <summary>
        /// Setting this changes only the stored directory used when the spreadsheet form is opened.
        /// </summary>
        public string FilePath
        {
            set { this.filePath = value; }
            get { return filePath; }
        }
        #endregion
    }

}
