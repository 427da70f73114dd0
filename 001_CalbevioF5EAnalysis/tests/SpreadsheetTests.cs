/*
 * Tests the spreadsheet window of an opened file by writing a CSV, opening it in a DisplayForm and
 * reading back the grid texts. Each test first picks columns and modes on the MainForm, then calls
 * Sheet. Sheet arms a timer before calling ShowSpreadsheet, and the timer's callback runs act,
 * copies the cells and closes the form. PressOptionsOk uses the same pattern: it arms the timer,
 * then clicks the options button.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using static Calbevio.F5E_Analysis.Tests.TestFiles;

namespace Calbevio.F5E_Analysis.Tests
{
	/// <summary>
	/// The spreadsheet of an opened file, as View → Spreadsheet shows it: its rows in the chosen
	/// views, and its options dialog accepted with OK.
	/// </summary>
	public class SpreadsheetTests
	{
		/// <summary>
		/// Shows the spreadsheet, lets act use it, and returns the texts of its rows; what act
		/// throws fails the test once the spreadsheet is closed.
		/// </summary>
		private static string[][] Sheet(DisplayForm display, Action<SpreadsheetForm> act = null)
		{
			string[][] cells = null;
			Exception thrown = null;
			// The handler is armed before ShowSpreadsheet so its timer can act on the form while
			// that call is still running.
			WhenShown(f => f is SpreadsheetForm, f =>
			{
				try
				{
					if (act != null)
						act((SpreadsheetForm)f);
					DataGridView grid = f.Controls.OfType<DataGridView>().First();
					// The last grid row is left out, so a grid with RowCount 6 yields rows 0 to 4;
					// Convert.ToString turns a null cell value into an empty string.
					cells = Enumerable.Range(0, grid.RowCount - 1).Select(r => Enumerable.Range(0, grid.ColumnCount).Select(c => Convert.ToString(grid[c, r].Value)).ToArray()).ToArray();
				}
				catch (Exception e)
				{
					// The exception is kept rather than rethrown so the form is still closed, and
					// the assertion runs after ShowSpreadsheet returns.
					thrown = e;
				}
				f.Close();
			});
			display.ShowSpreadsheet();
			Assert.Null(thrown);
			return cells;
		}

		private static void PressOptionsOk(SpreadsheetForm sheet, Action<SpreadsheetOptionsForm> choose)
		{
			WhenShown(f => f is SpreadsheetOptionsForm, f =>
			{
				if (choose != null)
					choose((SpreadsheetOptionsForm)f);
				f.DialogResult = DialogResult.OK;
			});
			// The dialog handler must be armed before the click, which opens the dialog.
			Field<ToolStripButton>(sheet, "tsbOptions").PerformClick();
		}

		[Fact]
		public void OptionsOkRebuildsTheGridAroundTheCurrentCell()
		{
			MainForm main = NewMainForm();
			ShowOnly(main, "SS_ShowAveAirTemp", "SS_ShowAveCO2");
			DisplayForm display;
			Open(main, Write("current.csv", 5), out display);
			string[][] cells = Sheet(display, sheet =>
			{
				DataGridView grid = sheet.Controls.OfType<DataGridView>().First();
				// After OK rebuilds the grid, the row of this current cell must still read 21 and
				// 420 from column 4 on.
				grid.CurrentCell = grid[4, 1];
				PressOptionsOk(sheet, null);
			});
			Assert.Equal(5, cells.Length);
			Assert.Equal(new[] { "21", "420" }, cells[1].Skip(4));
		}

		[Fact]
		public void FailuresOnlyListsTheFailingReadings()
		{
			MainForm main = NewMainForm();
			ShowOnly(main, "SS_ShowAveCO2");
			main.SS_ShowFailuresOnly = true;
			DisplayForm display;
			// AveCO2 (field 20) is 601 to 606 for readings 1 to 6, above the MaxCO2 of 500, so
			// those six fail (08:15 to 09:30). Groups of three average 602 and 605.
			Open(main, Write("fails.csv", 8, values: i => new Dictionary<int, string> { { 20, i >= 1 && i <= 6 ? (600 + i).ToString() : "420" } }), out display);
			string[][] cells = Sheet(display);
			main.SS_Aggregate = true;
			main.SS_AggregateInterval = 3;
			main.SS_First = false;
			main.SS_Average = true;
			string[][] groups = Sheet(display);
			main.SS_ShowFailuresOnly = main.SS_Aggregate = false;
			Assert.Equal(new[] { "08:15", "08:30", "08:45", "09:00", "09:15", "09:30" }, cells.Select(r => r[3]));
			Assert.Equal(new[] { "08:15 - 08:45|(FAIL)   602", "09:00 - 09:30|(FAIL)   605" }, groups.Select(r => r[3] + "|" + r[4]));
		}

		[Fact]
		public void TheLastAggregateTakesTheReadingsThereAre()
		{
			MainForm main = NewMainForm();
			ShowOnly(main, "SS_ShowAveAirTemp");
			main.SS_Aggregate = true;
			main.SS_AggregateInterval = 5;
			main.SS_First = false;
			main.SS_Average = true;
			DisplayForm display;
			// AveAir equals the reading index 0 to 22; groups of five give five groups, and the
			// last holds only readings 20 to 22 (13:00 to 13:30), averaging 21.
			Open(main, Write("groups.csv", 23, values: i => new Dictionary<int, string> { { 5, i.ToString() } }), out display);
			string[][] cells = Sheet(display);
			main.SS_Aggregate = false;
			Assert.Equal(5, cells.Length);
			Assert.Equal(new[] { "13:00 - 13:30", "21" }, cells[4].Skip(3));
		}

		[Fact]
		public void APointTestWithoutOilImpactorRowsIsShownInItsOwnUnits()
		{
			MainForm main = NewMainForm();
			ShowOnly(main, "SS_ShowAveAirTemp");
			List<string> rows = Enumerable.Range(0, 6).Select(i => Row(Start.AddMinutes(15 * i), false)).ToList();
			// Only this seventh row, at 09:40, has a point-test value (SO2 2.5), so it is the
			// single row shown once SO2 is chosen.
			rows.Add(Row(Start.AddMinutes(100), false, new Dictionary<int, string> { { 26, "2.5" } }));
			DisplayForm display;
			Open(main, Write("so2.csv", rows), out display);
			List<string> texts = new List<string>();
			// Records the text of any message box that appears, so the test can assert that none
			// did; it is stopped afterwards so it cannot answer a later box.
			Timer noData = AnswerMessageBox(DialogResult.OK, texts);
			string[][] cells = Sheet(display, sheet => PressOptionsOk(sheet, options => { options.showPointParameters = true; options.showSO2 = true; }));
			noData.Stop();
			ShowOnly(main);
			Assert.Empty(texts);
			Assert.Equal(new[] { "09:40", "21", "2.5" }, cells.Single().Skip(3));
		}
	}
}
