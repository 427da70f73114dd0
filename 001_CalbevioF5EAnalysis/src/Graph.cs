using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace Calbevio.F5E_Analysis
{
	/// <summary>
	/// The chart of a display window. Rows of the DataStore are drawn in order against their dates
	/// and times (FileManager pads missed intervals, so rows are evenly spaced), in one band per
	/// Frame number that has a Displayed parameter. The n-th displayed parameter of a band is
	/// drawn in ColorForTrace n, with its enabled limits as dashed lines.
	/// </summary>
	public class Graph : UserControl
	{
		private const int AxisWidth = 64;
		private const int TimeHeight = 34;

		private ParameterSet parameterSet;
		private DataStore dataStore;
		private Color[] traceColours = { Color.Red, Color.Blue, Color.Green, Color.Orange, Color.Purple, Color.Teal };
		private string header1 = "";
		private string header2 = "";
		private string footer = "";
		private bool smoothTraces;
		private int updateCount;

		public Graph()
		{
			BackColor = Color.White;
			DoubleBuffered = true;
			ResizeRedraw = true;
		}

		/// <summary>
		/// Holds repaints until the matching EndUpdate, so a batch of changes draws once.
		/// </summary>
		public void BeginUpdate()
		{
			updateCount++;
		}

		public void EndUpdate()
		{
			if (updateCount > 0)
				updateCount--;
			Redraw();
		}

		private void Redraw()
		{
			if (updateCount == 0)
				Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			DrawChart(e.Graphics, ClientRectangle);
		}

		/// <summary>
		/// Draws Header1, Header2, the chart and Footer inside the page margins. The page is drawn
		/// as a picture at twice the page resolution, so its text and clipping come out as on
		/// screen.
		/// </summary>
		public void PrintPage(PrintPageEventArgs e)
		{
			Rectangle area = e.MarginBounds;
			using (Bitmap page = new Bitmap(area.Width * 2, area.Height * 2))
			using (Graphics g = Graphics.FromImage(page))
			using (Font headerFont = new Font(Font.FontFamily, 14, FontStyle.Bold))
			{
				g.ScaleTransform(2, 2);
				g.Clear(Color.White);
				g.DrawString(header1, headerFont, Brushes.Black, 0, 0);
				float top = headerFont.GetHeight(g) + 2;
				g.DrawString(header2, Font, Brushes.Black, 0, top);
				top += Font.GetHeight(g) + 8;
				float footerTop = area.Height - Font.GetHeight(g);
				g.DrawString(footer, Font, Brushes.Black, 0, footerTop);
				DrawChart(g, Rectangle.FromLTRB(0, (int)top, area.Width, (int)footerTop - 8));
				e.Graphics.DrawImage(page, area);
			}
			e.HasMorePages = false;
		}

		/// <summary>
		/// The displayed parameters of each frame, in frame order.
		/// </summary>
		private SortedList<int, List<Parameter>> Bands()
		{
			SortedList<int, List<Parameter>> bands = new SortedList<int, List<Parameter>>();
			foreach (Parameter p in parameterSet)
			{
				if (!p.Displayed)
					continue;
				if (!bands.ContainsKey(p.Frame))
					bands.Add(p.Frame, new List<Parameter>());
				bands[p.Frame].Add(p);
			}
			return bands;
		}

		private void DrawChart(Graphics g, Rectangle bounds)
		{
			g.FillRectangle(Brushes.White, bounds);
			if (parameterSet == null || dataStore == null || dataStore.GetNumReadings() == 0)
				return;
			g.SmoothingMode = smoothTraces ? SmoothingMode.AntiAlias : SmoothingMode.None;

			SortedList<int, List<Parameter>> bands = Bands();
			Rectangle plot = Rectangle.FromLTRB(bounds.Left + AxisWidth, bounds.Top + 4, bounds.Right - 8, bounds.Bottom - TimeHeight);
			if (bands.Count == 0 || plot.Width < 10 || plot.Height < 10)
				return;
			double first = 0;
			double last = Math.Max(1, dataStore.GetNumReadings() - 1);

			using (Font small = new Font(Font.FontFamily, 7.5F))
			{
				DrawTimeAxis(g, small, plot, first, last);
				int bandHeight = plot.Height / bands.Count;
				for (int b = 0; b < bands.Count; b++)
				{
					Rectangle band = new Rectangle(plot.Left, plot.Top + b * bandHeight, plot.Width, bandHeight);
					List<Parameter> traces = bands.Values[b];
					DrawBand(g, small, band, traces, traces[0].MinScaled, traces[0].MaxScaled, first, last);
				}
			}
		}

		private void DrawTimeAxis(Graphics g, Font font, Rectangle plot, double first, double last)
		{
			int ticks = Math.Max(1, plot.Width / 110);
			for (int t = 0; t <= ticks; t++)
			{
				float x = plot.Left + plot.Width * t / (float)ticks;
				uint row = (uint)Math.Max(0, Math.Round(first + (last - first) * t / ticks));
				g.DrawLine(Pens.Gainsboro, x, plot.Top, x, plot.Bottom);
				string label = dataStore.GetDateStr(row) + "\n" + dataStore.GetTimeStr(row);
				SizeF size = g.MeasureString(label, font);
				float left = Math.Max(plot.Left - AxisWidth, Math.Min(x - size.Width / 2, plot.Right - size.Width));
				g.DrawString(label, font, Brushes.Black, left, plot.Bottom + 2);
			}
		}

		private void DrawBand(Graphics g, Font font, Rectangle band, List<Parameter> traces, float low, float high, double first, double last)
		{
			if (high <= low)
				high = low + 1;
			for (int i = 1; i < 4; i++)
			{
				float y = band.Bottom - band.Height * i / 4F;
				g.DrawLine(Pens.Gainsboro, band.Left, y, band.Right, y);
			}
			g.DrawRectangle(Pens.Gray, band);
			string format = "F" + traces[0].DecimalPlaces;
			g.DrawString(high.ToString(format), font, Brushes.Black, band.Left - AxisWidth + 2, band.Top);
			g.DrawString(low.ToString(format), font, Brushes.Black, band.Left - AxisWidth + 2, band.Bottom - font.GetHeight(g));
			g.DrawString(traces[0].Units, font, Brushes.Black, band.Left - AxisWidth + 2, band.Top + (band.Height - font.GetHeight(g)) / 2);

			GraphicsState state = g.Save();
			g.SetClip(band);
			uint rows = dataStore.GetNumReadings();
			uint from = (uint)Math.Max(0, Math.Floor(first));
			uint to = (uint)Math.Min(rows - 1, Math.Ceiling(last));
			uint step = (uint)Math.Max(1, (to - from) / (2 * band.Width));
			float span = high - low;
			for (int n = 0; n < traces.Count; n++)
			{
				Parameter p = traces[n];
				using (Pen pen = new Pen(traceColours[n % traceColours.Length]))
				{
					List<PointF> points = new List<PointF>();
					for (uint row = from; row <= to; row += step)
					{
						float x = (float)(band.Left + (row - first) / (last - first) * band.Width);
						float y = band.Bottom - (dataStore.GetValue(p, row) - low) / span * band.Height;
						points.Add(new PointF(x, Math.Max(-10000, Math.Min(10000, y))));
					}
					if (points.Count > 1)
						g.DrawLines(pen, points.ToArray());
					else
						g.DrawEllipse(pen, points[0].X - 2, points[0].Y - 2, 4, 4);

					pen.DashStyle = DashStyle.Dash;
					if (p.LimitMaxEnabled)
					{
						float y = band.Bottom - (p.LimitMax - low) / span * band.Height;
						g.DrawLine(pen, band.Left, y, band.Right, y);
					}
					if (p.LimitMinEnabled)
					{
						float y = band.Bottom - (p.LimitMin - low) / span * band.Height;
						g.DrawLine(pen, band.Left, y, band.Right, y);
					}
				}
				float legendY = band.Top + 2 + n * font.GetHeight(g);
				using (Brush brush = new SolidBrush(traceColours[n % traceColours.Length]))
				{
					g.FillRectangle(brush, band.Left + 4, legendY + 4, 14, 3);
					g.DrawString(p.ToDisplayString(), font, brush, band.Left + 22, legendY);
				}
			}
			g.Restore(state);
		}

		public Color ColorForTrace1 { get { return traceColours[0]; } set { traceColours[0] = value; Redraw(); } }
		public Color ColorForTrace2 { get { return traceColours[1]; } set { traceColours[1] = value; Redraw(); } }
		public Color ColorForTrace3 { get { return traceColours[2]; } set { traceColours[2] = value; Redraw(); } }
		public Color ColorForTrace4 { get { return traceColours[3]; } set { traceColours[3] = value; Redraw(); } }
		public Color ColorForTrace5 { get { return traceColours[4]; } set { traceColours[4] = value; Redraw(); } }
		public Color ColorForTrace6 { get { return traceColours[5]; } set { traceColours[5] = value; Redraw(); } }

		public string Header1 { get { return header1; } set { header1 = value; } }
		public string Header2 { get { return header2; } set { header2 = value; } }
		public string Footer { get { return footer; } set { footer = value; } }

		public bool SmoothTraces
		{
			get { return smoothTraces; }
			set { smoothTraces = value; Redraw(); }
		}

		public ParameterSet ParameterSet
		{
			get { return parameterSet; }
			set { parameterSet = value; Redraw(); }
		}

		public DataStore DataStore
		{
			get { return dataStore; }
			set { dataStore = value; Redraw(); }
		}
	}
}
