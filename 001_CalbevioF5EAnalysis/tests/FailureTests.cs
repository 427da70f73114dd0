/*
 * Writes files whose columns hold chosen readings, opens them, and checks each row's failure
 * flags, the limits after ApplyLimits, and which parameters are marked for the spreadsheet. A file
 * column c is read as parameter c − 3, and bit n of a row's flags marks parameter n as failed.
 * Each column triple is a minimum, maximum and average, so one bad reading sets three bits (7 <<
 * n).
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
	/// Failure flags, limits and spreadsheet columns of opened files, with the BS EN12021
	/// limits: O2 20.0-22.0 %, CO 5 ppm, CO2 500 ppm, dew point -10 °C and 5 °C below ambient,
	/// water 25 mg/m3.
	/// </summary>
	public class FailureTests
	{
		/// <summary>
		/// The arguments come as (column, value) pairs. Each value is written into its column and
		/// the next two, so Same(9, "-40.0") fills columns 9, 10 and 11. Odd positions must be ints
		/// and even positions strings, or the casts throw.
		/// </summary>
		private static Dictionary<int, string> Same(params object[] columnsAndValues)
		{
			Dictionary<int, string> values = new Dictionary<int, string>();
			for (int i = 0; i < columnsAndValues.Length; i += 2)
				for (int c = 0; c < 3; c++)
					values[(int)columnsAndValues[i] + c] = (string)columnsAndValues[i + 1];
			return values;
		}

		[Fact]
		public void ReadingsAndLimitsAreComparedInTheSameUnits()
		{
			Dictionary<int, string>[] rows =
			{
				Same(6, "20", 9, "-40.0", 12, "20.9", 18, "450", 21, "1.5"),
				Same(6, "20", 9, "-40.0", 12, "23.0", 18, "450", 21, "1.5"),
				Same(6, "20", 9, "-40.0", 12, "20.9", 18, "450", 21, "6.0"),
				Same(6, "20", 9, "-5.0", 12, "20.9", 18, "450", 21, "1.5"),
				Same(6, "-10", 9, "-12.0", 12, "20.9", 18, "450", 21, "1.5"),
				Same(6, "20", 9, "-40.0", 12, "20.9", 18, "600", 21, "1.5"),
			};
			MainForm main = NewMainForm();
			DisplayForm display;
			Graph graph = Open(main, Write("limits.csv", rows.Length, values: i => rows[i]), out display);
			// Row 1 has O2 at 23.0, above 22.0, giving bits 9–11. Row 2 has CO at 6.0, above 5
			// ppm, giving bits 18–20. Row 3 has a dew point of -5, above -10, giving bits 6–8. Row
			// 4 has a dew point of -12 against -10 ambient, only 2 °C below, also giving bits 6–8.
			// Row 5 has CO2 at 600, above 500, giving bits 15–17.
			uint[] expected = { 0, 7U << 9, 7U << 18, 7U << 6, 7U << 6, 7U << 15 };
			Assert.Equal(expected, Enumerable.Range(0, rows.Length).Select(r => graph.DataStore.GetFailureFlags((uint)r)).ToArray());
		}

		[Fact]
		public void DecimalReadingsAreStoredAsWritten()
		{
			MainForm main = NewMainForm();
			DisplayForm display;
			Graph graph = Open(main, Write("decimals.csv", 4, values: i => Same(21, "5.1")), out display);
			// The untouched O2 columns read 20.9, and CO's "5.1" is kept exactly. Because 5.1 is
			// above 5 ppm, CO's three bits fail.
			Assert.Equal(20.9F, graph.DataStore.GetValue(graph.ParameterSet[11], 0));
			Assert.Equal(5.1F, graph.DataStore.GetValue(graph.ParameterSet[20], 0));
			Assert.Equal(7U << 18, graph.DataStore.GetFailureFlags(0));
		}

		[Fact]
		public void Ext2IsCheckedOnItsOwnColumnsBesideExt1()
		{
			MainForm main = NewMainForm();
			main.Ext2ShowUpperLimit = true;
			main.Ext2UpperLimit = 23.0F;
			DisplayForm display;
			Graph graph = Open(main, Write("ext2.csv", 4, ext: true), out display);
			// With Ext2's upper limit at 23, only bit 25 fails. The flag is unchanged after
			// ApplyLimits while the limit is still on, and turning the setting off afterwards does
			// not clear it without another ApplyLimits.
			Assert.Equal(1U << 25, graph.DataStore.GetFailureFlags(0));
			display.ApplyLimits();
			main.Ext2ShowUpperLimit = false;
			Assert.Equal(1U << 25, graph.DataStore.GetFailureFlags(0));
		}

		[Fact]
		public void WaterAboveItsLimitIsShownFailed()
		{
			MainForm main = NewMainForm();
			ShowOnly(main, "SS_ShowAveDewPoint");
			DisplayForm display;
			Open(main, Write("wet.csv", 4, milligram: true, values: i => Same(9, i == 1 ? "30.0" : "10.0")), out display);
			string[] water = null;
			WhenShown(f => f is SpreadsheetForm, f =>
			{
				DataGridView grid = f.Controls.OfType<DataGridView>().First();
				int column = grid.Columns.Cast<DataGridViewColumn>().First(c => c.HeaderText == "Average Dew / H2O").Index;
				water = Enumerable.Range(0, 4).Select(r => Convert.ToString(grid[column, r].Value)).ToArray();
				f.Close();
			});
			display.ShowSpreadsheet();
			// Row 1 holds 30.0, above the 25 mg/m3 limit, so its cell is prefixed "(FAIL)   ". The
			// other rows show the plain value.
			Assert.Equal(new[] { "10.0", "(FAIL)   30.0", "10.0", "10.0" }, water);
		}

		[Fact]
		public void ReappliedLimitsRecheckTheWaterOfAMilligramFile()
		{
			MainForm main = NewMainForm();
			DisplayForm display;
			Graph graph = Open(main, Write("water.csv", 4, milligram: true, values: i => Same(9, i == 2 ? "22.0" : "10.0")), out display);
			// 22.0 passes the default 25 limit. After the maximum is lowered to 20 and limits are
			// reapplied, row 2 fails bits 6–8, while row 1 at 10.0 still passes.
			Assert.Equal(0U, graph.DataStore.GetFailureFlags(2));
			main.MaxH2O = 20.0F;
			main.MinH2O = 0.0F;
			display.ApplyLimits();
			Assert.Equal(0U, graph.DataStore.GetFailureFlags(1));
			Assert.Equal(7U << 6, graph.DataStore.GetFailureFlags(2));
		}

		[Fact]
		public void ReappliedLimitsKeepTheWaterLimitOfAMilligramFile()
		{
			MainForm main = NewMainForm();
			DisplayForm display;
			Graph graph = Open(main, Write("water.csv", 4, milligram: true), out display);
			display.ApplyLimits();
			// With default MainForm settings, reapplying limits keeps 25 mg/m3 both on the main
			// parameter 8 and on parameter 6 of point set 0.
			Assert.Equal(25.0F, graph.ParameterSet[8].LimitMax);
			Assert.Equal(25.0F, Field<ParameterSet[]>(display, "pointParameters")[0][6].LimitMax);
		}

		[Fact]
		public void SpreadsheetColumnsAreTheOnesChosen()
		{
			MainForm main = NewMainForm();
			ShowOnly(main, "SS_ShowMaxAmbTemp", "SS_ShowMaxCO", "SS_ShowMinExt1", "SS_ShowAveExt2");
			DisplayForm display;
			Graph graph = Open(main, Write("ext.csv", 4, ext: true), out display);
			Assert.Equal(new[] { "Maximum Ambient Temp", "Maximum CO", "Minimum Flow (Ext1)", "Average Temp (Ext2)" },
				graph.ParameterSet.Cast<Parameter>().Where(p => p.Spreadsheet).Select(p => p.LongName));
			// Point set 1 marks only the two chosen non-sensor columns, so the Ext columns are
			// marked only on the main set.
			Assert.Equal(new[] { "Maximum Ambient Temp", "Maximum CO" },
				Field<ParameterSet[]>(display, "pointParameters")[1].Cast<Parameter>().Where(p => p.Spreadsheet).Select(p => p.LongName));
		}
	}
}
