/*
 * Shows stored readings as a read-only, virtual-mode grid that can be copied to the clipboard or
 * saved as CSV. The source is either the graph parameter set with its store or one of five
 * point-test sets, chosen by settings kept on the parent MainForm, and only parameters whose
 * Spreadsheet flag is on become columns. SetupDataGridView must run first: it fetches one value
 * array per shown parameter into data and builds the table and grid columns. PopulateSpreadsheet
 * then fills dataTable rows through GetData, optionally one row per group of readings, and
 * dataGridView1_CellValueNeeded formats each cell from those rows on demand. The Options button
 * edits the settings, writes them back to MainForm and the parameter flags, then repeats both
 * steps.
 */
namespace Calbevio.F5E_Analysis {
	using System;
	using System.Text;
	using System.Data;
	using System.Drawing;
	using System.IO;
	using System.Windows.Forms;

	public class SpreadsheetForm : System.Windows.Forms.Form {
		/// <summary>
		/// Powers of ten indexed by a parameter's DecimalPlaces; stored values are divided by the
		/// entry to restore the decimal point, so only 0 to 4 decimal places can be shown.
		/// </summary>
		private int[] power = new int[5] ;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.DataGridView dataGridView1 ;
		private ParameterSet graphParams ;
		/// <summary>
		/// Five point-test parameter sets; in each, entry 21 is the test's own result parameter,
		/// and its Spreadsheet flag selects which set is shown (see GetPointDataNumber).
		/// </summary>
		private ParameterSet[] pointParams ;
		private DataStore dataStoreGraph ;
		/// <summary>
		/// Stores matching pointParams by index.
		/// </summary>
		private DataStore[] dataStorePoints;

		/// <summary>
		/// Rows built by PopulateSpreadsheet: failure flags, reading number, date, time, then one
		/// float per shown parameter. Replaced by each SetupDataGridView.
		/// </summary>
		private System.Data.DataTable dataTable ;
		/// <summary>
		/// Number of fixed columns before the parameter columns, so grid column 4 is the first
		/// shown parameter.
		/// </summary>
		private const int ColOffsetForParameters = 4 ;
		/// <summary>
		/// One value array per shown parameter, in parameter-set order, indexed by reading row;
		/// filled by SetupDataGridView and read by GetData.
		/// </summary>
		int[][] data ;

		private string fileName ;
		private string filePath ;
		/// <summary>
		/// Always cast to MainForm, whose SS_ properties hold every spreadsheet setting this form
		/// reads and the Options dialog updates.
		/// </summary>
		private object mainParentForm ;

		private System.Windows.Forms.ToolStrip toolStrip;
		private System.Windows.Forms.ContextMenuStrip contextMenuStrip;
		private System.Windows.Forms.ToolStripMenuItem selectAllToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem copySelectionToClipboardToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem saveSelectionToCSVFileToolStripMenuItem;
		private System.Windows.Forms.SaveFileDialog saveFileDialog;
		private System.Windows.Forms.ToolStripButton tsbOptions;
		private System.Windows.Forms.ToolStripButton tsbCopy;
		private System.Windows.Forms.ToolStripButton tsbSave;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripProgressBar tsProgressBar;

