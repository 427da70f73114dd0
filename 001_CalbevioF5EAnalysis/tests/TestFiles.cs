using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Calbevio.F5E_Analysis.Tests
{
	/// <summary>
	/// Writes data files in the layouts the F5E records, and answers the program's dialogs from
	/// a timer on the test's own thread, as a person would.
	/// </summary>
	static class TestFiles
	{
		public const string Header = "Date,Time,NumAve,MinAir°C,MaxAir°C,AveAir°C,MinAmb°C,MaxAmb°C,AveAmb°C,MinDew,MaxDew,AveDew,MinO2,MaxO2,AveO2,MinBar,MaxBar,AveBar,MinCO2,MaxCO2,AveCO2,MinCO,MaxCO,AveCO,Oil-Impactor,Oil-Tube,SO2,NOx,Poly";
		public static readonly DateTime Start = new DateTime(2026, 3, 2, 8, 0, 0);

		/// <summary>
		/// A 15-minute row; rowValues may replace fields by index (dew 9-11, O2 12-14, CO2
		/// 18-20, CO 21-23, point tests 24-28).
		/// </summary>
		public static string Row(DateTime t, bool ext, Dictionary<int, string> rowValues = null)
		{
			List<string> f = new List<string> { t.ToString("dd-MM-yyyy", CultureInfo.InvariantCulture), t.ToString("HH:mm"), "15",
				"19", "23", "21", "18", "22", "20", "-46.0", "-44.0", "-45.0", "20.7", "21.1", "20.9", "6.8", "7.2", "7.0",
				"400", "440", "420", "0.5", "1.5", "1.0", "", "", "", "", "" };
			if (ext)
				f.AddRange(new[] { "1.2", "1.8", "1.5", "20", "24", "22" });
			if (rowValues != null)
				foreach (KeyValuePair<int, string> v in rowValues)
					f[v.Key] = v.Value;
			return string.Join(",", f);
		}

		public static string Write(string name, IEnumerable<string> rows, bool milligram = false, bool ext = false)
		{
			string dir = Path.Combine(Path.GetTempPath(), "f5e-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			string header = (milligram ? Header.Replace("MinDew,MaxDew,AveDew", "MinH2O,MaxH2O,AveH2O") : Header) + ","
				+ (ext ? "Min Flow,Max Flow,Ave Flow,Min Temp,Max Temp,Ave Temp" : "");
			string path = Path.Combine(dir, name);
			File.WriteAllText(path, header + "\n" + string.Join("\n", rows) + "\n", new UTF8Encoding(false));
			return path;
		}

		public static string Write(string name, int count, bool milligram = false, bool ext = false, Func<int, Dictionary<int, string>> values = null)
		{
			return Write(name, Enumerable.Range(0, count).Select(i => Row(Start.AddMinutes(15 * i), ext, values == null ? null : values(i))), milligram, ext);
		}

		/// <summary>
		/// Calls act on the first visible open form that matches, from a timer that runs inside
		/// whatever modal loop the program is in.
		/// </summary>
		public static Timer WhenShown(Func<Form, bool> match, Action<Form> act)
		{
			Timer timer = new Timer();
			timer.Interval = 50;
			timer.Tick += delegate
			{
				Form form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && match(f));
				if (form != null)
				{
					timer.Stop();
					timer.Dispose();
					act(form);
				}
			};
			timer.Start();
			return timer;
		}

		/// <summary>Answers the next count message boxes and records their texts.</summary>
		public static Timer AnswerMessageBox(DialogResult answer, List<string> texts, int count = 1)
		{
			return WhenShown(f => f.GetType().Name == "MessageBoxForm", f =>
			{
				FieldInfo text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
				texts.Add(text == null ? f.Text : (string)text.GetValue(f));
				f.DialogResult = answer;
				if (count > 1)
					AnswerMessageBox(answer, texts, count - 1);
			});
		}

		public static T Field<T>(object owner, string name)
		{
			return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
		}

		/// <summary>Opens a file in a display window, as the main window does, and returns its graph.</summary>
		public static Graph Open(MainForm main, string path, out DisplayForm display)
		{
			display = new DisplayForm(main, path);
			Assert.True(display.OpenFileOk);
			return GraphOf(display);
		}

		public static Graph GraphOf(Control owner)
		{
			foreach (Control c in owner.Controls)
			{
				Graph graph = c as Graph ?? GraphOf(c);
				if (graph != null)
					return graph;
			}
			return null;
		}

		public static ToolStripMenuItem MenuItem(MainForm main, string name)
		{
			return Field<ToolStripMenuItem>(main, name);
		}

		/// <summary>Chooses the spreadsheet columns of online parameters, every reading unaggregated.</summary>
		public static void ShowOnly(MainForm main, params string[] flags)
		{
			main.SS_ShowOnlineParameters = true;
			main.SS_ShowPointParameters = main.SS_ShowFailuresOnly = main.SS_Aggregate = false;
			foreach (PropertyInfo show in typeof(MainForm).GetProperties().Where(p => p.Name.StartsWith("SS_Show") && !p.Name.EndsWith("Parameters") && p.Name != "SS_ShowFailuresOnly"))
				show.SetValue(main, flags.Contains(show.Name));
		}

		/// <summary>A main window with the BS EN12021 limits and no external sensor limits.</summary>
		public static MainForm NewMainForm(params string[] args)
		{
			MainForm main = new MainForm(args);
			main.MaxO2 = 22.0F;
			main.MinO2 = 20.0F;
			main.MaxCO = 5.0F;
			main.MaxCO2 = 500;
			main.MaxDew = -10.0F;
			main.MinDew = 5.0F;
			main.MaxH2O = 25.0F;
			main.MinH2O = -500.0F;
			main.Ext1ShowUpperLimit = main.Ext1ShowLowerLimit = main.Ext2ShowUpperLimit = main.Ext2ShowLowerLimit = false;
			main.Ext1Decimals = main.Ext2Decimals = 1;
			return main;
		}
	}
}
