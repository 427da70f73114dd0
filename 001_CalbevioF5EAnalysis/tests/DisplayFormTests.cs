/*
 * Opens written data files through a MainForm and the DisplayForm it creates, then checks the MDI
 * windows and menus, the Graph's parameters and readings, the separate point-test stores, the
 * message-box texts, the renaming of imported files, settings that outlast a MainForm, the
 * spreadsheet grid and printed output. Message boxes and dialogs are answered by handlers from
 * AnswerMessageBox and WhenShown, so each handler is registered before the call that shows its
 * window. Loading happens inside the DisplayForm constructor, and OpenFileOk reports whether it
 * succeeded.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using static Calbevio.F5E_Analysis.Tests.TestFiles;

namespace Calbevio.F5E_Analysis.Tests
{
	/// <summary>
	/// Opens data files as the program does: a MainForm, and a DisplayForm that reads the file
	/// into its Graph.
	/// </summary>
	public class DisplayFormTests
	{
		[Fact]
		public void CommandLineFilesOpenAndEnableTheWindowMenus()
		{
			string first = Write("a.csv", 6);
			string second = Write("b.csv", 6, milligram: true);
			// The two paths are passed to the MainForm constructor with backslash separators, and
			// CheckCommandLine opens each of them as a child window; the count of two below
			// confirms that both opened.
			MainForm main = NewMainForm(first.Replace('/', '\\'), second.Replace('/', '\\'));
			main.Show();
			main.CheckCommandLine();
			Assert.Equal(2, main.MdiChildren.Length);
			Assert.True(MenuItem(main, "itemFileClose").Enabled);
			Assert.True(MenuItem(main, "itemViewSpreadsheet").Enabled);

			// Close All empties the MDI list, and the Close item and the whole Window menu are
			// then disabled.
			MenuItem(main, "itemFileCloseAll").PerformClick();
			Assert.Empty(main.MdiChildren);
			Assert.False(MenuItem(main, "itemFileClose").Enabled);
			Assert.False(MenuItem(main, "itemWindow").Enabled);
			main.Close();
		}

		[Fact]
		public void BothLayoutsAndExternalSensorsAreGraphed()
		{
			MainForm main = NewMainForm();
			DisplayForm display;
			Graph dew = Open(main, Write("dew.csv", 4), out display);
			// A file without external sensors gives 21 parameters. Parameter 8 holds dew point in
			// °C with a -10 upper limit, and row 0 reads -45.
			Assert.Equal(21, dew.ParameterSet.NumberOfParameters);
			Assert.Equal("°C", dew.ParameterSet[8].Units);
			Assert.Equal(-45.0F, dew.DataStore.GetValue(dew.ParameterSet[8], 0));
			Assert.Equal(-10.0F, dew.ParameterSet[8].LimitMax);
			string plain = Write("plain.csv", 4);
			// The trailing comma is removed from the header line, and the OK answer is set up for
			// the message box this raises. The file must still load with all 21 parameters.
			// Stopping the returned timer keeps it from answering a later box.
			File.WriteAllText(plain, File.ReadAllText(plain).Replace(Header + ",\n", Header + "\n"));
			Timer error = AnswerMessageBox(DialogResult.OK, new List<string>());
			Assert.Equal(21, Open(main, plain, out display).ParameterSet.NumberOfParameters);
			error.Stop();

			// The value lambda ignores the row index, so every row has 12.5 in column 11, which is
			// read back as parameter 8. A milligram file switches parameter 8 to mg/m3 with a
			// limit of 25.
			Graph water = Open(main, Write("water.csv", 4, milligram: true, values: i => new Dictionary<int, string> { { 11, "12.5" } }), out display);
			Assert.Equal("mg/m3", water.ParameterSet[8].Units);
			Assert.Equal(12.5F, water.DataStore.GetValue(water.ParameterSet[8], 3));
			Assert.Equal(25.0F, water.ParameterSet[8].LimitMax);

			Graph ext = Open(main, Write("ext.csv", 4, ext: true), out display);
			// External sensors add six parameters, 21 + 6 = 27. Parameter 23 is Ext1's average and
			// parameter 26 is Ext2's average.
			Assert.Equal(27, ext.ParameterSet.NumberOfParameters);
			Assert.Equal("Average Flow (Ext1)", ext.ParameterSet[23].LongName);
			Assert.Equal("Average Temp (Ext2)", ext.ParameterSet[26].LongName);
			Assert.Equal(1.5F, ext.DataStore.GetValue(ext.ParameterSet[23], 2));
			Assert.Equal(22.0F, ext.DataStore.GetValue(ext.ParameterSet[26], 2));
		}

		[Fact]
		public void PointTestsAreStoredApartAndMissedIntervalsPadded()
		{
			MainForm main = NewMainForm();
			// Rows are 15 minutes apart, with i = 3 and 4 left out. The main rows are 08:00,
			// 08:15, 08:30, 09:15, 09:30 and 09:45, so 08:45 and 09:00 are missing.
			List<string> rows = Enumerable.Range(0, 8).Where(i => i != 3 && i != 4).Select(i => Row(Start.AddMinutes(15 * i), false)).ToList();
			// This row at 08:20 holds a tube result in column 24, and the row at 200 minutes
			// (11:20) holds one in column 26. Both go to point stores, not the main one.
			rows.Insert(2, Row(Start.AddMinutes(20), false, new Dictionary<int, string> { { 24, "0.5 - 1.0" } }));
			rows.Add(Row(Start.AddMinutes(200), false, new Dictionary<int, string> { { 26, "2.5" } }));
			DisplayForm display;
			Graph graph = Open(main, Write("points.csv", rows), out display);

			// The main store is padded to 8 evenly spaced slots from 08:00 to 09:45. Slot 3 is
			// 08:45 and slot 4 (09:00) reads zero, while slot 5 (09:15) reads the real 21. The
			// 11:20 point row does not lengthen the main store.
			Assert.Equal(8U, graph.DataStore.GetNumReadings());
			Assert.Equal("08:45", graph.DataStore.GetTimeStr(3));
			Assert.Equal(0.0F, graph.DataStore.GetValue(graph.ParameterSet[2], 4));
			Assert.Equal(21.0F, graph.DataStore.GetValue(graph.ParameterSet[2], 5));

			DataStore[] points = Field<DataStore[]>(display, "dataStorePoints");
			ParameterSet[] pointSets = Field<ParameterSet[]>(display, "pointParameters");
			// There are five point stores, each with its own ParameterSet. The 08:20 row lands in
			// store 0 and the 11:20 row in store 2. "2.5" is read back as the scaled integer 25,
			// so that store keeps one decimal place.
			Assert.Equal(new uint[] { 1, 0, 1, 0, 0 }, points.Select(p => p.GetNumReadings()).ToArray());
			Assert.Equal(2, points[0].GetScaledIntValue(pointSets[0][21], 0));
			Assert.Equal(25, points[2].GetScaledIntValue(pointSets[2][21], 0));
			Assert.Equal("08:20", points[0].GetTimeStr(0));
		}

		[Theory]
		[InlineData("short", "Invalid header found")]
		[InlineData("backwards", "time appears to go backwards")]
		[InlineData("tube", "Unrecognised tube result (clean)")]
		public void RejectedFilesGiveAMessageAndNoWindow(string kind, string message)
		{
			MainForm main = NewMainForm();
			List<string> rows = Enumerable.Range(0, 12).Select(i => Row(Start.AddMinutes(15 * i), false)).ToList();
			string path;
			// There are three ways to reject a file. "short" overwrites the file with a header of
			// three columns. "backwards" appends 08:30 after the last row at 10:45. "tube" puts an
			// unrecognised tube text in column 25.
			if (kind == "short")
			{
				path = Write("bad.csv", rows);
				File.WriteAllText(path, "Date,Time,MinAir\n" + rows[0] + "\n");
			}
			else if (kind == "backwards")
			{
				rows.Add(Row(Start.AddMinutes(30), false));
				path = Write("back.csv", rows);
			}
			else
			{
				rows.Add(Row(Start.AddMinutes(180), false, new Dictionary<int, string> { { 25, "clean" } }));
				path = Write("tube.csv", rows);
			}
			List<string> texts = new List<string>();
			// A tube rejection raises two message boxes, so the handler answers two. Only the
			// first text is checked.
			AnswerMessageBox(DialogResult.OK, texts, kind == "tube" ? 2 : 1);
			DisplayForm display = new DisplayForm(main, path);
			Assert.False(display.OpenFileOk);
			Assert.Contains(message, texts[0]);
		}

		[Fact]
		public void CancelOnTheProgressWindowStopsTheLoad()
		{
			MainForm main = NewMainForm();
			bool wholeButton = false;
			// The handler records whether the Cancel button lies wholly inside the progress
			// window's client area, then presses it. The load must then report failure.
			WhenShown(f => f is LoadingForm, f =>
			{
				Button cancel = f.Controls.OfType<Button>().First();
				wholeButton = cancel.Bottom <= f.ClientSize.Height;
				cancel.PerformClick();
			});
			DisplayForm display = new DisplayForm(main, Write("long.csv", 3000));
			Assert.False(display.OpenFileOk);
			Assert.True(wholeButton);
		}

		[Fact]
		public void DataCsvIsRenamedToItsDateRange()
		{
			MainForm main = NewMainForm();
			string path = Write("data.csv", 28);
			List<string> texts = new List<string>();
			// Answering Yes to the rename question moves data.csv to a name built from its first
			// and last readings. 28 readings 15 minutes apart run from 08:00 to 08:00 + 27 × 15
			// min = 14:45.
			AnswerMessageBox(DialogResult.Yes, texts);
			DisplayForm display = new DisplayForm(main, path);
			Assert.True(display.OpenFileOk);
			Assert.Equal("Do you want to rename the imported file?", texts[0]);
			Assert.False(File.Exists(path));
			Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(path), "F6100_02-Mar-2026_08-00-00_to_02-Mar-2026_14-45-00.csv")));
			// The window title adds " (ReadOnly)" to the new name, while FileName holds the bare
			// name without its directory.
			Assert.Equal("F6100_02-Mar-2026_08-00-00_to_02-Mar-2026_14-45-00.csv (ReadOnly)", display.Text);
			Assert.Equal("F6100_02-Mar-2026_08-00-00_to_02-Mar-2026_14-45-00.csv", display.FileName);
		}

		[Fact]
		public void SetupMenuChangesOpenWindowsAndIsKept()
		{
			MainForm main = NewMainForm(Write("ext.csv", 6, ext: true).Replace('/', '\\'));
			main.Show();
			main.CheckCommandLine();
			Graph graph = GraphOf(main.MdiChildren[0]);

			bool smooth = graph.SmoothTraces;
			// The menu item toggles the setting, so the open graph must flip to the opposite of
			// its earlier value.
			MenuItem(main, "itemSmoothTraces").PerformClick();
			Assert.Equal(!smooth, graph.SmoothTraces);

			WhenShown(f => f is ColoursForm, f => { ((ColoursForm)f).Trace2 = Color.FromArgb(255, 1, 2, 3); f.DialogResult = DialogResult.OK; });
			MenuItem(main, "itemColours").PerformClick();
			Assert.Equal(Color.FromArgb(255, 1, 2, 3), graph.ColorForTrace2);

			WhenShown(f => f is LimitsForm, f => { ((LimitsForm)f).SelectedStandard = 3; f.DialogResult = DialogResult.OK; });
			MenuItem(main, "itemLimits").PerformClick();
			// Choosing standard 3 in the limits dialog sets the O2 average (parameter 11) to
			// 19.5–23.5.
			Assert.Equal(23.5F, graph.ParameterSet[11].LimitMax);
			Assert.Equal(19.5F, graph.ParameterSet[11].LimitMin);

			WhenShown(f => f is ExternalSensorsForm, f =>
			{
				ExternalSensorsForm ext = (ExternalSensorsForm)f;
				ext.Ext1Units = "l/min";
				ext.Ext1ShowUpperLimit = true;
				ext.Ext1UpperLimit = 1.6F;
				f.DialogResult = DialogResult.OK;
			});
			MenuItem(main, "itemConfigExternalSensors").PerformClick();
			Assert.Equal("l/min", graph.ParameterSet[23].Units);
			Assert.Equal(1.6F, graph.ParameterSet[23].LimitMax);

			// A MainForm built afterwards with no arguments reads back the standard, the trace
			// colour and the Ext1 units. These settings are therefore stored beyond the form that
			// changed them.
			MainForm restarted = new MainForm(new string[0]);
			Assert.Equal(3, restarted.SelectedStandard);
			Assert.Equal(Color.FromArgb(255, 1, 2, 3), restarted.ColorForTrace2);
			Assert.Equal("l/min", restarted.Ext1Units);
			main.Close();
		}

		[Fact]
		public void SmoothTracesIsKeptAndTakenByOpenedWindows()
		{
			MainForm main = NewMainForm();
			main.Show();
			// The item toggles on each click, so it is clicked only when unchecked, which leaves
			// smoothing on whatever its stored state was.
			if (!MenuItem(main, "itemSmoothTraces").Checked)
				MenuItem(main, "itemSmoothTraces").PerformClick();
			main.Close();
			MainForm restarted = NewMainForm(Write("smooth.csv", 6).Replace('/', '\\'));
			restarted.Show();
			restarted.CheckCommandLine();
			Assert.True(MenuItem(restarted, "itemSmoothTraces").Checked);
			Assert.True(GraphOf(restarted.MdiChildren[0]).SmoothTraces);
			restarted.Close();
		}

		[Fact]
		public void SpreadsheetShowsTheChosenColumns()
		{
			MainForm main = NewMainForm();
			// Only two spreadsheet columns are chosen. They appear after the four columns the grid
			// always starts with.
			ShowOnly(main, "SS_ShowAveAirTemp", "SS_ShowAveCO2");
			DisplayForm display;
			Open(main, Write("sheet.csv", 5), out display);
			DataGridView grid = null;
			string[] firstRow = null;
			// The grid and first row are read inside the handler, and the form is closed there, so
			// ShowSpreadsheet returns.
			WhenShown(f => f is SpreadsheetForm, f =>
			{
				grid = f.Controls.OfType<DataGridView>().First();
				firstRow = Enumerable.Range(0, grid.ColumnCount).Select(c => Convert.ToString(grid[c, 0].Value)).ToArray();
				f.Close();
			});
			display.ShowSpreadsheet();
			// A file with 5 readings gives a grid with 6 rows.
			Assert.Equal(6, grid.RowCount);
			Assert.Equal(new[] { "Average Air Temp", "Average CO2" }, grid.Columns.Cast<DataGridViewColumn>().Skip(4).Select(c => c.HeaderText));
			Assert.Equal(new[] { "21", "420" }, firstRow.Skip(4));
		}

		[Fact]
		public void PrintPageDrawsHeadersAndChart()
		{
			MainForm main = NewMainForm();
			DisplayForm display;
			Graph graph = Open(main, Write("print.csv", 5), out display);
			using (Bitmap page = new Bitmap(850, 1100))
			using (Graphics g = Graphics.FromImage(page))
			{
				g.Clear(Color.White);
				// The page is 850×1100 with 50-pixel margins. PrintPage also fills Header1 and
				// Header2.
				display.PrintPage(new PrintPageEventArgs(g, new Rectangle(50, 50, 750, 1000), new Rectangle(0, 0, 850, 1100), new PageSettings()));
				Assert.StartsWith("F6100 Safe-Air Monitor Readings (", graph.Header1);
				Assert.StartsWith("File: print.csv - (printed: ", graph.Header2);
				// A band counts as inked when any pixel across the margin width has a red value
				// under 128. The header (50–70), chart (200–1000) and footer (1030–1050) must be
				// inked, and the top margin must stay blank.
				Func<int, int, bool> inked = (top, bottom) => Enumerable.Range(top, bottom - top).Any(y => Enumerable.Range(50, 750).Any(x => page.GetPixel(x, y).R < 128));
				Assert.True(inked(50, 70));
				Assert.True(inked(200, 1000));
				Assert.True(inked(1030, 1050));
				Assert.False(inked(0, 50));
			}
		}
	}
}