		public SpreadsheetForm( object MainParentForm,
			ParameterSet GraphParameters,
			ParameterSet[] PointParameters,
			DataStore GraphDataStore,
			DataStore[] PointDataStores,
			string theFilePath,
			string theFileName) {
			// Set before SetupDataGridView, which casts it to MainForm to read the display
			// settings.
			mainParentForm = MainParentForm ;

			// Must cover every DecimalPlaces value a parameter may have, as CellValueNeeded
			// indexes this array directly.
			power[0] = 1;
			power[1] = 10;
			power[2] = 100;
			power[3] = 1000;
			power[4] = 10000;

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			graphParams = GraphParameters ;
			pointParams = PointParameters ;
			dataStoreGraph = GraphDataStore ;
			dataStorePoints = PointDataStores;
			fileName = theFileName ;
			filePath = theFilePath ;
			// The CSV dialog starts in the data file's folder with its name, e.g. run.dat becomes
			// run.csv; these override the designer's spread.csv default, so they must follow
			// InitializeComponent.
			this.saveFileDialog.InitialDirectory = filePath ;
			this.saveFileDialog.FileName = Path.ChangeExtension(fileName, ".csv");
			
			// Builds the columns and data arrays now; the rows are filled later by
			// SpreadsheetForm_Load.
			SetupDataGridView() ;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SpreadsheetForm));
			this.dataGridView1 = new System.Windows.Forms.DataGridView();
			this.contextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.selectAllToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.copySelectionToClipboardToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.saveSelectionToCSVFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStrip = new System.Windows.Forms.ToolStrip();
			this.tsbCopy = new System.Windows.Forms.ToolStripButton();
			this.tsbSave = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.tsbOptions = new System.Windows.Forms.ToolStripButton();
			this.tsProgressBar = new System.Windows.Forms.ToolStripProgressBar();
			this.saveFileDialog = new System.Windows.Forms.SaveFileDialog();
			((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
			this.contextMenuStrip.SuspendLayout();
			this.toolStrip.SuspendLayout();
			this.SuspendLayout();
			// 
			// dataGridView1
			// 
			this.dataGridView1.AllowUserToAddRows = false;
			this.dataGridView1.AllowUserToDeleteRows = false;
			this.dataGridView1.AllowUserToResizeColumns = false;
			this.dataGridView1.AllowUserToResizeRows = false;
			dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
			dataGridViewCellStyle1.BackColor = System.Drawing.Color.PaleTurquoise;
			dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
			dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
			this.dataGridView1.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1;
			this.dataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
			this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
			this.dataGridView1.ContextMenuStrip = this.contextMenuStrip;
			dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
			dataGridViewCellStyle2.BackColor = System.Drawing.Color.LightCyan;
			dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
			dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
			this.dataGridView1.DefaultCellStyle = dataGridViewCellStyle2;
			this.dataGridView1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dataGridView1.Location = new System.Drawing.Point(0, 25);
			this.dataGridView1.Name = "dataGridView1";
			this.dataGridView1.ReadOnly = true;
			this.dataGridView1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
			this.dataGridView1.Size = new System.Drawing.Size(380, 334);
			this.dataGridView1.TabIndex = 0;
			this.dataGridView1.VirtualMode = true;
			this.dataGridView1.Visible = false;
			this.dataGridView1.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView1_ColumnHeaderMouseClick);
			this.dataGridView1.CellValueNeeded += new System.Windows.Forms.DataGridViewCellValueEventHandler(this.dataGridView1_CellValueNeeded);
			this.dataGridView1.RowHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView1_RowHeaderMouseClick);
			// 
			// contextMenuStrip
			// 
			this.contextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.selectAllToolStripMenuItem,
            this.copySelectionToClipboardToolStripMenuItem,
            this.saveSelectionToCSVFileToolStripMenuItem});
			this.contextMenuStrip.Name = "contextMenuStrip";
			this.contextMenuStrip.Size = new System.Drawing.Size(217, 70);
			// 
			// selectAllToolStripMenuItem
			// 
			this.selectAllToolStripMenuItem.Name = "selectAllToolStripMenuItem";
			this.selectAllToolStripMenuItem.Size = new System.Drawing.Size(216, 22);
			this.selectAllToolStripMenuItem.Text = "Select &All";
			this.selectAllToolStripMenuItem.Click += new System.EventHandler(this.ContextMenuClick);
			// 
			// copySelectionToClipboardToolStripMenuItem
			// 
			this.copySelectionToClipboardToolStripMenuItem.Name = "copySelectionToClipboardToolStripMenuItem";
			this.copySelectionToClipboardToolStripMenuItem.Size = new System.Drawing.Size(216, 22);
			this.copySelectionToClipboardToolStripMenuItem.Text = "Copy selection to &Clipboard";
			this.copySelectionToClipboardToolStripMenuItem.Click += new System.EventHandler(this.ContextMenuClick);
			// 
			// saveSelectionToCSVFileToolStripMenuItem
			// 
			this.saveSelectionToCSVFileToolStripMenuItem.Name = "saveSelectionToCSVFileToolStripMenuItem";
			this.saveSelectionToCSVFileToolStripMenuItem.Size = new System.Drawing.Size(216, 22);
			this.saveSelectionToCSVFileToolStripMenuItem.Text = "&Save selection to CSV file";
			this.saveSelectionToCSVFileToolStripMenuItem.Click += new System.EventHandler(this.ContextMenuClick);
			// 
			// toolStrip
			// 
			this.toolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbCopy,
            this.tsbSave,
            this.toolStripSeparator1,
            this.tsbOptions,
            this.tsProgressBar});
			this.toolStrip.Location = new System.Drawing.Point(0, 0);
			this.toolStrip.Name = "toolStrip";
			this.toolStrip.Size = new System.Drawing.Size(380, 25);
			this.toolStrip.TabIndex = 1;
			this.toolStrip.Text = "toolStrip1";
			// 
			// tsbCopy
			// 
			this.tsbCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.tsbCopy.Image = ((System.Drawing.Image)(resources.GetObject("tsbCopy.Image")));
			this.tsbCopy.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.tsbCopy.ImageTransparentColor = System.Drawing.Color.White;
			this.tsbCopy.Name = "tsbCopy";
			this.tsbCopy.Size = new System.Drawing.Size(23, 22);
			this.tsbCopy.Text = "toolStripButton1";
			this.tsbCopy.ToolTipText = "Copy selection to clipboard";
			this.tsbCopy.Click += new System.EventHandler(this.toolStripButtonClick);
			// 
			// tsbSave
			// 
			this.tsbSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.tsbSave.Image = ((System.Drawing.Image)(resources.GetObject("tsbSave.Image")));
			this.tsbSave.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.tsbSave.ImageTransparentColor = System.Drawing.Color.White;
			this.tsbSave.Name = "tsbSave";
			this.tsbSave.Size = new System.Drawing.Size(23, 22);
			this.tsbSave.Text = "toolStripButton2";
			this.tsbSave.ToolTipText = "Save selection to CSV file";
			this.tsbSave.Click += new System.EventHandler(this.toolStripButtonClick);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
			// 
			// tsbOptions
			// 
			this.tsbOptions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.tsbOptions.Image = ((System.Drawing.Image)(resources.GetObject("tsbOptions.Image")));
			this.tsbOptions.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.tsbOptions.ImageTransparentColor = System.Drawing.Color.White;
			this.tsbOptions.Name = "tsbOptions";
			this.tsbOptions.Size = new System.Drawing.Size(23, 22);
			this.tsbOptions.Text = "Options";
			this.tsbOptions.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage;
			this.tsbOptions.Click += new System.EventHandler(this.toolStripButtonClick);
			// 
			// tsProgressBar
			// 
			this.tsProgressBar.Name = "tsProgressBar";
			this.tsProgressBar.Size = new System.Drawing.Size(100, 22);
			this.tsProgressBar.Visible = false;
			// 
			// saveFileDialog
			// 
			this.saveFileDialog.DefaultExt = "CSV";
			this.saveFileDialog.FileName = "spread.csv";
			this.saveFileDialog.Filter = "Comma Separated Values file|*.csv";
			this.saveFileDialog.Title = "Choose CSV filename";
			// 
			// SpreadsheetForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(380, 359);
			this.Controls.Add(this.dataGridView1);
			this.Controls.Add(this.toolStrip);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "SpreadsheetForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Spreadsheet";
			this.Load += new System.EventHandler(this.SpreadsheetForm_Load);
			((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
			this.contextMenuStrip.ResumeLayout(false);
			this.toolStrip.ResumeLayout(false);
			this.toolStrip.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Clicking a column header switches to whole-column selection, and a row header (below) to
		/// whole-row selection, so the selection mode follows the header last used.
		/// </summary>
		private void dataGridView1_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e) {
			this.dataGridView1.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect ;
		}

		private void dataGridView1_RowHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e) {
			this.dataGridView1.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect ;
		}

		/// <summary>
		/// Handles all three toolbar buttons; the extension-parameter detection runs first for
		/// each, though only the Options branch uses it.
		/// </summary>
		private void toolStripButtonClick(object sender, System.EventArgs e) {
			uint numFailures ;
			DataStore tempDS;
			bool isDataAvailable = true ;
			int numParams;
			bool isParamSetExt1 = false;
			bool isParamSetExt2 = false;
			string ext1Name = "";
			string ext2Name = "";
			// More than 24 graph parameters sets both extension flags; display names are the
			// LongName of entries 22 and 25 with their first 8 characters removed.
			if (graphParams.NumberOfParameters > 24) {
				isParamSetExt1 = true;
				isParamSetExt2 = true;
				ext1Name = graphParams[22].LongName;
				ext2Name = graphParams[25].LongName;

				ext1Name = ext1Name.Substring(8, ext1Name.Length - 8) ;
				ext2Name = ext2Name.Substring(8, ext2Name.Length - 8) ;
			}
			else if (graphParams.NumberOfParameters > 21) {
				if (graphParams[21].ShortName == "MinExt1") {
					isParamSetExt1 = true;
					ext1Name = graphParams[22].LongName;

					ext1Name = ext1Name.Substring(8, ext1Name.Length - 8) ;
				}
				else if (graphParams[21].ShortName == "MinExt2") {
					isParamSetExt2 = true;
					ext2Name = graphParams[22].LongName;

					ext2Name = ext2Name.Substring(8, ext2Name.Length - 8) ;
				}
			}
			if (sender.Equals(this.tsbOptions)) {
				int minExtNum;
				SpreadsheetOptionsForm optsForm = new SpreadsheetOptionsForm(isParamSetExt1, isParamSetExt2, ext1Name, ext2Name) ;
				// The dialog starts from the settings stored on MainForm; extension options are
				// only loaded when that group is flagged.
				optsForm.Aggregate = ((MainForm)mainParentForm).SS_Aggregate;
				optsForm.First = ((MainForm)mainParentForm).SS_First;
				optsForm.Average = ((MainForm)mainParentForm).SS_Average;
				optsForm.Maximum = ((MainForm)mainParentForm).SS_Maximum;
				optsForm.Minimum = ((MainForm)mainParentForm).SS_Minimum;
				optsForm.Interval = ((MainForm)mainParentForm).SS_AggregateInterval;
				optsForm.IncludeHeaders = ((MainForm)mainParentForm).SS_IncludeHeadder;
				optsForm.showFailuresOnly = ((MainForm)mainParentForm).SS_ShowFailuresOnly;
				optsForm.showOnlineParameters = ((MainForm)mainParentForm).SS_ShowOnlineParameters;
				optsForm.showPointParameters = ((MainForm)mainParentForm).SS_ShowPointParameters;
				optsForm.showMinAirTemp = ((MainForm)mainParentForm).SS_ShowMinAirTemp;
				optsForm.showMaxAirTemp = ((MainForm)mainParentForm).SS_ShowMaxAirTemp;
				optsForm.showAveAirTemp = ((MainForm)mainParentForm).SS_ShowAveAirTemp;
				optsForm.showMinAmbTemp = ((MainForm)mainParentForm).SS_ShowMinAmbTemp;
				optsForm.showMaxAmbTemp = ((MainForm)mainParentForm).SS_ShowMaxAmbTemp;
				optsForm.showAveAmbTemp = ((MainForm)mainParentForm).SS_ShowAveAmbTemp;
				optsForm.showMinDewpoint = ((MainForm)mainParentForm).SS_ShowMinDewPoint;
				optsForm.showMaxDewpoint = ((MainForm)mainParentForm).SS_ShowMaxDewPoint;
				optsForm.showAveDewpoint = ((MainForm)mainParentForm).SS_ShowAveDewPoint;
				optsForm.showMinO2 = ((MainForm)mainParentForm).SS_ShowMinO2;
				optsForm.showMaxO2 = ((MainForm)mainParentForm).SS_ShowMaxO2;
				optsForm.showAveO2 = ((MainForm)mainParentForm).SS_ShowAveO2;
				optsForm.showMinBar = ((MainForm)mainParentForm).SS_ShowMinBar;
				optsForm.showMaxBar = ((MainForm)mainParentForm).SS_ShowMaxBar;
				optsForm.showAveBar = ((MainForm)mainParentForm).SS_ShowAveBar;
				optsForm.showMinCO2 = ((MainForm)mainParentForm).SS_ShowMinCO2;
				optsForm.showMaxCO2 = ((MainForm)mainParentForm).SS_ShowMaxCO2;
				optsForm.showAveCO2 = ((MainForm)mainParentForm).SS_ShowAveCO2;
				optsForm.showMinCO = ((MainForm)mainParentForm).SS_ShowMinCO;
				optsForm.showMaxCO = ((MainForm)mainParentForm).SS_ShowMaxCO;
				optsForm.showAveCO = ((MainForm)mainParentForm).SS_ShowAveCO;
				if (isParamSetExt1) {
					optsForm.showMinExt1 = ((MainForm)mainParentForm).SS_ShowMinExt1;
					optsForm.showMaxExt1 = ((MainForm)mainParentForm).SS_ShowMaxExt1;
					optsForm.showAveExt1 = ((MainForm)mainParentForm).SS_ShowAveExt1;
				}
				if (isParamSetExt2) {
					optsForm.showMinExt2 = ((MainForm)mainParentForm).SS_ShowMinExt2;
					optsForm.showMaxExt2 = ((MainForm)mainParentForm).SS_ShowMaxExt2;
					optsForm.showAveExt2 = ((MainForm)mainParentForm).SS_ShowAveExt2;
				}
				optsForm.showOilImpactor = ((MainForm)mainParentForm).SS_ShowOilImpactor;
				optsForm.showOilTube = ((MainForm)mainParentForm).SS_ShowOilTube;
				optsForm.showSO2 = ((MainForm)mainParentForm).SS_ShowSO2;
				optsForm.showNOx = ((MainForm)mainParentForm).SS_ShowNOx;
				optsForm.showPoly = ((MainForm)mainParentForm).SS_ShowPoly;
				// Cancel leaves every setting and the grid unchanged.
				if (optsForm.ShowDialog() == DialogResult.OK) {
					this.Refresh() ;
					dataGridView1.ClearSelection();
					if (optsForm.showPointParameters) {
						// The first true flag among oil tube, SO2, NOx and poly picks stores 1 to
						// 4; otherwise store 0 is checked.
						tempDS = dataStorePoints[optsForm.showOilTube ? 1 : optsForm.showSO2 ? 2 : optsForm.showNOx ? 3 : optsForm.showPoly ? 4 : 0];
						if (optsForm.showFailuresOnly) {
							numFailures = tempDS.GetNumFailures();
						} else {
							numFailures = tempDS.GetNumReadings();
						}
						// When point parameters are shown, availability is checked on the chosen
						// point test's store, picked in GetPointDataNumber's order.
						if (numFailures == 0) {
							isDataAvailable = false;
							MessageBox.Show("No data available for that point test parameter", "No data", MessageBoxButtons.OK, MessageBoxIcon.Error);
						}
					} else {
						// Counts the online parameters ticked, counting extension ones only where
						// that group is flagged; zero would leave no parameter columns.
						numParams = 0;
						if (optsForm.showMinAirTemp) {
							numParams ++;
						}
						if (optsForm.showMaxAirTemp) {
							numParams ++;
						}
						if (optsForm.showAveAirTemp) {
							numParams ++;
						}
						if (optsForm.showMinAmbTemp) {
							numParams ++;
						}
						if (optsForm.showMaxAmbTemp) {
							numParams ++;
						}
						if (optsForm.showAveAmbTemp) {
							numParams ++;
						}
						if (optsForm.showMinDewpoint) {
							numParams ++;
						}
						if (optsForm.showMaxDewpoint) {
							numParams ++;
						}
						if (optsForm.showAveDewpoint) {
							numParams ++;
						}
						if (optsForm.showMinO2) {
							numParams ++;
						}
						if (optsForm.showMaxO2) {
							numParams ++;
						}
						if (optsForm.showAveO2) {
							numParams ++;
						}
						if (optsForm.showMinBar) {
							numParams ++;
						}
						if (optsForm.showMaxBar) {
							numParams ++;
						}
						if (optsForm.showAveBar) {
							numParams ++;
						}
						if (optsForm.showMinCO2) {
							numParams ++;
						}
						if (optsForm.showMaxCO2) {
							numParams ++;
						}
						if (optsForm.showAveCO2) {
							numParams ++;
						}
						if (optsForm.showMinCO) {
							numParams ++;
						}
						if (optsForm.showMaxCO) {
							numParams ++;
						}
						if (optsForm.showAveCO) {
							numParams ++;
						}
						if (isParamSetExt1) {
							if (optsForm.showMinExt1) {
								numParams ++;
							}
							if (optsForm.showMaxExt1) {
								numParams ++;
							}
							if (optsForm.showAveExt1) {
								numParams ++;
							}
						}
						if (isParamSetExt2) {
							if (optsForm.showMinExt2) {
								numParams ++;
							}
							if (optsForm.showMaxExt2) {
								numParams ++;
							}
							if (optsForm.showAveExt2) {
								numParams ++;
							}
						}
						if (numParams == 0) {
							isDataAvailable = false;
							MessageBox.Show("No online parameter selected", "No data", MessageBoxButtons.OK, MessageBoxIcon.Error);
						}
						// Failures-only mode also needs at least one failed reading in the graph
						// store.
						if (isDataAvailable && optsForm.showFailuresOnly) {
							numFailures = dataStoreGraph.GetNumFailures();
							if (numFailures == 0) {
								isDataAvailable = false;
								MessageBox.Show("No failures to display", "No data", MessageBoxButtons.OK, MessageBoxIcon.Error);
							}
						}
					}
					// Only when the checks pass are the choices saved, to MainForm and to the
					// parameters' Spreadsheet flags, which decide the columns; otherwise the error
					// has been shown and the grid stays as it was.
					if (isDataAvailable) {
						((MainForm)mainParentForm).SS_Aggregate = optsForm.Aggregate ;
						((MainForm)mainParentForm).SS_First = optsForm.First ;
						((MainForm)mainParentForm).SS_Average = optsForm.Average ;
						((MainForm)mainParentForm).SS_Maximum = optsForm.Maximum ;
						((MainForm)mainParentForm).SS_Minimum = optsForm.Minimum ;
						((MainForm)mainParentForm).SS_AggregateInterval = optsForm.Interval ;
						((MainForm)mainParentForm).SS_IncludeHeadder = optsForm.IncludeHeaders ;
						((MainForm)mainParentForm).SS_ShowFailuresOnly = optsForm.showFailuresOnly ;
						((MainForm)mainParentForm).SS_ShowOnlineParameters = optsForm.showOnlineParameters ;
						((MainForm)mainParentForm).SS_ShowPointParameters = optsForm.showPointParameters ;
						// Graph entries 0 to 20 take the fixed options in min, max, average order
						// per quantity, matching the dialog's fields.
						graphParams[0].Spreadsheet = optsForm.showMinAirTemp ;
						graphParams[1].Spreadsheet = optsForm.showMaxAirTemp ;
						graphParams[2].Spreadsheet = optsForm.showAveAirTemp ;
						graphParams[3].Spreadsheet = optsForm.showMinAmbTemp ;
						graphParams[4].Spreadsheet = optsForm.showMaxAmbTemp ;
						graphParams[5].Spreadsheet = optsForm.showAveAmbTemp ;
						graphParams[6].Spreadsheet = optsForm.showMinDewpoint ;
						graphParams[7].Spreadsheet = optsForm.showMaxDewpoint ;
						graphParams[8].Spreadsheet = optsForm.showAveDewpoint ;
						graphParams[9].Spreadsheet = optsForm.showMinO2 ;
						graphParams[10].Spreadsheet = optsForm.showMaxO2 ;
						graphParams[11].Spreadsheet = optsForm.showAveO2 ;
						graphParams[12].Spreadsheet = optsForm.showMinBar ;
						graphParams[13].Spreadsheet = optsForm.showMaxBar ;
						graphParams[14].Spreadsheet = optsForm.showAveBar ;
						graphParams[15].Spreadsheet = optsForm.showMinCO2 ;
						graphParams[16].Spreadsheet = optsForm.showMaxCO2 ;
						graphParams[17].Spreadsheet = optsForm.showAveCO2 ;
						graphParams[18].Spreadsheet = optsForm.showMinCO ;
						graphParams[19].Spreadsheet = optsForm.showMaxCO ;
						graphParams[20].Spreadsheet = optsForm.showAveCO ;
						// Extension groups follow from entry 21: with both, ext1 takes 21 to 23
						// and ext2 24 to 26; with ext2 alone, minExtNum stays 20 so ext2 takes 21
						// to 23.
						minExtNum = 20;
						if (isParamSetExt1) {
							graphParams[minExtNum+1].Spreadsheet = optsForm.showMinExt1 ;
							graphParams[minExtNum+2].Spreadsheet = optsForm.showMaxExt1 ;
							graphParams[minExtNum+3].Spreadsheet = optsForm.showAveExt1 ;
							minExtNum += 3;
						}
						if (isParamSetExt2) {
							graphParams[minExtNum+1].Spreadsheet = optsForm.showMinExt2 ;
							graphParams[minExtNum+2].Spreadsheet = optsForm.showMaxExt2 ;
							graphParams[minExtNum+3].Spreadsheet = optsForm.showAveExt2 ;
						}

						((MainForm)mainParentForm).SS_ShowMinAirTemp = optsForm.showMinAirTemp ;
						((MainForm)mainParentForm).SS_ShowMaxAirTemp = optsForm.showMaxAirTemp ;
						((MainForm)mainParentForm).SS_ShowAveAirTemp = optsForm.showAveAirTemp ;
						((MainForm)mainParentForm).SS_ShowMinAmbTemp = optsForm.showMinAmbTemp ;
						((MainForm)mainParentForm).SS_ShowMaxAmbTemp = optsForm.showMaxAmbTemp ;
						((MainForm)mainParentForm).SS_ShowAveAmbTemp = optsForm.showAveAmbTemp ;
						((MainForm)mainParentForm).SS_ShowMinDewPoint = optsForm.showMinDewpoint ;
						((MainForm)mainParentForm).SS_ShowMaxDewPoint = optsForm.showMaxDewpoint ;
						((MainForm)mainParentForm).SS_ShowAveDewPoint = optsForm.showAveDewpoint ;
						((MainForm)mainParentForm).SS_ShowMinO2 = optsForm.showMinO2 ;
						((MainForm)mainParentForm).SS_ShowMaxO2 = optsForm.showMaxO2 ;
						((MainForm)mainParentForm).SS_ShowAveO2 = optsForm.showAveO2 ;
						((MainForm)mainParentForm).SS_ShowMinBar = optsForm.showMinBar ;
						((MainForm)mainParentForm).SS_ShowMaxBar = optsForm.showMaxBar ;
						((MainForm)mainParentForm).SS_ShowAveBar = optsForm.showAveBar ;
						((MainForm)mainParentForm).SS_ShowMinCO2 = optsForm.showMinCO2 ;
						((MainForm)mainParentForm).SS_ShowMaxCO2 = optsForm.showMaxCO2 ;
						((MainForm)mainParentForm).SS_ShowAveCO2 = optsForm.showAveCO2 ;
						((MainForm)mainParentForm).SS_ShowMinCO = optsForm.showMinCO ;
						((MainForm)mainParentForm).SS_ShowMaxCO = optsForm.showMaxCO ;
						((MainForm)mainParentForm).SS_ShowAveCO = optsForm.showAveCO ;
						if (isParamSetExt1) {
							((MainForm)mainParentForm).SS_ShowMinExt1 = optsForm.showMinExt1 ;
							((MainForm)mainParentForm).SS_ShowMaxExt1 = optsForm.showMaxExt1 ;
							((MainForm)mainParentForm).SS_ShowAveExt1 = optsForm.showAveExt1 ;
						}
						if (isParamSetExt2) {
							((MainForm)mainParentForm).SS_ShowMinExt2 = optsForm.showMinExt2 ;
							((MainForm)mainParentForm).SS_ShowMaxExt2 = optsForm.showMaxExt2 ;
							((MainForm)mainParentForm).SS_ShowAveExt2 = optsForm.showAveExt2 ;
						}

						// The same fixed flags go to all five point sets, so each point test shows
						// the same online columns.
						for (int i=0; i<5; i++) {
							pointParams[i][0].Spreadsheet = optsForm.showMinAirTemp ;
							pointParams[i][1].Spreadsheet = optsForm.showMaxAirTemp ;
							pointParams[i][2].Spreadsheet = optsForm.showAveAirTemp ;
							pointParams[i][3].Spreadsheet = optsForm.showMinAmbTemp ;
							pointParams[i][4].Spreadsheet = optsForm.showMaxAmbTemp ;
							pointParams[i][5].Spreadsheet = optsForm.showAveAmbTemp ;
							pointParams[i][6].Spreadsheet = optsForm.showMinDewpoint ;
							pointParams[i][7].Spreadsheet = optsForm.showMaxDewpoint ;
							pointParams[i][8].Spreadsheet = optsForm.showAveDewpoint ;
							pointParams[i][9].Spreadsheet = optsForm.showMinO2 ;
							pointParams[i][10].Spreadsheet = optsForm.showMaxO2 ;
							pointParams[i][11].Spreadsheet = optsForm.showAveO2 ;
							pointParams[i][12].Spreadsheet = optsForm.showMinBar ;
							pointParams[i][13].Spreadsheet = optsForm.showMaxBar ;
							pointParams[i][14].Spreadsheet = optsForm.showAveBar ;
							pointParams[i][15].Spreadsheet = optsForm.showMinCO2 ;
							pointParams[i][16].Spreadsheet = optsForm.showMaxCO2 ;
							pointParams[i][17].Spreadsheet = optsForm.showAveCO2 ;
							pointParams[i][18].Spreadsheet = optsForm.showMinCO ;
							pointParams[i][19].Spreadsheet = optsForm.showMaxCO ;
							pointParams[i][20].Spreadsheet = optsForm.showAveCO ;
						}
						// Entry 21 of each point set is that test's result; GetPointDataNumber
						// shows the first set, in index order, whose result is on.
						pointParams[0][21].Spreadsheet = optsForm.showOilImpactor ;
						pointParams[1][21].Spreadsheet = optsForm.showOilTube ;
						pointParams[2][21].Spreadsheet = optsForm.showSO2 ;
						pointParams[3][21].Spreadsheet = optsForm.showNOx ;
						pointParams[4][21].Spreadsheet = optsForm.showPoly ;
						((MainForm)mainParentForm).SS_ShowOilImpactor = optsForm.showOilImpactor ;
						((MainForm)mainParentForm).SS_ShowOilTube = optsForm.showOilTube ;
						((MainForm)mainParentForm).SS_ShowSO2 = optsForm.showSO2 ;
						((MainForm)mainParentForm).SS_ShowNOx = optsForm.showNOx ;
						((MainForm)mainParentForm).SS_ShowPoly = optsForm.showPoly ;
						// Columns and data arrays must be rebuilt before rows, since the shown
						// parameters may have changed.
						SetupDataGridView() ;
						PopulateSpreadsheet() ;
					}
				}
				// Disposed whether or not OK was pressed.
				optsForm.Dispose();
			} else if (sender.Equals(this.tsbCopy)) {
				CopyToClipboard();
			} else if (sender.Equals(this.tsbSave)) {
				SaveAsCSV();
			}
		}

		/// <summary>
		/// Runs after the constructor's SetupDataGridView, so data and the dataTable columns
		/// already exist.
		/// </summary>
		private void SpreadsheetForm_Load(object sender, System.EventArgs e) {
			PopulateSpreadsheet() ;
		}

		/// <summary>
		/// Rebuilds the rows only; the columns and data arrays from the last SetupDataGridView are
		/// kept.
		/// </summary>
		private void toolStripTextBoxInterval_Leave(object sender, System.EventArgs e) {
			dataGridView1.ClearSelection();
			PopulateSpreadsheet();

		}

		/// <summary>
		/// Virtual-mode handler: the grid holds no values and asks for each cell it needs; the
		/// value comes from the dataTable row at the same index, and parameter cells are scaled and
		/// formatted here.
		/// </summary>
		private void dataGridView1_CellValueNeeded(object sender, System.Windows.Forms.DataGridViewCellValueEventArgs e) {
			string formatString = "0" ;
			int pointDataNumber = 0;
			int paramVal = 1000 ;
			int numParams = 0 ;
			int pIndex = 0;
			string failString = "";
			uint failMask = 0;

			// The grid has one row more than dataTable (see PopulateSpreadsheet); that last row
			// gets no value.
			if (e.RowIndex == dataGridView1.RowCount-1) {
				//New row
				return;
			}
			System.Data.DataRow myDataRow = null;
			myDataRow = dataTable.Rows[e.RowIndex]; // Re-Obtain row every time - this only grabs a pointer to the actual row
			// Column 0 holds the failure bit mask, used only to mark other cells, and is hidden.
			if (e.ColumnIndex == 0) { // failures
				e.Value = "" ;
			} else if (e.ColumnIndex == 1) {
				e.Value = myDataRow[e.ColumnIndex] ;
			} else if (e.ColumnIndex == 2) {
				e.Value = myDataRow[e.ColumnIndex] ;
			} else if (e.ColumnIndex == 3) {
				e.Value = myDataRow[e.ColumnIndex] ;
			} else {
				Parameter param;
				// Bit pIndex of the row's failure flags belongs to the parameter at that index in
				// its set, so the mask is built from the parameter index, not the column index.
				if (((MainForm)mainParentForm).SS_ShowOnlineParameters) {
					pIndex = ColIndexToParamIndex(e.ColumnIndex-ColOffsetForParameters, graphParams);
					failMask = (uint)1<<pIndex;
					param = graphParams[pIndex];
				} else {
					pointDataNumber = GetPointDataNumber();
					pIndex = ColIndexToParamIndex(e.ColumnIndex-ColOffsetForParameters, pointParams[pointDataNumber]);
					failMask = (uint)1<<pIndex;
					param = pointParams[pointDataNumber][pIndex];
					numParams = pointParams[pointDataNumber].NumberOfSpreadParameters;
					// In point mode the last shown column is the test's result; its value is read
					// as an integer code for the cases below.
					if ((e.ColumnIndex-ColOffsetForParameters+1) == numParams) {
						paramVal = (int)(float)myDataRow[e.ColumnIndex];
					}
				}
				// Numeric output for every online column, every point column but the last, and the
				// last column for point tests 2 and 3; other point results are shown as text.
				if (((MainForm)mainParentForm).SS_ShowOnlineParameters ||
					(e.ColumnIndex-ColOffsetForParameters+1) < numParams ||
					((e.ColumnIndex-ColOffsetForParameters+1) == numParams && (pointDataNumber==2||pointDataNumber==3))) {
					// Values are stored scaled: e.g. 1234 with DecimalPlaces 2 gives format 0.00
					// and 1234 / 100, shown as 12.34.
					int decPlaces = param.DecimalPlaces;
					int power = this.power[decPlaces];

					if (decPlaces > 0) {
						formatString += '.';
						for (int i=0; i<decPlaces; i++) {
							formatString += '0';
						}
					}
					// A set failure bit prefixes the value with (FAIL), so failed readings are
					// marked in copied and saved text as well.
					if (((uint)myDataRow[0] & failMask) != 0) {
						failString = "(FAIL)   ";
					}
					e.Value = failString+((float)myDataRow[e.ColumnIndex]/power).ToString(formatString);
				} else {
					// Result codes: test 0 maps 0, 1 and 2 to size bands and anything else to >
					// 1.0; test 1 maps 0 to < 0.5 and anything else to > 0.5; test 4 maps 1 to
					// Pass and anything else to Fail.
					switch (pointDataNumber) {
						case 0 :
							switch (paramVal) {
								case 0 :
									e.Value = "< 0.1";
									break;
								case 1 :
									e.Value = "0.1 - 0.5";
									break;
								case 2 :
									e.Value = "0.5 - 1.0";
									break;
								default :
									e.Value = "> 1.0";
									break;
							}
							break;
						case 1 :
							if (paramVal == 0) {
								e.Value = "< 0.5";
							} else {
								e.Value = "> 0.5";
							}
							break;
						case 4 :
							if (paramVal == 1) {
								e.Value = "Pass";
							} else {
								e.Value = "Fail";
							}
							break;
						default :
							e.Value = "Error - Unknown";
							break;
					}
				}
			}
		}

		/// <summary>
		/// Returns the index in paramSet of the colIndex-th parameter, counted from 0, whose
		/// Spreadsheet flag is on. E.g. flags on, off, on, on and colIndex 1: the counter reaches 1
		/// at i = 2, so 2 is returned. With fewer shown parameters the loop ends and
		/// NumberOfParameters is returned.
		/// </summary>
		private int ColIndexToParamIndex(int colIndex, ParameterSet paramSet) {
			int pCounter = -1;
			int i=0;
			for (; i<paramSet.NumberOfParameters; i++) {
				if (paramSet[i].Spreadsheet) {
					pCounter++;
				}
				if (pCounter == colIndex) {
					break;
				}
			}
			return i;
		}

		/// <summary>
		/// Context menu items share one handler; copy and save reuse the toolbar actions.
		/// </summary>
		private void ContextMenuClick(object sender, System.EventArgs e) {
			if (sender.Equals(this.selectAllToolStripMenuItem)) {
				dataGridView1.SelectAll();
			} else if (sender.Equals(this.copySelectionToClipboardToolStripMenuItem)) {
				CopyToClipboard();
			} else if (sender.Equals(this.saveSelectionToCSVFileToolStripMenuItem)) {
				SaveAsCSV();
			}
		}

		/// <summary>
		/// Rebuilds columns for the current source: four fixed columns, then one data array and one
		/// float column per parameter with Spreadsheet on. Each DataTable column is named by
		/// LongName, so two shown parameters with the same LongName make DataTable.Columns.Add
		/// throw.
		/// </summary>
		private void SetupDataGridView() {
			ParameterSet dataParamSet;
			DataStore dataSource;

			if (((MainForm)mainParentForm).SS_ShowOnlineParameters) {
				dataParamSet = graphParams;
				dataSource = dataStoreGraph;
			} else {
				dataParamSet = pointParams[GetPointDataNumber()];
				dataSource = dataStorePoints[GetPointDataNumber()];
			}
			// data is indexed by the count of shown parameters so far, keeping it in column order.
			dataTable = new System.Data.DataTable("DataTable");
			data = new int[dataParamSet.NumberOfSpreadParameters][];
			int counter = 0;
			for (int i=0; i<dataParamSet.NumberOfParameters; i++) {
				if (dataParamSet[i].Spreadsheet) {
					data[counter] = dataSource.GetDataSet(dataParamSet[i]);
					counter++;
				}
			}
			this.dataGridView1.SuspendLayout();
			dataGridView1.ClearSelection();
			// No cell may be current while its column is removed.
			dataGridView1.CurrentCell = null;
			while(dataGridView1.Columns.Count > 1) {
				dataGridView1.Columns.RemoveAt(1);
			}
			while(dataGridView1.Columns.Count > 0) {
				dataGridView1.Columns.RemoveAt(0);
			}
			dataTable.Columns.Add("failures", typeof(uint));
			dataGridView1.Columns.Add("failures", "failures");// create a new column every time
			// The failures column keeps the flags for formatting but is not displayed.
			dataGridView1.Columns[0].Visible = false ;
			dataTable.Columns.Add("reading", typeof(int));
			dataGridView1.Columns.Add("reading", "reading");// create a new column every time
			dataTable.Columns.Add("Date", typeof(string));
			dataGridView1.Columns.Add("Date", "Date");// create a new column every time
			dataTable.Columns.Add("Time", typeof(string));
			dataGridView1.Columns.Add("Time", "Time");// create a new column every time
			for (int i=0; i<dataParamSet.NumberOfParameters; i++) {
				if (dataParamSet[i].Spreadsheet) {
					dataTable.Columns.Add(dataParamSet[i].LongName, typeof(float));
					dataGridView1.Columns.Add(dataParamSet[i].LongName, dataParamSet[i].LongName);// create a new column every time
				}
			}
			// Sorting is off for every column so grid row i always matches dataTable row i.
			for (int i=0; i<dataGridView1.ColumnCount; i++) {
				dataGridView1.Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
			}
			// reading is the key, so each row needs a distinct reading number; GetData stores the
			// increasing row position there.
			dataTable.Columns["reading"].Unique = true ;
			dataTable.PrimaryKey = new DataColumn[]{dataTable.Columns["reading"]};
			this.dataGridView1.ResumeLayout();
		}

		/// <summary>
		/// Picks the first of the five point sets whose result parameter (entry 21) is shown, or 0
		/// if none is.
		/// </summary>
		private int GetPointDataNumber() {
			int pointDataNumber = 0;
			for (int i=0; i<5; i++) {
				if (pointParams[i][21].Spreadsheet) {
					pointDataNumber = i;
					break;
				}
			}
			return pointDataNumber;
		}

		/// <summary>
		/// Rebuilds all rows from the current source and settings, using the columns and data
		/// arrays of the last SetupDataGridView; called after it on load and after options change.
		/// </summary>
		public void PopulateSpreadsheet() {
			object [] myRow ;
			uint numOfRows ;
			uint steppingRows = 1;
			uint counter;
			int rowsAdded = 0;
			int numCols;
			ParameterSet dataParamSet;
			DataStore dataSource;
			if (((MainForm)mainParentForm).SS_ShowOnlineParameters) {
				dataParamSet = graphParams;
				dataSource = dataStoreGraph;
			} else {
				dataParamSet = pointParams[GetPointDataNumber()];
				dataSource = dataStorePoints[GetPointDataNumber()];
			}

			// Failures-only mode lists positions in the store's failure list rather than all
			// readings.
			if (((MainForm)mainParentForm).SS_ShowFailuresOnly) {
				numOfRows = dataSource.GetNumFailures();
			} else {
				numOfRows = dataSource.GetNumReadings();
			}
			numCols = dataParamSet.NumberOfSpreadParameters + ColOffsetForParameters;
			// With aggregation each row covers a group of readings: e.g. 10 readings and interval
			// 3 give rows starting at 0, 3, 6 and 9, so 4 rows.
			if (((MainForm)mainParentForm).SS_Aggregate) {
				steppingRows = ((MainForm)mainParentForm).SS_AggregateInterval ;
			}
			this.Cursor = Cursors.WaitCursor ;
			// The grid is hidden while the table is refilled and shown again once the counts are
			// set.
			dataGridView1.Visible = false ;
			counter=0;
			dataTable.Rows.Clear();// Clear table for redraw (perhaps there is more sensible way to do it)

			while (counter < numOfRows) {
				myRow = new object[numCols];
				GetData(ref myRow, counter, steppingRows);
				dataTable.Rows.Add(myRow);
				counter += steppingRows;
				rowsAdded++;
			}
			dataTable.AcceptChanges();
			// RowCount includes one extra row that CellValueNeeded leaves blank; with no readings
			// the grid still has that one row.
			dataGridView1.RowCount = rowsAdded+1; // ask for one extra row for new row
			dataGridView1.ColumnCount = numCols;
			dataGridView1.Visible = true ;
			this.Cursor = Cursors.Default ;
		}

		/// <summary>
		/// Fills dr with one spreadsheet row starting at position row: the failure flags, the row
		/// position as reading number, date, time, then one value per shown parameter. stepPoints
		/// is the group size.
		/// </summary>
		private void GetData(ref object[] dr, uint row, uint stepPoints) {
			ParameterSet dataParamSet;
			DataStore dataSource;
			if (((MainForm)mainParentForm).SS_ShowOnlineParameters) {
				dataParamSet = graphParams;
				dataSource = dataStoreGraph;
			} else {
				dataParamSet = pointParams[GetPointDataNumber()];
				dataSource = dataStorePoints[GetPointDataNumber()];
			}

			uint rowOrig = row;
			uint fail = 0;
			string startDateStr;
			string endDateStr;
			string startTimeStr;
			string endTimeStr;
			int counter = 0;
			float temp;

			// A single reading is used for point data, for no grouping, or when the First option
			// takes each group's first reading; the rest of the group is skipped.
			if (!((MainForm)mainParentForm).SS_ShowOnlineParameters ||
				stepPoints == 1 ||// no stepping
				((MainForm)mainParentForm).SS_First) { // First
				if (((MainForm)mainParentForm).SS_ShowFailuresOnly) {
					// In failures-only mode row is a position in the failure list and is mapped to
					// the reading it refers to; dr[1] still gets the position.
					rowOrig = dataSource.GetFailureRow(row);
				}
				dr[0] = dataSource.GetFailureFlags(rowOrig);
				dr[1] = row;
				dr[2] = dataSource.GetDateStr(rowOrig);
				dr[3] = dataSource.GetTimeStr(rowOrig);
				for (int i=1; i<=dataParamSet.NumberOfParameters; i++) {
					if (dataParamSet[i-1].Spreadsheet) {
						dr[counter+ColOffsetForParameters] = data[counter][rowOrig];
						counter++;
					}
				}
			} else { // Average stepping
				// The last group takes the readings there are. In failures-only mode, row and the
				// group are positions in the failure list, each mapped to its reading.
				bool failuresOnly = ((MainForm)mainParentForm).SS_ShowFailuresOnly;
				// E.g. 10 readings, interval 4, row 8: the group shrinks to 2, so readings 8 and 9
				// are used and the average divides by 2.
				stepPoints = Math.Min(stepPoints, (failuresOnly ? dataSource.GetNumFailures() : dataSource.GetNumReadings()) - row);
				uint lastOrig = failuresOnly ? dataSource.GetFailureRow(row+stepPoints-1) : row+stepPoints-1;
				if (failuresOnly) {
					rowOrig = dataSource.GetFailureRow(row);
				}
				// Per-column accumulators sized to the row, so every parameter column fits;
				// maximum and minimum start at the float extremes so the first reading replaces
				// them.
				float[] total = new float[dr.Length-1] ;
				float[] maxim = new float[dr.Length-1] ;
				float[] minim = new float[dr.Length-1] ;

				startDateStr = dataSource.GetDateStr(rowOrig);
				startTimeStr = dataSource.GetTimeStr(rowOrig);

				for (int i=0; i<dr.Length-1; i++) {
					total[i] = 0;
					maxim[i] = float.MinValue ;
					minim[i] = float.MaxValue ;
				}
				for (uint i = row; i < row+stepPoints; i++) {
					counter = 0;
					uint source = failuresOnly ? dataSource.GetFailureRow(i) : i;
					// Failure flags are ORed, so a group row marks a parameter as failed if any
					// reading in it failed.
					fail |= dataSource.GetFailureFlags(source);
					for (int j=0; j<dataParamSet.NumberOfParameters; j++) {
						if (dataParamSet[j].Spreadsheet) {
							temp = data[counter][source];
							total[counter] += temp;
							maxim[counter] = Math.Max(maxim[counter], temp);
							minim[counter] = Math.Min(minim[counter], temp);
							counter++;
						}
					}
				}
				endDateStr = dataSource.GetDateStr(lastOrig);
				endTimeStr = dataSource.GetTimeStr(lastOrig);
				dr[0] = fail;
				dr[1] = row ;
				// Group rows show date and time as ranges from the first to the last reading of
				// the group.
				dr[2] = startDateStr+" - "+endDateStr;
				dr[3] = startTimeStr+" - "+endTimeStr;
				counter = 0;
				for (int j=0; j<dataParamSet.NumberOfParameters; j++) {
					if (dataParamSet[j].Spreadsheet) {
						total[counter] /= stepPoints;
						counter++;
					}
				}

				counter = 0;
				// Only one statistic is written: Average wins over Maximum, which wins over
				// Minimum.
				if (((MainForm)mainParentForm).SS_Average) {
					for (int j=0; j<dataParamSet.NumberOfParameters; j++) {
						if (dataParamSet[j].Spreadsheet) {
							dr[counter+ColOffsetForParameters] = total[counter];
							counter++;
						}
					}
				} else if (((MainForm)mainParentForm).SS_Maximum) {
					for (int j=0; j<dataParamSet.NumberOfParameters; j++) {
						if (dataParamSet[j].Spreadsheet) {
							dr[counter+ColOffsetForParameters] = maxim[counter];
							counter++;
						}
					}
				} else if (((MainForm)mainParentForm).SS_Minimum) {
					for (int j=0; j<dataParamSet.NumberOfParameters; j++) {
						if (dataParamSet[j].Spreadsheet) {
							dr[counter+ColOffsetForParameters] = minim[counter];
							counter++;
						}
					}
				}
			}
		}

		/// <summary>
		/// Writes the selected cells as comma-separated text to the chosen file; nothing is written
		/// if the dialog is cancelled.
		/// </summary>
		private void SaveAsCSV() {
			DialogResult result;
			result = saveFileDialog.ShowDialog();
			if (result == DialogResult.OK) {
				// Repaints before building the text so the area under the closed dialog is redrawn
				// while the work runs.
				this.Refresh() ;
				string theText = GetSelectedText(",");
				using (StreamWriter outfile = new StreamWriter(saveFileDialog.FileName)) {
					outfile.Write(theText);
					outfile.Close();
				}
			}
		}

		/// <summary>
		/// Uses tabs as separators, where the CSV file uses commas.
		/// </summary>
		private void CopyToClipboard() {
			string theText = GetSelectedText("\t");
			Clipboard.SetText(theText, TextDataFormat.Text);
		}

		/// <summary>
		/// Builds text for the rectangle that bounds all selected cells, so unselected cells inside
		/// it are included too. Each value is followed by separator, the last in a line as well,
		/// and lines end with CR LF. With no selection the text is Nothing selected, which callers
		/// copy or save as it is.
		/// </summary>
		private string GetSelectedText(string separator) {
			StringBuilder sb = new StringBuilder(1000) ;
			this.Cursor = Cursors.WaitCursor ;
			// Initialise progress bar
			tsProgressBar.Maximum = dataGridView1.SelectedCells.Count;
			if (tsProgressBar.Maximum == 0) {
				sb.Append("Nothing selected");
			} else {
				tsProgressBar.Value = 0;
				tsProgressBar.Visible = true;
				this.Refresh();

				DataGridViewSelectedCellCollection theSelection = dataGridView1.SelectedCells;
				int rMin = int.MaxValue;
				int rMax = 0;
				int cMin = int.MaxValue;
				int cMax =0;
				if (theSelection.Count > 0) {
					int columnNumber, rowNumber;
					for (int i=0; i<theSelection.Count; i++) {
						columnNumber = theSelection[i].ColumnIndex ;
						rowNumber = theSelection[i].RowIndex ;
						cMin = Math.Min(cMin, columnNumber);
						rMin = Math.Min(rMin, rowNumber);
						cMax = Math.Max(cMax, columnNumber);
						rMax = Math.Max(rMax, rowNumber);
					}
					// Header names come from dataTable, whose columns match the grid columns by
					// index.
					if (((MainForm)mainParentForm).SS_IncludeHeadder) {
						for (int i=cMin; i<=cMax; i++) {
							sb.Append(dataTable.Columns[i].ColumnName) ;
							sb.Append(separator) ;
						}
						sb.Append("\r\n") ;
					}

					for (int rowCounter = rMin; rowCounter<=rMax; rowCounter++) {
						for (int cellCounter = cMin; cellCounter<=cMax; cellCounter++) {
							// Reading Value raises CellValueNeeded, so each cell's text matches
							// the display, with (FAIL) prefixes and result text.
							sb.Append(dataGridView1[cellCounter,rowCounter].Value) ;
							sb.Append(separator) ;
							// The rectangle can hold more cells than were selected, so the bar is
							// capped at its maximum.
							if (tsProgressBar.Value < tsProgressBar.Maximum) {
								tsProgressBar.Value += 1;
							}
						}
						sb.Append("\r\n") ;
					}
				}
				tsProgressBar.Visible = false;
			}
			this.Cursor = Cursors.Default;
			return sb.ToString() ;
		}
	}
}
