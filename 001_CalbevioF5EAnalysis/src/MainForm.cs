/*
 * Hosts the application's main MDI window: it opens data files into DisplayForm child windows,
 * tracks them, and routes menu commands, printing and settings changes to them. Files arrive from
 * the command line (stored by the constructor and opened by CheckCommandLine), from the Open
 * dialog, or from drag and drop, and all three end in OpenSpecificFile. Every child that loads is
 * kept in openWindows, which drives menu enabling and is walked whenever smoothing, colours or
 * limits change. The persisted Settings object backs dozens of public properties, and each setter
 * writes and saves at once, so the stored values stay current.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;

namespace Calbevio.F5E_Analysis
{
	/// <summary>
	/// MDI container form; children are DisplayForm windows, and the dialogs it opens read and
	/// write its Settings instance.
	/// </summary>
	public class MainForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Same signature as OpenSpecificFile, so a file name can be handed to BeginInvoke and
		/// opened later on the UI thread.
		/// </summary>
		private delegate void DelegateOpenFile(string s);

		/// <summary>
		/// Built once in the constructor and reused for every path a drag-and-drop queues.
		/// </summary>
		private MainForm.DelegateOpenFile	m_DelegateOpenFile;
		/// <summary>
		/// DisplayForm children that loaded successfully; a window is added only when OpenFileOk is
		/// true and removed before or as it closes, so Count &gt; 0 means a data window is open.
		/// </summary>
		private ArrayList					openWindows;
		/// <summary>
		/// Full paths taken from the command line; filled by the constructor and consumed by
		/// CheckCommandLine.
		/// </summary>
		private ArrayList					filesToOpen;
		/// <summary>
		/// Single settings instance behind every property below; changes reach disk only through
		/// its Save calls.
		/// </summary>
		private Calbevio.F5E_Analysis.Properties.Settings settings;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.MenuStrip menuStrip;
		private System.Windows.Forms.ToolStripMenuItem itemFile;
		private System.Windows.Forms.ToolStripMenuItem itemFileOpen;
		private System.Windows.Forms.ToolStripMenuItem itemFileClose;
		private System.Windows.Forms.ToolStripMenuItem itemFileCloseAll;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripMenuItem itemFileExit;
		private System.Windows.Forms.ToolStripMenuItem itemSetup;
		private System.Windows.Forms.ToolStripMenuItem itemWindow;
		private System.Windows.Forms.ToolStripMenuItem itemHelp;
		private System.Windows.Forms.ToolStripMenuItem itemHelpAbout;
		private System.Windows.Forms.OpenFileDialog openFileDialog;
		private System.Windows.Forms.ToolStripMenuItem itemTile;
		private System.Windows.Forms.ToolStripMenuItem itemCascade;
		private System.Windows.Forms.ToolStripMenuItem itemArrangeIcons;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
		private System.Windows.Forms.ToolStripMenuItem  itemView;
		private System.Windows.Forms.ToolStripMenuItem  itemViewSpreadsheet;
		private System.Windows.Forms.ToolStripMenuItem  itemSmoothTraces;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
		private System.Windows.Forms.ToolStripMenuItem  itemFileProperties;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
		private System.Windows.Forms.ToolStripMenuItem  itemFilePageSetup;
		private System.Windows.Forms.ToolStripMenuItem  itemFilePrint;
		private System.Windows.Forms.ToolStripMenuItem  itemFilePrintPreview;
		private System.Windows.Forms.PrintPreviewDialog printPreviewDialog;
		private System.Drawing.Printing.PrintDocument printDocument;
		private System.Windows.Forms.PrintDialog printDialog;
		private System.Windows.Forms.PageSetupDialog pageSetupDialog;
		private System.Windows.Forms.ToolStripMenuItem itemColours;
		private System.Windows.Forms.ToolStripMenuItem itemLimits;
		private System.Windows.Forms.ToolStripMenuItem itemConfigExternalSensors;

		/// <summary>
		/// Restores persisted state into the menu, page setup and open dialog, and normalises
		/// command-line arguments into filesToOpen. It opens no files itself; CheckCommandLine must
		/// be called afterwards to do that.
		/// </summary>
		public MainForm(string[] argv)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_DelegateOpenFile = new MainForm.DelegateOpenFile(this.OpenSpecificFile);

			settings = new Calbevio.F5E_Analysis.Properties.Settings();

			// CallUpgrade starts true in fresh settings, so the first run after the settings
			// location changes pulls values forward with Upgrade, then clears the flag and saves
			// so the upgrade runs once only.
			if (settings.CallUpgrade) {
				settings.Upgrade();
				settings.CallUpgrade  = false;
				settings.Save();
			}
			itemSmoothTraces.Checked = settings.SmoothTraces;

			pageSetupDialog.PageSettings.Landscape     = settings.PrintOrientationLandscape;
			// Each margin is set in its own try block, so a NullReferenceException on one margin
			// skips only that margin, and the others and the orientation still apply.
			try{
				pageSetupDialog.PageSettings.Margins.Top   = settings.PrintMarginTop;
			}
			catch(NullReferenceException) {
			}
			try{
				pageSetupDialog.PageSettings.Margins.Left  = settings.PrintMarginLeft;
			}
			catch(NullReferenceException) {
			}
			try{
				pageSetupDialog.PageSettings.Margins.Right = settings.PrintMarginRight;
			}
			catch(NullReferenceException) {
			}
			try{
				pageSetupDialog.PageSettings.Margins.Bottom = settings.PrintMarginBottom;
			}
			catch(NullReferenceException) {
			}
			// Gives print, preview and page setup, which all use printDocument, the restored
			// orientation and margins.
			printDocument.DefaultPageSettings = pageSetupDialog.PageSettings;

			openWindows = new ArrayList();
			openFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\\Calbevio Data";
			// Replaces the designer's bare "data.csv" with a full path inside the default data
			// folder.
			openFileDialog.FileName         = openFileDialog.InitialDirectory + "\\data.csv";

			// Executable folder plus a trailing backslash, the base for arguments given without a
			// folder.
			string start = Application.ExecutablePath;
			start = Path.GetDirectoryName(start);
			start += @"\";

			// Get files to open from the command line
			filesToOpen = new ArrayList();
			if (argv.Length > 0){
				foreach (string s in argv) {
					// An argument with no backslash is taken as relative to the executable's
					// folder, not the working directory: "run1.csv" becomes "<exe
					// folder>\run1.csv". Any argument containing a backslash, even a relative one
					// such as "sub\run1.csv", is stored unchanged.
					if (s.IndexOf(@"\") < 0) {
						filesToOpen.Add(start + s);
					}
					else {
						filesToOpen.Add(s);
					}
				}
			}
		}

		/// <summary>
		/// Opens the files gathered by the constructor; call it once the form exists. UpdateMenus
		/// runs first so the menus are correct even when there are no arguments or none of the
		/// files load.
		/// </summary>
		public void CheckCommandLine()
		{
			UpdateMenus();

			if (filesToOpen.Count > 0) {
				foreach (string s in filesToOpen) {
					OpenSpecificFile(s);
				}
				// Cascades when more than one path was given, counting paths rather than windows
				// that actually loaded.
				if (filesToOpen.Count > 1) {
					LayoutMdi(MdiLayout.Cascade);
				}
			}
		}

		/// <summary>
		/// Enables every command that needs a data window only while openWindows is non-empty;
		/// callers run it after any add or remove. It also re-asserts AllowDrop.
		/// </summary>
		public void UpdateMenus() 
		{
			AllowDrop               = true;
			itemFileClose.Enabled      = (openWindows.Count > 0);
			itemFileProperties.Enabled = (openWindows.Count > 0);
			itemFilePrint.Enabled      = (openWindows.Count > 0);
			itemFilePrintPreview.Enabled = (openWindows.Count > 0);
			itemFileCloseAll.Enabled   = (openWindows.Count > 0);
			itemWindow.Enabled         = (openWindows.Count > 0);
			itemViewSpreadsheet.Enabled= (openWindows.Count > 0);
		}

		/// <summary>
		/// Lets the user pick one or more files; the designer sets Multiselect. Nothing happens on
		/// Cancel.
		/// </summary>
		private void OpenFile()
		{
			if (openFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
				// Repaints the main form after the dialog closes and before the loads, which may
				// be slow.
				this.Refresh();
				foreach (string s in openFileDialog.FileNames) {
					OpenSpecificFile(s);
				}
				if (openFileDialog.FileNames.Length > 1) {
					LayoutMdi(MdiLayout.Cascade);
				}
			}
		}

		/// <summary>
		/// Builds a DisplayForm for the path and keeps it only when it reports OpenFileOk; a failed
		/// load is dropped without being tracked or shown. Each new window takes the current
		/// smoothing choice before it is shown.
		/// </summary>
		private void OpenSpecificFile(string fileName)
		{
			this.Cursor = Cursors.WaitCursor;
			DisplayForm	displayForm	= new DisplayForm(this, fileName);
			if (displayForm.OpenFileOk) {
				displayForm.SetSmoothTraces(itemSmoothTraces.Checked);
				openWindows.Add(displayForm);
				// The parent is set before the window is maximised and shown, and FixIcon runs
				// after Show because it looks for the system-menu item the menu strip carries
				// while a maximised child is present.
				displayForm.MdiParent = this;
				displayForm.WindowState = FormWindowState.Maximized;
				displayForm.Show();
				FixIcon(displayForm);
				UpdateMenus();
			}
			this.Cursor = Cursors.Default;
		}

		/// <summary>
		/// When the first menu strip item is the MDI system-menu item, replaces its image with the
		/// child's icon, scaled to the old image's size. For example, a 16x16 existing image yields
		/// a 16x16 bitmap with the icon drawn into it.
		/// </summary>
		private void FixIcon(DisplayForm displayForm)
		{
			if ("System.Windows.Forms.MdiControlStrip+SystemMenuItem" == menuStrip.Items[0].ToString()) {
				int	w = menuStrip.Items[0].Image.Width;
				int	h = menuStrip.Items[0].Image.Height;
				int oldHeight = menuStrip.Height;
				Bitmap iconBitmap = new Bitmap(w,h);
				using(Graphics g = Graphics.FromImage(iconBitmap))
				using(Bitmap icon = displayForm.Icon.ToBitmap()) {
					g.DrawImage(icon, 0, 0, w, h);
				}
				// The old image is disposed only after the new one is in place, and the strip
				// height is then put back, so the image swap cannot leave the menu bar taller or
				// shorter.
				Image oldImage = menuStrip.Items[0].Image;
				menuStrip.Items[0].Image = iconBitmap;
				oldImage.Dispose();
				menuStrip.Height = oldHeight;
			}
		}

		/// <summary>
		/// Closes children one at a time through ActiveMdiChild. Closing the active window normally
		/// activates another, so the loop ends when none is left; each window leaves openWindows
		/// before it closes.
		/// </summary>
		private void CloseAllWindows()
		{
			// Take it one window at a time
			DisplayForm	window = (DisplayForm)this.ActiveMdiChild;
			while (window != null) {
				openWindows.Remove(window);
				window.Close();
				window = (DisplayForm)this.ActiveMdiChild;
			}
			UpdateMenus();
		}

		/// <summary>
		/// Public hook that drops whichever child is active at the call from openWindows.
		/// ArrayList.Remove ignores an item that isn't present, so a window already removed by
		/// Close or Close All is harmless here.
		/// </summary>
		public void MdiFormClosed()
		{
			DisplayForm	displayForm = (DisplayForm)this.ActiveMdiChild;
			if (displayForm != null) {
				openWindows.Remove(displayForm);
			}
			UpdateMenus();
		}

		/// <summary>
		/// Only file drops are accepted; any other data gets DragDropEffects.None, so no DragDrop
		/// follows for it.
		/// </summary>
		private void MainForm_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{
			if (e.Data.GetDataPresent(DataFormats.FileDrop)) {
				e.Effect = DragDropEffects.Copy;
			}
			else {
				e.Effect = DragDropEffects.None;
			}
		}

		/// <summary>
		/// Queues one OpenSpecificFile call per dropped path with BeginInvoke, so the drop finishes
		/// before any file loads. Files open in drop order, without the cascade that multi-file
		/// opens get.
		/// </summary>
		private void MainForm_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{
			try {
				Array paths = (Array)e.Data.GetData(DataFormats.FileDrop);
				if (paths != null) {
					for (int i = 0; i < paths.Length; i++) {
						string path = paths.GetValue(i).ToString();
						this.BeginInvoke(m_DelegateOpenFile, path);
						this.Activate();
					}
				}

			}
			catch (System.Exception) {
			}
		}

		/// <summary>
		/// One Click handler for every menu item, which picks the action by comparing the sender
		/// with each item field. An item that matches no branch does nothing.
		/// </summary>
		private void menuClick(object sender, System.EventArgs e)
		{
			// Config External Sensors
			if (sender.Equals(itemConfigExternalSensors)) {
				// Copies both external-sensor setups into the dialog. Only on OK are they copied
				// back, saved once, and pushed to every open window through ApplyLimits; Cancel
				// leaves the settings untouched.
				ExternalSensorsForm externalSensorsForm = new ExternalSensorsForm();
				externalSensorsForm.Ext1Units           = settings.Ext1Units;
				externalSensorsForm.Ext1ShowUpperLimit  = settings.Ext1ShowUpperLimit;
				externalSensorsForm.Ext1UpperLimit      = settings.Ext1UpperLimit;
				externalSensorsForm.Ext1ShowLowerLimit  = settings.Ext1ShowLowerLimit;
				externalSensorsForm.Ext1LowerLimit      = settings.Ext1LowerLimit;
				externalSensorsForm.Ext1Max             = settings.Ext1Max;
				externalSensorsForm.Ext1Min             = settings.Ext1Min;
				externalSensorsForm.Ext1Decimals        = settings.Ext1Decimals;
				externalSensorsForm.Ext2Units           = settings.Ext2Units;
				externalSensorsForm.Ext2ShowUpperLimit  = settings.Ext2ShowUpperLimit;
				externalSensorsForm.Ext2UpperLimit      = settings.Ext2UpperLimit;
				externalSensorsForm.Ext2ShowLowerLimit  = settings.Ext2ShowLowerLimit;
				externalSensorsForm.Ext2LowerLimit      = settings.Ext2LowerLimit;
				externalSensorsForm.Ext2Max             = settings.Ext2Max;
				externalSensorsForm.Ext2Min             = settings.Ext2Min;
				externalSensorsForm.Ext2Decimals        = settings.Ext2Decimals;
				if (externalSensorsForm.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
					settings.Ext1Units            = externalSensorsForm.Ext1Units;
					settings.Ext1ShowUpperLimit   = externalSensorsForm.Ext1ShowUpperLimit;
					settings.Ext1UpperLimit       = externalSensorsForm.Ext1UpperLimit;
					settings.Ext1ShowLowerLimit   = externalSensorsForm.Ext1ShowLowerLimit;
					settings.Ext1LowerLimit       = externalSensorsForm.Ext1LowerLimit;
					settings.Ext1Max              = externalSensorsForm.Ext1Max;
					settings.Ext1Min              = externalSensorsForm.Ext1Min;
					settings.Ext1Decimals         = externalSensorsForm.Ext1Decimals;
					settings.Ext2Units            = externalSensorsForm.Ext2Units;
					settings.Ext2ShowUpperLimit   = externalSensorsForm.Ext2ShowUpperLimit;
					settings.Ext2UpperLimit       = externalSensorsForm.Ext2UpperLimit;
					settings.Ext2ShowLowerLimit   = externalSensorsForm.Ext2ShowLowerLimit;
					settings.Ext2LowerLimit       = externalSensorsForm.Ext2LowerLimit;
					settings.Ext2Max              = externalSensorsForm.Ext2Max;
					settings.Ext2Min              = externalSensorsForm.Ext2Min;
					settings.Ext2Decimals         = externalSensorsForm.Ext2Decimals;
					settings.Save();

					foreach (DisplayForm window in openWindows) {
						window.ApplyLimits();
					}
				}
			}

			// View -> Spreadsheet
			else if (sender.Equals(itemViewSpreadsheet)) {
				// Acts on the active child only; with no child open nothing happens, and
				// UpdateMenus also disables the item then.
				DisplayForm	displayForm = (DisplayForm)this.ActiveMdiChild;
				if (displayForm != null) {
					displayForm.ShowSpreadsheet();
				}
			}

			// Smooth Traces
			else if (sender.Equals(itemSmoothTraces)) {
				// The item's check state is flipped here by hand, then persisted and pushed to
				// every open window. Windows opened later pick it up in OpenSpecificFile.
				itemSmoothTraces.Checked = !itemSmoothTraces.Checked;
				settings.SmoothTraces = itemSmoothTraces.Checked;
				settings.Save();

				foreach (DisplayForm window in openWindows) {
					window.SetSmoothTraces(itemSmoothTraces.Checked);
				}
			}
			// Help -> About
			else if (sender.Equals(itemHelpAbout)) {
				// Shown modally and disposed straight after it closes.
				AboutForm	aboutForm = new AboutForm(this);
				aboutForm.FormBorderStyle = FormBorderStyle.FixedToolWindow;
				aboutForm.StartPosition = FormStartPosition.CenterScreen;
				aboutForm.showPeriod = 0;
				aboutForm.ShowDialog();
				aboutForm.Dispose();
			}
			// File -> Exit
			else if (sender.Equals(itemFileExit)) {
				// Closing the main form also closes its MDI children.
				this.Close();
			}
			// File -> Open
			else if (sender.Equals(itemFileOpen)) {
				this.OpenFile();
			}
			// File -> Close
			else if (sender.Equals(itemFileClose)) {
				// Mirrors MdiFormClosed: the active window leaves openWindows before it closes,
				// then the menus are refreshed.
				DisplayForm	displayForm = (DisplayForm)this.ActiveMdiChild;
				if (displayForm != null) {
					openWindows.Remove(displayForm);
					displayForm.Close();
				}
				UpdateMenus();
			}
			// File -> Close All
			else if (sender.Equals(itemFileCloseAll)) {
				CloseAllWindows();
			}
			// File -> Page Setup
			else if (sender.Equals(itemFilePageSetup)) {
				// Orientation and margins are saved only on OK, and the constructor reloads them
				// on the next start.
				if (pageSetupDialog.ShowDialog() == DialogResult.OK) {
					settings.PrintOrientationLandscape = pageSetupDialog.PageSettings.Landscape;
					settings.PrintMarginTop            = pageSetupDialog.PageSettings.Margins.Top;
					settings.PrintMarginLeft           = pageSetupDialog.PageSettings.Margins.Left;
					settings.PrintMarginRight          = pageSetupDialog.PageSettings.Margins.Right;
					settings.PrintMarginBottom         = pageSetupDialog.PageSettings.Margins.Bottom;
					settings.Save();
				}
			}
			// File -> Print Preview
			else if (sender.Equals(itemFilePrintPreview)) {
				// The shared document gets the controller each branch needs, since Mono leaves
				// the last one on it.
				printDocument.PrintController = new PreviewPrintController();
				// Preview and print both raise PrintPage on printDocument, which draws the active
				// child.
				printPreviewDialog.ShowDialog();
			}
			// File -> Print
			else if (sender.Equals(itemFilePrint)) {
				if (DialogResult.OK == printDialog.ShowDialog()) {
					// StandardPrintController prints without the default printing-status dialog;
					// the printer chosen in printDialog applies because that dialog is bound to
					// printDocument.
					printDocument.PrintController = new StandardPrintController();
					printDocument.Print();
				}
			}
			// Window -> Tile
			else if (sender.Equals(itemTile)) {
				LayoutMdi(MdiLayout.TileVertical);
			}
			// Window -> Cascade
			else if (sender.Equals(itemCascade)) {
				LayoutMdi(MdiLayout.Cascade);
			}
			// Window -> Arrange Icons
			else if (sender.Equals(itemArrangeIcons)) {
				LayoutMdi(MdiLayout.ArrangeIcons);
			}

			// Setup -> Colours
			else if (sender.Equals(itemColours)) {
				// Loads the six trace colours through the ColorForTrace properties. On OK each is
				// written back through a setter that saves on its own, so six saves happen before
				// the open windows redraw with UpdateColours. The dialog is disposed whether or
				// not OK was chosen.
				ColoursForm coloursForm = new ColoursForm();
				coloursForm.Trace1 = this.ColorForTrace1;
				coloursForm.Trace2 = this.ColorForTrace2;
				coloursForm.Trace3 = this.ColorForTrace3;
				coloursForm.Trace4 = this.ColorForTrace4;
				coloursForm.Trace5 = this.ColorForTrace5;
				coloursForm.Trace6 = this.ColorForTrace6;
				if (coloursForm.ShowDialog() == DialogResult.OK) {
					this.ColorForTrace1 = coloursForm.Trace1;
					this.ColorForTrace2 = coloursForm.Trace2;
					this.ColorForTrace3 = coloursForm.Trace3;
					this.ColorForTrace4 = coloursForm.Trace4;
					this.ColorForTrace5 = coloursForm.Trace5;
					this.ColorForTrace6 = coloursForm.Trace6;
					foreach (DisplayForm window in openWindows) {
						window.UpdateColours();
					}
				}
				coloursForm.Dispose();
			}
			// Setup -> Limits
			else if (sender.Equals(itemLimits)) {
				LimitsForm limitsForm = new LimitsForm();
				// Stored limit values are loaded into the dialog only when standard 0 is selected;
				// for any other standard the dialog keeps its own values.
				limitsForm.SelectedStandard = settings.SelectedStandard;
				if (settings.SelectedStandard == 0) {
					limitsForm.MaxCO  = settings.MaxCO;
					limitsForm.MaxCO2 = settings.MaxCO2;
					limitsForm.MaxO2  = settings.MaxO2;
					limitsForm.MinO2  = settings.MinO2;
					limitsForm.MaxDew = settings.MaxDew;
					limitsForm.MinDew = settings.MinDew;
				}
				// On OK all six limits are written whatever standard was chosen. The dialog reads
				// and writes the stored values directly, without the divide-by-ten scaling of the
				// MaxCO, MaxO2 and MaxDew properties below.
				if (limitsForm.ShowDialog() == DialogResult.OK) {
					settings.SelectedStandard = limitsForm.SelectedStandard;
					settings.MaxCO            = limitsForm.MaxCO;
					settings.MaxCO2           = limitsForm.MaxCO2;
					settings.MaxO2            = limitsForm.MaxO2;
					settings.MinO2            = limitsForm.MinO2;
					settings.MaxDew           = limitsForm.MaxDew;
					settings.MinDew           = limitsForm.MinDew;
					settings.Save();

					foreach (DisplayForm window in openWindows) {
						window.ApplyLimits();
					}
				}
			}
		}

		/// <summary>
		/// Shared PrintPage handler for print and preview that hands the page to the active child.
		/// With no active child the page stays blank, and since HasMorePages is left false, one
		/// page is produced.
		/// </summary>
		private void PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
		{
			DisplayForm	displayForm = (DisplayForm)this.ActiveMdiChild;
			if (displayForm != null) {
				displayForm.PrintPage(e);
			}
		}

		/// <summary>
		/// Colours are stored as 32-bit ARGB integers, so alpha survives the round trip; each
		/// setter saves immediately, and the five properties after this one work the same way.
		/// </summary>
		public System.Drawing.Color ColorForTrace1 {
			get {
				return Color.FromArgb(settings.ColorTrace1);
			}
			set {
				settings.ColorTrace1 = value.ToArgb();
				settings.Save();
			}
		}
		public System.Drawing.Color ColorForTrace2 {
			get {
				return Color.FromArgb(settings.ColorTrace2);
			}
			set {
				settings.ColorTrace2 = value.ToArgb();
				settings.Save();
			}
		}
		public System.Drawing.Color ColorForTrace3 {
			get {
				return Color.FromArgb(settings.ColorTrace3);
			}
			set {
				settings.ColorTrace3 = value.ToArgb();
				settings.Save();
			}
		}
		public System.Drawing.Color ColorForTrace4 {
			get {
				return Color.FromArgb(settings.ColorTrace4);
			}
			set {
				settings.ColorTrace4 = value.ToArgb();
				settings.Save();
			}
		}
		public System.Drawing.Color ColorForTrace5 {
			get {
				return Color.FromArgb(settings.ColorTrace5);
			}
			set {
				settings.ColorTrace5 = value.ToArgb();
				settings.Save();
			}
		}
		public System.Drawing.Color ColorForTrace6 {
			get {
				return Color.FromArgb(settings.ColorTrace6);
			}
			set {
				settings.ColorTrace6 = value.ToArgb();
				settings.Save();
			}
		}

		/// <summary>
		/// Read-only view of the limits standard chosen in the Limits dialog.
		/// </summary>
		public int SelectedStandard {
			get {
				return settings.SelectedStandard;
			}
		}
		/// <summary>
		/// The SS_ properties from here on pass straight through to settings, and each setter saves
		/// at once, so every single change is written to disk.
		/// </summary>
		public bool SS_ShowMinAirTemp {
			get {
				return settings.SS_ShowMinAirTemp;
			}
			set {
				settings.SS_ShowMinAirTemp = value;
				settings.Save();
			}
		}
		public bool SS_ShowMaxAirTemp {
			get {
				return settings.SS_ShowMaxAirTemp;
			}
			set {
				settings.SS_ShowMaxAirTemp = value;
				settings.Save();
			}
		}
		public bool SS_ShowAveAirTemp {
			get {
				return settings.SS_ShowAveAirTemp;
			}
			set {
				settings.SS_ShowAveAirTemp = value;
				settings.Save();
			}
		}
		public bool SS_ShowMinAmbTemp {
			get {
				return settings.SS_ShowMinAmbTemp;
			}
			set {
				settings.SS_ShowMinAmbTemp = value;
				settings.Save();
			}
		}
		public bool SS_ShowMaxAmbTemp {
			get {
				return settings.SS_ShowMaxAmbTemp;
			}
			set {
				settings.SS_ShowMaxAmbTemp = value;
				settings.Save();
			}
		}
		public bool SS_ShowAveAmbTemp {
			get {
				return settings.SS_ShowAveAmbTemp;
			}
			set {
				settings.SS_ShowAveAmbTemp = value;
				settings.Save();
			}
		}
		public bool SS_ShowMinDewPoint {
			get {
				return settings.SS_ShowMinDewPoint;
			}
			set {
				settings.SS_ShowMinDewPoint = value;
				settings.Save();
			}
		}
		public bool SS_ShowMaxDewPoint {
			get {
				return settings.SS_ShowMaxDewPoint;
			}
			set {
				settings.SS_ShowMaxDewPoint = value;
				settings.Save();
			}
		}
		public bool SS_ShowAveDewPoint {
			get {
				return settings.SS_ShowAveDewPoint;
			}
			set {
				settings.SS_ShowAveDewPoint = value;
				settings.Save();
			}
		}
		public bool SS_ShowMinO2 {
			get {
				return settings.SS_ShowMinO2;
			}
			set {
				settings.SS_ShowMinO2 = value;
				settings.Save();
			}
		}
		public bool SS_ShowMaxO2 {
			get {
				return settings.SS_ShowMaxO2;
			}
			set {
				settings.SS_ShowMaxO2 = value;
				settings.Save();
			}
		}
		public bool SS_ShowAveO2 {
			get {
				return settings.SS_ShowAveO2;
			}
			set {
				settings.SS_ShowAveO2 = value;
				settings.Save();
			}
		}
		public bool SS_ShowMinBar {
			get {
				return settings.SS_ShowMinBar;
			}
			set {
				settings.SS_ShowMinBar = value;
				settings.Save();
			}
		}
		public bool SS_ShowMaxBar {
			get {
				return settings.SS_ShowMaxBar;
			}
			set {
				settings.SS_ShowMaxBar = value;
				settings.Save();
			}
		}
		public bool SS_ShowAveBar {
			get {
				return settings.SS_ShowAveBar;
			}
			set {
				settings.SS_ShowAveBar = value;
				settings.Save();
			}
		}
		public bool SS_ShowMinCO2 {
			get {
				return settings.SS_ShowMinCO2;
			}
			set {
				settings.SS_ShowMinCO2 = value;
				settings.Save();
			}
		}
		public bool SS_ShowMaxCO2 {
			get {
				return settings.SS_ShowMaxCO2;
			}
			set {
				settings.SS_ShowMaxCO2 = value;
				settings.Save();
			}
		}
		public bool SS_ShowAveCO2 {
			get {
				return settings.SS_ShowAveCO2;
			}
			set {
				settings.SS_ShowAveCO2 = value;
				settings.Save();
			}
		}
		public bool SS_ShowMaxCO {
			get {
				return settings.SS_ShowMaxCO;
			}
			set {
				settings.SS_ShowMaxCO = value;
				settings.Save();
			}
		}
		public bool SS_ShowMinCO {
			get {
				return settings.SS_ShowMinCO;
			}
			set {
				settings.SS_ShowMinCO = value;
				settings.Save();
			}
		}
		public bool SS_ShowAveCO {
			get {
				return settings.SS_ShowAveCO;
			}
			set {
				settings.SS_ShowAveCO = value;
				settings.Save();
			}
		}
		public bool SS_ShowOilImpactor {
			get {
				return settings.SS_ShowOilImpactor;
			}
			set {
				settings.SS_ShowOilImpactor = value;
				settings.Save();
			}
		}
		public bool SS_ShowOilTube {
			get {
				return settings.SS_ShowOilTube;
			}
			set {
				settings.SS_ShowOilTube = value;
				settings.Save();
			}
		}
		public bool SS_ShowSO2 {
			get {
				return settings.SS_ShowSO2;
			}
			set {
				settings.SS_ShowSO2 = value;
				settings.Save();
			}
		}
		public bool SS_ShowNOx {
			get {
				return settings.SS_ShowNOx;
			}
			set {
				settings.SS_ShowNOx = value;
				settings.Save();
			}
		}
		public bool SS_ShowPoly {
			get {
				return settings.SS_ShowPoly;
			}
			set {
				settings.SS_ShowPoly = value;
				settings.Save();
			}
		}
		public bool SS_Aggregate {
			get {
				return settings.SS_Aggregate;
			}
			set {
				settings.SS_Aggregate = value;
				settings.Save();
			}
		}
		public bool SS_First {
			get {
				return settings.SS_First;
			}
			set {
				settings.SS_First = value;
				settings.Save();
			}
		}
		public bool SS_Average {
			get {
				return settings.SS_Average;
			}
			set {
				settings.SS_Average = value;
				settings.Save();
			}
		}
		public bool SS_Maximum {
			get {
				return settings.SS_Maximum;
			}
			set {
				settings.SS_Maximum = value;
				settings.Save();
			}
		}
		public bool SS_Minimum {
			get {
				return settings.SS_Minimum;
			}
			set {
				settings.SS_Minimum = value;
				settings.Save();
			}
		}
		/// <summary>
		/// Stored as int. The casts are unchecked, so a stored -1 reads back as 4294967295, and a
		/// value above int.MaxValue is stored as a negative number.
		/// </summary>
		public uint SS_AggregateInterval {
			get {
				return (uint)settings.SS_AggregateInterval;
			}
			set {
				settings.SS_AggregateInterval = (int)value;
				settings.Save();
			}
		}
		public bool SS_IncludeHeadder {
			get {
				return settings.SS_IncludeHeadder;
			}
			set {
				settings.SS_IncludeHeadder = value;
				settings.Save();
			}
		}
		public bool SS_ShowFailuresOnly {
			get {
				return settings.SS_ShowFailuresOnly;
			}
			set {
				settings.SS_ShowFailuresOnly = value;
				settings.Save();
			}
		}
		public bool SS_ShowOnlineParameters {
			get {
				return settings.SS_ShowOnlineParameters;
			}
			set {
				settings.SS_ShowOnlineParameters = value;
				settings.Save();
			}
		}
		public bool SS_ShowPointParameters {
			get {
				return settings.SS_ShowPointParameters;
			}
			set {
				settings.SS_ShowPointParameters = value;
				settings.Save();
			}
		}
		public bool SS_ShowMaxExt1 {
			get {
				return settings.SS_ShowMaxExt1;
			}
			set {
				settings.SS_ShowMaxExt1 = value;
				settings.Save();
			}
		}
		public bool SS_ShowMinExt1 {
			get {
				return settings.SS_ShowMinExt1;
			}
			set {
				settings.SS_ShowMinExt1 = value;
				settings.Save();
			}
		}
		public bool SS_ShowAveExt1 {
			get {
				return settings.SS_ShowAveExt1;
			}
			set {
				settings.SS_ShowAveExt1 = value;
				settings.Save();
			}
		}
		public bool SS_ShowMaxExt2 {
			get {
				return settings.SS_ShowMaxExt2;
			}
			set {
				settings.SS_ShowMaxExt2 = value;
				settings.Save();
			}
		}
		public bool SS_ShowMinExt2 {
			get {
				return settings.SS_ShowMinExt2;
			}
			set {
				settings.SS_ShowMinExt2 = value;
				settings.Save();
			}
		}
		public bool SS_ShowAveExt2 {
			get {
				return settings.SS_ShowAveExt2;
			}
			set {
				settings.SS_ShowAveExt2 = value;
				settings.Save();
			}
		}
		/// <summary>
		/// Stored as ten times the value shown: setting 12.5 stores 125, and reading 125 returns
		/// 12.5. MinH2O, MaxDew, MinDew, MaxO2, MinO2 and MaxCO use the same scaling.
		/// </summary>
		public float MaxH2O {
			get {
				return ((float)settings.MaxH2O) / 10.0F;
			}
			set {
				settings.MaxH2O = value * 10.0F;
				settings.Save();
			}
		}
		public float MinH2O {
			get {
				return ((float)settings.MinH2O) / 10.0F;
			}
			set {
				settings.MinH2O = value * 10.0F;
				settings.Save();
			}
		}
		public float MaxDew {
			get {
				return ((float)settings.MaxDew) / 10.0F;
			}
			set {
				settings.MaxDew = value * 10.0F;
				settings.Save();
			}
		}
		public float MinDew {
			get {
				return ((float)settings.MinDew) / 10.0F;
			}
			set {
				settings.MinDew = value * 10.0F;
				settings.Save();
			}
		}
		public float MaxO2 {
			get {
				return (float)settings.MaxO2 / 10.0F;
			}
			set {
				settings.MaxO2 = value * 10.0F;
				settings.Save();
			}
		}
		public float MinO2 {
			get {
				return (float)settings.MinO2 / 10.0F;
			}
			set {
				settings.MinO2 = value * 10.0F;
				settings.Save();
			}
		}
		/// <summary>
		/// Unlike the neighbouring limits, CO2 is stored and returned unscaled.
		/// </summary>
		public float MaxCO2 {
			get {
				return (float)settings.MaxCO2;
			}
			set {
				settings.MaxCO2 = value;
				settings.Save();
			}
		}
		public float MaxCO {
			get {
				return (float)settings.MaxCO / 10.0F;
			}
			set {
				settings.MaxCO = value * 10.0F;
				settings.Save();
			}
		}
		/// <summary>
		/// Ext1 and Ext2 values below pass straight through to settings and save on each set; the
		/// External Sensors dialog writes settings directly rather than through these properties.
		/// </summary>
		public string Ext1Units {
			get {
				return settings.Ext1Units;
			}
			set {
				settings.Ext1Units = value;
				settings.Save();
			}
		}
		public float Ext1Max {
			get {
				return settings.Ext1Max;
			}
			set {
				settings.Ext1Max = value;
				settings.Save();
			}
		}
		public float Ext1Min {
			get {
				return settings.Ext1Min;
			}
			set {
				settings.Ext1Min = value;
				settings.Save();
			}
		}
		/// <summary>
		/// Decimal places for sensor 1; the stored value is cast to ushort on read.
		/// </summary>
		public ushort Ext1Decimals {
			get {
				return (ushort)settings.Ext1Decimals;
			}
			set {
				settings.Ext1Decimals = value;
				settings.Save();
			}
		}
		public float Ext1UpperLimit {
			get {
				return settings.Ext1UpperLimit;
			}
			set {
				settings.Ext1UpperLimit = value;
				settings.Save();
			}
		}
		public float Ext1LowerLimit {
			get {
				return settings.Ext1LowerLimit;
			}
			set {
				settings.Ext1LowerLimit = value;
				settings.Save();
			}
		}
		public bool Ext1ShowUpperLimit {
			get {
				return settings.Ext1ShowUpperLimit;
			}
			set {
				settings.Ext1ShowUpperLimit = value;
				settings.Save();
			}
		}
		public bool Ext1ShowLowerLimit {
			get {
				return settings.Ext1ShowLowerLimit;
			}
			set {
				settings.Ext1ShowLowerLimit = value;
				settings.Save();
			}
		}
		public string Ext2Units {
			get {
				return settings.Ext2Units;
			}
			set {
				settings.Ext2Units = value;
				settings.Save();
			}
		}
		public float Ext2Max {
			get {
				return settings.Ext2Max;
			}
			set {
				settings.Ext2Max = value;
				settings.Save();
			}
		}
		public float Ext2Min {
			get {
				return settings.Ext2Min;
			}
			set {
				settings.Ext2Min = value;
				settings.Save();
			}
		}
		public ushort Ext2Decimals {
			get {
				return (ushort)settings.Ext2Decimals;
			}
			set {
				settings.Ext2Decimals = value;
				settings.Save();
			}
		}
		public float Ext2UpperLimit {
			get {
				return settings.Ext2UpperLimit;
			}
			set {
				settings.Ext2UpperLimit = value;
				settings.Save();
			}
		}
		public float Ext2LowerLimit {
			get {
				return settings.Ext2LowerLimit;
			}
			set {
				settings.Ext2LowerLimit = value;
				settings.Save();
			}
		}
		public bool Ext2ShowUpperLimit {
			get {
				return settings.Ext2ShowUpperLimit;
			}
			set {
				settings.Ext2ShowUpperLimit = value;
				settings.Save();
			}
		}
		public bool Ext2ShowLowerLimit {
			get {
				return settings.Ext2ShowLowerLimit;
			}
			set {
				settings.Ext2ShowLowerLimit = value;
				settings.Save();
			}
		}
		/// <summary>
		/// Turns the decimal-place count into a power of ten: 0 gives 1, 1 gives 10, 2 gives 100
		/// and 3 gives 1000. Any count above 3 falls through and returns 0.
		/// </summary>
		public int Ext1Multiplier {
			get {
				int	multiplier = 0;
				switch (Ext1Decimals) {
					case 0:
						multiplier = 1;
						break;
					case 1:
						multiplier = 10;
						break;
					case 2:
						multiplier = 100;
						break;
					case 3:
						multiplier = 1000;
						break;
				}
				return multiplier;
			}
		}
		/// <summary>
		/// Same mapping for sensor 2: for example, Ext2Decimals 3 gives 1000, and 4 or more gives
		/// 0.
		/// </summary>
		public int Ext2Multiplier {
			get {
				int	multiplier = 0;
				switch (Ext2Decimals) {
					case 0:
						multiplier = 1;
						break;
					case 1:
						multiplier = 10;
						break;
					case 2:
						multiplier = 100;
						break;
					case 3:
						multiplier = 1000;
						break;
				}
				return multiplier;
			}
		}


		#region Windows Form Designer generated code
		/// <summary>
		/// Disposes the designer's component container, then the base form.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if (components != null) 
					components.Dispose();
			}
			base.Dispose( disposing );
		}
		/// <summary>
		/// Builds the menus and dialogs, with every menu item's Click routed to menuClick. It makes
		/// itemWindow the MDI window list, shares printDocument among the preview, print and page
		/// setup dialogs, and wires PrintPage and the drag events.
		/// </summary>
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager (typeof(MainForm));
			this.menuStrip = new System.Windows.Forms.MenuStrip();
			this.itemFile = new System.Windows.Forms.ToolStripMenuItem();
			this.itemFileOpen = new System.Windows.Forms.ToolStripMenuItem();
			this.itemFileClose = new System.Windows.Forms.ToolStripMenuItem();
			this.itemFileCloseAll = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
			this.itemFilePageSetup = new System.Windows.Forms.ToolStripMenuItem();
			this.itemFilePrint = new System.Windows.Forms.ToolStripMenuItem();
			this.itemFilePrintPreview = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
			this.itemFileProperties = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.itemFileExit = new System.Windows.Forms.ToolStripMenuItem();
			this.itemView = new System.Windows.Forms.ToolStripMenuItem();
			this.itemViewSpreadsheet = new System.Windows.Forms.ToolStripMenuItem();
			this.itemSetup = new System.Windows.Forms.ToolStripMenuItem();
			this.itemSmoothTraces = new System.Windows.Forms.ToolStripMenuItem();
			this.itemColours = new System.Windows.Forms.ToolStripMenuItem();
			this.itemLimits = new System.Windows.Forms.ToolStripMenuItem();
			this.itemConfigExternalSensors = new System.Windows.Forms.ToolStripMenuItem();
			this.itemWindow = new System.Windows.Forms.ToolStripMenuItem();
			this.itemTile = new System.Windows.Forms.ToolStripMenuItem();
			this.itemCascade = new System.Windows.Forms.ToolStripMenuItem();
			this.itemArrangeIcons = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
			this.itemHelp = new System.Windows.Forms.ToolStripMenuItem();
			this.itemHelpAbout = new System.Windows.Forms.ToolStripMenuItem();
			this.openFileDialog = new System.Windows.Forms.OpenFileDialog();
			this.printPreviewDialog = new System.Windows.Forms.PrintPreviewDialog();
			this.printDocument = new System.Drawing.Printing.PrintDocument();
			this.printDialog = new System.Windows.Forms.PrintDialog();
			this.pageSetupDialog = new System.Windows.Forms.PageSetupDialog();
			this.menuStrip.SuspendLayout();
			this.SuspendLayout();
			this.menuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.itemFile,
            this.itemView,
            this.itemSetup,
            this.itemWindow,
            this.itemHelp});
			resources.ApplyResources(this.menuStrip, "menuStrip");
			this.menuStrip.MdiWindowListItem = this.itemWindow;
			this.menuStrip.Name = "menuStrip";
			this.itemFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.itemFileOpen,
            this.itemFileClose,
            this.itemFileCloseAll,
            this.toolStripSeparator4,
            this.itemFilePageSetup,
            this.itemFilePrint,
            this.itemFilePrintPreview,
            this.toolStripSeparator3,
            this.itemFileProperties,
            this.toolStripSeparator1,
            this.itemFileExit});
			this.itemFile.Name = "itemFile";
			resources.ApplyResources(this.itemFile, "itemFile");
			resources.ApplyResources(this.itemFileOpen, "itemFileOpen");
			this.itemFileOpen.Name = "itemFileOpen";
			this.itemFileOpen.Click += new System.EventHandler(this.menuClick);
			this.itemFileClose.Name = "itemFileClose";
			resources.ApplyResources(this.itemFileClose, "itemFileClose");
			this.itemFileClose.Click += new System.EventHandler(this.menuClick);
			this.itemFileCloseAll.Name = "itemFileCloseAll";
			resources.ApplyResources(this.itemFileCloseAll, "itemFileCloseAll");
			this.itemFileCloseAll.Click += new System.EventHandler(this.menuClick);
			this.toolStripSeparator4.Name = "toolStripSeparator4";
			resources.ApplyResources(this.toolStripSeparator4, "toolStripSeparator4");
			this.itemFilePageSetup.Name = "itemFilePageSetup";
			resources.ApplyResources(this.itemFilePageSetup, "itemFilePageSetup");
			this.itemFilePageSetup.Click += new System.EventHandler(this.menuClick);
			resources.ApplyResources(this.itemFilePrint, "itemFilePrint");
			this.itemFilePrint.Name = "itemFilePrint";
			this.itemFilePrint.Click += new System.EventHandler(this.menuClick);
			resources.ApplyResources(this.itemFilePrintPreview, "itemFilePrintPreview");
			this.itemFilePrintPreview.Name = "itemFilePrintPreview";
			this.itemFilePrintPreview.Click += new System.EventHandler(this.menuClick);
			this.toolStripSeparator3.Name = "toolStripSeparator3";
			resources.ApplyResources(this.toolStripSeparator3, "toolStripSeparator3");
			this.itemFileProperties.Name = "itemFileProperties";
			resources.ApplyResources(this.itemFileProperties, "itemFileProperties");
			this.itemFileProperties.Click += new System.EventHandler(this.menuClick);
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
			this.itemFileExit.Name = "itemFileExit";
			resources.ApplyResources(this.itemFileExit, "itemFileExit");
			this.itemFileExit.Click += new System.EventHandler(this.menuClick);
			this.itemView.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.itemViewSpreadsheet});
			this.itemView.Name = "itemView";
			resources.ApplyResources(this.itemView, "itemView");
			this.itemViewSpreadsheet.Name = "itemViewSpreadsheet";
			resources.ApplyResources(this.itemViewSpreadsheet, "itemViewSpreadsheet");
			this.itemViewSpreadsheet.Click += new System.EventHandler(this.menuClick);
			this.itemSetup.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.itemSmoothTraces,
            this.itemColours,
            this.itemLimits,
            this.itemConfigExternalSensors});
			this.itemSetup.Name = "itemSetup";
			resources.ApplyResources(this.itemSetup, "itemSetup");
			this.itemSmoothTraces.Name = "itemSmoothTraces";
			resources.ApplyResources(this.itemSmoothTraces, "itemSmoothTraces");
			this.itemSmoothTraces.Click += new System.EventHandler(this.menuClick);
			this.itemColours.Name = "itemColours";
			resources.ApplyResources(this.itemColours, "itemColours");
			this.itemColours.Click += new System.EventHandler(this.menuClick);
			this.itemLimits.Name = "itemLimits";
			resources.ApplyResources(this.itemLimits, "itemLimits");
			this.itemLimits.Click += new System.EventHandler(this.menuClick);
			this.itemConfigExternalSensors.Name = "itemConfigExternalSensors";
			resources.ApplyResources(this.itemConfigExternalSensors, "itemConfigExternalSensors");
			this.itemConfigExternalSensors.Click += new System.EventHandler(this.menuClick);
			this.itemWindow.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.itemTile,
            this.itemCascade,
            this.itemArrangeIcons,
            this.toolStripSeparator2});
			this.itemWindow.Name = "itemWindow";
			resources.ApplyResources(this.itemWindow, "itemWindow");
			this.itemTile.Name = "itemTile";
			resources.ApplyResources(this.itemTile, "itemTile");
			this.itemTile.Click += new System.EventHandler(this.menuClick);
			this.itemCascade.Name = "itemCascade";
			resources.ApplyResources(this.itemCascade, "itemCascade");
			this.itemCascade.Click += new System.EventHandler(this.menuClick);
			this.itemArrangeIcons.Name = "itemArrangeIcons";
			resources.ApplyResources(this.itemArrangeIcons, "itemArrangeIcons");
			this.itemArrangeIcons.Click += new System.EventHandler(this.menuClick);
			this.toolStripSeparator2.Name = "toolStripSeparator2";
			resources.ApplyResources(this.toolStripSeparator2, "toolStripSeparator2");
			this.itemHelp.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.itemHelpAbout});
			this.itemHelp.Name = "itemHelp";
			resources.ApplyResources(this.itemHelp, "itemHelp");
			this.itemHelpAbout.Name = "itemHelpAbout";
			resources.ApplyResources(this.itemHelpAbout, "itemHelpAbout");
			this.itemHelpAbout.Click += new System.EventHandler(this.menuClick);
			this.openFileDialog.DefaultExt = "pdat";
			this.openFileDialog.FileName = "data.csv";
			resources.ApplyResources(this.openFileDialog, "openFileDialog");
			this.openFileDialog.Multiselect = true;
			resources.ApplyResources(this.printPreviewDialog, "printPreviewDialog");
			this.printPreviewDialog.Document = this.printDocument;
			this.printPreviewDialog.Name = "printPreviewDialog";
			this.printPreviewDialog.UseAntiAlias = true;
			this.printDocument.DocumentName = "F61xx Data";
			this.printDocument.PrintPage += new System.Drawing.Printing.PrintPageEventHandler(this.PrintPage);
			this.printDialog.AllowPrintToFile = false;
			this.printDialog.Document = this.printDocument;
			this.printDialog.UseEXDialog = true;
			this.pageSetupDialog.AllowPaper = false;
			this.pageSetupDialog.Document = this.printDocument;
			this.pageSetupDialog.EnableMetric = true;
			this.AllowDrop = true;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.menuStrip);
			this.IsMdiContainer = true;
			this.MainMenuStrip = this.menuStrip;
			this.Name = "MainForm";
			this.DragDrop += new System.Windows.Forms.DragEventHandler(this.MainForm_DragDrop);
			this.DragEnter += new System.Windows.Forms.DragEventHandler(this.MainForm_DragEnter);
			this.menuStrip.ResumeLayout(false);
			this.menuStrip.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
	}
}
