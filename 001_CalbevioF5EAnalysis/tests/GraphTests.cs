/*
 * Opens files into a Graph resized to 800×600 and works it as a user would. Its protected mouse,
 * click and paint handlers are called through reflection, and the private fields it fills are read
 * back: viewFirst and viewLast (the shown reading range), yRanges (per-band value ranges),
 * bandsOnScreen and plotOnScreen. A paint comes before any check that relies on the screen layout,
 * because these layout fields are then read.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using static Calbevio.F5E_Analysis.Tests.TestFiles;

namespace Calbevio.F5E_Analysis.Tests
{
	/// <summary>
	/// The graph's toolbar and parameter choice, used as a person does: buttons pressed and a
	/// rectangle dragged on the chart of an opened file.
	/// </summary>
	public class GraphTests
	{
		/// <summary>
		/// The handler is looked up on Control, but MethodInfo.Invoke dispatches virtually, so any
		/// override in Graph or Button runs.
		/// </summary>
		private static void Call(Control control, string method, EventArgs e)
		{
			typeof(Control).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, new object[] { e });
		}

		/// <summary>
		/// The search covers nested controls, and indexing [0] throws when no control has the name.
		/// Down, up and click follow in the order a real press produces.
		/// </summary>
		private static void Press(Graph graph, string name)
		{
			Button button = (Button)graph.Controls.Find(name, true)[0];
			Call(button, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0));
			Call(button, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0));
			Call(button, "OnClick", EventArgs.Empty);
		}

		/// <summary>
		/// A graph-sized bitmap is always made, but drawing goes to screen when one is given. The
		/// returned keys identify the bands placed during this paint.
		/// </summary>
		private static List<int> Paint(Graph graph, Bitmap screen = null)
		{
			using (Bitmap own = new Bitmap(graph.Width, graph.Height))
			using (Graphics g = Graphics.FromImage(screen ?? own))
				Call(graph, "OnPaint", new PaintEventArgs(g, graph.ClientRectangle));
			return Field<List<KeyValuePair<int, Rectangle>>>(graph, "bandsOnScreen").Select(b => b.Key).ToList();
		}

		private static double[] View(Graph graph)
		{
			return new[] { Field<double>(graph, "viewFirst"), Field<double>(graph, "viewLast") };
		}

		private static Graph OpenGraph(string path)
		{
			DisplayForm display;
			Graph graph = Open(NewMainForm(), path, out display);
			graph.Size = new Size(800, 600);
			return graph;
		}

		[Fact]
		public void ToolbarMovesAndZoomsTheViewAndDataRangeRestoresIt()
		{
			// 41 readings give a view of 0–40. Column 20, the CO2 average drawn in band 4, reads
			// 400 + i.
			Graph graph = OpenGraph(Write("view.csv", 41, values: i => new Dictionary<int, string> { { 20, (400 + i).ToString() } }));
			Assert.Equal(new[] { 0.0, 40.0 }, View(graph));
			Press(graph, "ZoomIn");
			// Zoom In halves the span around its centre: span 40 → 20 around 20 gives 10–30. Move
			// Right shifts by a quarter span (5) to 15–35. Zoom Out doubles it around 25 to 5–45.
			Assert.Equal(new[] { 10.0, 30.0 }, View(graph));
			Press(graph, "MoveRight");
			Assert.Equal(new[] { 15.0, 35.0 }, View(graph));
			Press(graph, "ZoomOut");
			Assert.Equal(new[] { 5.0, 45.0 }, View(graph));
			Press(graph, "AutoScaleX");
			Paint(graph);
			Assert.Equal(new[] { 0.0, 40.0 }, View(graph));

			Dictionary<int, float[]> yRanges = Field<Dictionary<int, float[]>>(graph, "yRanges");
			Press(graph, "MoveUp");
			// Move Up sets band 4 to 250–1250. After the second Auto Scale Y press, band 4 is
			// 400–440, the data's own minimum and maximum.
			Assert.Equal(new[] { 250F, 1250F }, yRanges[4]);
			Press(graph, "AutoScaleY");
			Press(graph, "AutoScaleY");
			Assert.Equal(new[] { 400F, 440F }, yRanges[4]);

			Press(graph, "Select");
			Paint(graph);
			Rectangle plot = Field<Rectangle>(graph, "plotOnScreen");
			// The drag runs from a quarter to half of the plot width, top to bottom. Over the 0–40
			// view this zooms to readings 10–20, which are rounded before the comparison.
			Call(graph, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, plot.Left + plot.Width / 4, plot.Top + 2, 0));
			Call(graph, "OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, plot.Left + plot.Width / 2, plot.Bottom - 2, 0));
			Press(graph, "ZoomToRectangle");
			Assert.Equal(new[] { 10.0, 20.0 }, View(graph).Select(v => Math.Round(v)));

			// Date Range restores the full 0–40 view and clears every per-band Y range.
			Press(graph, "DateRange");
			Assert.Equal(new[] { 0.0, 40.0 }, View(graph));
			Assert.Empty(yRanges);
		}

		[Fact]
		public void TimeLabelsStandOnlyAtReadings()
		{
			Graph graph = OpenGraph(Write("ticks.csv", 41));
			// After Zoom Out the view is -10–50, so reading 0 sits a quarter of the way across the
			// plot. No label ink may appear more than 40 pixels left of it, in the 30 rows under
			// the plot.
			Press(graph, "ZoomOut");
			using (Bitmap screen = new Bitmap(graph.Width, graph.Height))
			{
				Paint(graph, screen);
				Rectangle plot = Field<Rectangle>(graph, "plotOnScreen");
				int firstReading = plot.Left + plot.Width / 4;
				Func<int, int, bool> labelled = (left, right) => Enumerable.Range(left, right - left).Any(x => Enumerable.Range(plot.Bottom + 2, 30).Any(y => screen.GetPixel(x, y).R < 128));
				Assert.False(labelled(0, firstReading - 40));
				Assert.True(labelled(firstReading - 40, plot.Right));
			}
		}

		[Fact]
		public void EachTraceOfABandIsDrawnOnItsOwnScale()
		{
			MainForm main = NewMainForm();
			main.Ext1Max = 5;
			main.Ext2Max = 300;
			main.Ext2Min = 0;
			DisplayForm display;
			// Ext1 is capped at 5 and Ext2 is set to 0–300. Column 34 holds 150–250 over the 11
			// rows. Smoothing is off and trace 2 is magenta, so its pixels can be found in the
			// right half of band 6.
			Graph graph = Open(main, Write("scales.csv", 11, ext: true, values: i => new Dictionary<int, string> { { 34, (150 + 10 * i).ToString() } }), out display);
			graph.Size = new Size(800, 600);
			graph.SmoothTraces = false;
			graph.ColorForTrace2 = Color.Magenta;
			using (Bitmap screen = new Bitmap(graph.Width, graph.Height))
			{
				Paint(graph, screen);
				Rectangle band = Field<List<KeyValuePair<int, Rectangle>>>(graph, "bandsOnScreen").Single(b => b.Key == 6).Value;
				Assert.Contains(Enumerable.Range(band.Left + band.Width / 2, band.Width / 2), x => Enumerable.Range(band.Top, band.Height).Any(y => screen.GetPixel(x, y).ToArgb() == Color.Magenta.ToArgb()));
			}
		}

		[Fact]
		public void SelectedParametersAreTheTracesDrawn()
		{
			Graph graph = OpenGraph(Write("ext1.csv", 6, ext: true));
			Assert.Contains(4, Paint(graph));
			string[] extBoxes = null;
			WhenShown(f => f is SelectParametersForm, f =>
			{
				List<CheckBox> boxes = new List<CheckBox>();
				Action<Control> collect = null;
				// The recursion collects check boxes at any depth, since they sit inside
				// containers.
				collect = c => { foreach (Control child in c.Controls) { if (child is CheckBox) boxes.Add((CheckBox)child); collect(child); } };
				collect(f);
				extBoxes = boxes.Where(b => b.Text.Contains("(Ext") || b.Text.Contains("Inactive")).Select(b => b.Text + (b.Enabled ? "" : " (disabled)")).OrderBy(t => t).ToArray();
				// Clicking toggles each box, turning Average CO2 (parameter 17) off and Maximum CO
				// (parameter 19) on. The first button then closes the form. Band 4 disappears once
				// CO2 is no longer drawn.
				Call(boxes.First(b => b.Text == "Average CO2"), "OnClick", EventArgs.Empty);
				Call(boxes.First(b => b.Text == "Maximum CO"), "OnClick", EventArgs.Empty);
				f.Controls.OfType<Button>().First().PerformClick();
			});
			Press(graph, "SelectParameters");
			Assert.Equal(new[] { "Average Flow (Ext1)", "Average Temp (Ext2)", "Maximum Flow (Ext1)", "Maximum Temp (Ext2)", "Minimum Flow (Ext1)", "Minimum Temp (Ext2)" }, extBoxes);
			Assert.False(graph.ParameterSet[17].Displayed);
			Assert.True(graph.ParameterSet[19].Displayed);
			Assert.DoesNotContain(4, Paint(graph));
		}

		[Fact]
		public void AnAbsentSensorsBoxesAreDisabled()
		{
			Graph graph = OpenGraph(Write("plain.csv", 6));
			string[] extBoxes = null;
			WhenShown(f => f is SelectParametersForm, f =>
			{
				// Only check boxes directly inside the form's group boxes are searched. Distinct
				// removes repeated texts, so each sensor's "Inactive" label appears once.
				extBoxes = f.Controls.OfType<GroupBox>().SelectMany(g => g.Controls.OfType<CheckBox>()).Where(b => !b.Enabled).Select(b => b.Text).Distinct().ToArray();
				f.Controls.OfType<Button>().First().PerformClick();
			});
			Press(graph, "SelectParameters");
			Assert.Equal(new[] { "Ext2 Inactive", "Ext1 Inactive" }.OrderBy(t => t), extBoxes.OrderBy(t => t));
		}
	}
}
