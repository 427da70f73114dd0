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
	/// drawn in ColorForTrace n, with its enabled limits as dashed lines. The toolbar above the
	/// chart moves and zooms the view, and chooses the displayed parameters.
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

		// The view: the rows at the left and right edges, and each frame's value range where the
		// user has moved or zoomed it. With X auto-scaled the view spans every row; with Y
		// auto-scaled each band spans the values it shows.
		private double viewFirst;
		private double viewLast;
		private Dictionary<int, float[]> yRanges = new Dictionary<int, float[]>();
		private bool autoScaleX = true;
		private bool autoScaleY;

		private Panel toolbar;
		private ImageList images;
		private CustomButton btnAutoScaleX;
		private CustomButton btnAutoScaleY;
		private CustomButton btnSelect;
		private Point dragStart;
		private Rectangle selection;
		private Rectangle plotOnScreen;
		private List<KeyValuePair<int, Rectangle>> bandsOnScreen = new List<KeyValuePair<int, Rectangle>>();

		public Graph()
		{
			BackColor = Color.White;
			DoubleBuffered = true;
			ResizeRedraw = true;

			// The button art is missing: blank pictures, the normal one at index 0 and its
			// highlight at 1.
			images = new ImageList();
			images.ImageSize = new Size(24, 24);
			images.Images.Add(Blank(Color.Gainsboro));
			images.Images.Add(Blank(Color.LightSteelBlue));
			toolbar = new Panel();
			toolbar.Dock = DockStyle.Top;
			toolbar.Height = 28;
			Controls.Add(toolbar);
			AddButton("ZoomIn", Properties.Resources.ZoomIn, false, delegate { Zoom(0.5); });
			AddButton("ZoomOut", Properties.Resources.ZoomOut, false, delegate { Zoom(2); });
			AddButton("MoveLeft", Properties.Resources.MoveLeft, false, delegate { MoveX(-0.25); });
			AddButton("MoveRight", Properties.Resources.MoveRight, false, delegate { MoveX(0.25); });
			AddButton("MoveUp", Properties.Resources.MoveUp, false, delegate { MoveY(0.25F); });
			AddButton("MoveDown", Properties.Resources.MoveDown, false, delegate { MoveY(-0.25F); });
			btnSelect = AddButton("Select", Properties.Resources.Select, true, delegate { selection = Rectangle.Empty; Redraw(); });
			AddButton("ZoomToRectangle", Properties.Resources.ZoomToRectangle, false, delegate { ZoomToSelection(); });
			btnAutoScaleX = AddButton("AutoScaleX", Properties.Resources.AutoScaleX, true, delegate { SetAutoScaleX(btnAutoScaleX.IsPressed); });
			btnAutoScaleX.IsPressed = true;
			btnAutoScaleY = AddButton("AutoScaleY", Properties.Resources.AutoScaleY, true, delegate { SetAutoScaleY(btnAutoScaleY.IsPressed); });
			AddButton("DateRange", Properties.Resources.DateRange, false, delegate { ShowDataRange(); });
			AddButton("SelectParameters", "Select Parameters To Display", false, delegate { SelectParameters(); });
		}

		private static Bitmap Blank(Color colour)
		{
			Bitmap blank = new Bitmap(24, 24);
			using (Graphics g = Graphics.FromImage(blank))
			{
				g.Clear(colour);
				g.DrawRectangle(Pens.Gray, 0, 0, 23, 23);
			}
			return blank;
		}

		private CustomButton AddButton(string name, string toolTip, bool isToggle, EventHandler click)
		{
			CustomButton button = new CustomButton(toolTip, isToggle);
			button.Name = name;
			button.ImageList = images;
			button.ImageIndex = 0;
			button.SetBounds(4 + toolbar.Controls.Count * 28, 2, 24, 24);
			button.Click += click;
			toolbar.Controls.Add(button);
			return button;
		}

		/// <summary>
		/// Narrows (factor below 1) or widens the time span shown around its centre.
		/// </summary>
		private void Zoom(double factor)
		{
			SetAutoScaleX(false);
			double centre = (viewFirst + viewLast) / 2;
			double half = Math.Max(1, (viewLast - viewFirst) * factor / 2);
			viewFirst = centre - half;
			viewLast = centre + half;
			Redraw();
		}

		private void MoveX(double fraction)
		{
			SetAutoScaleX(false);
			double shift = (viewLast - viewFirst) * fraction;
			viewFirst += shift;
			viewLast += shift;
			Redraw();
		}

		/// <summary>
		/// Moves every band's value range by a fraction of its span; up shows higher values.
		/// </summary>
		private void MoveY(float fraction)
		{
			if (parameterSet == null)
				return;
			SetAutoScaleY(false);
			foreach (KeyValuePair<int, List<Parameter>> band in Bands())
			{
				float[] range = Range(band.Key, band.Value);
				float shift = (range[1] - range[0]) * fraction;
				yRanges[band.Key] = new float[] { range[0] + shift, range[1] + shift };
			}
			Redraw();
		}

		private void SetAutoScaleX(bool on)
		{
			autoScaleX = on;
			btnAutoScaleX.IsPressed = on;
			Redraw();
		}

		/// <summary>
		/// Turning Y auto-scale off anchors each band at the range it had while auto-scaled.
		/// </summary>
		private void SetAutoScaleY(bool on)
		{
			if (autoScaleY && !on && parameterSet != null && dataStore != null)
				foreach (KeyValuePair<int, List<Parameter>> band in Bands())
					yRanges[band.Key] = Range(band.Key, band.Value);
			autoScaleY = on;
			btnAutoScaleY.IsPressed = on;
			Redraw();
		}

		/// <summary>
		/// Shows every row, each band on its parameters' own scale.
		/// </summary>
		private void ShowDataRange()
		{
			SetAutoScaleY(false);
			yRanges.Clear();
			viewFirst = 0;
			viewLast = dataStore == null ? 1 : Math.Max(1, dataStore.GetNumReadings() - 1);
			Redraw();
		}

		/// <summary>
		/// Zooms to the rectangle dragged in Select View Area: its rows, and in each band it
		/// crosses the values it covers.
		/// </summary>
		private void ZoomToSelection()
		{
			if (selection.Width < 2 || plotOnScreen.Width == 0)
				return;
			double rowsPerPixel = (viewLast - viewFirst) / plotOnScreen.Width;
			double first = viewFirst + (selection.Left - plotOnScreen.Left) * rowsPerPixel;
			double last = viewFirst + (selection.Right - plotOnScreen.Left) * rowsPerPixel;
			SetAutoScaleX(false);
			SetAutoScaleY(false);
			SortedList<int, List<Parameter>> bands = Bands();
			foreach (KeyValuePair<int, Rectangle> band in bandsOnScreen)
			{
				Rectangle covered = Rectangle.Intersect(band.Value, selection);
				if (covered.Height < 2 || !bands.ContainsKey(band.Key))
					continue;
				float[] range = Range(band.Key, bands[band.Key]);
				float perPixel = (range[1] - range[0]) / band.Value.Height;
				yRanges[band.Key] = new float[] { range[0] + (band.Value.Bottom - covered.Bottom) * perPixel, range[0] + (band.Value.Bottom - covered.Top) * perPixel };
			}
			viewFirst = first;
			viewLast = last;
			selection = Rectangle.Empty;
			btnSelect.IsPressed = false;
			Redraw();
		}

		private void SelectParameters()
		{
			using (SelectParametersForm form = new SelectParametersForm(parameterSet))
				form.ShowDialog(this);
			Redraw();
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			if (btnSelect.IsPressed)
			{
				dragStart = e.Location;
				selection = Rectangle.Empty;
			}
			base.OnMouseDown(e);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			if (btnSelect.IsPressed && e.Button == MouseButtons.Left)
			{
				selection = Rectangle.FromLTRB(Math.Min(dragStart.X, e.X), Math.Min(dragStart.Y, e.Y), Math.Max(dragStart.X, e.X), Math.Max(dragStart.Y, e.Y));
				Invalidate();
			}
			base.OnMouseMove(e);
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
			Rectangle chart = Rectangle.FromLTRB(0, toolbar.Bottom, ClientSize.Width, ClientSize.Height);
			bandsOnScreen.Clear();
			plotOnScreen = DrawChart(e.Graphics, chart, bandsOnScreen);
			if (!selection.IsEmpty)
				using (Pen pen = new Pen(Color.Black))
				{
					pen.DashStyle = DashStyle.Dash;
					e.Graphics.DrawRectangle(pen, selection);
				}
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
				DrawChart(g, Rectangle.FromLTRB(0, (int)top, area.Width, (int)footerTop - 8), null);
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

		/// <summary>
		/// The band's value range: its data while Y is auto-scaled, else the user's view of it,
		/// else its first parameter's scale.
		/// </summary>
		private float[] Range(int frame, List<Parameter> traces)
		{
			float[] range;
			if (autoScaleY && dataStore.GetNumReadings() > 0)
			{
				range = new float[] { float.MaxValue, float.MinValue };
				uint rows = dataStore.GetNumReadings();
				for (uint row = (uint)Math.Max(0, Math.Min(rows - 1, Math.Floor(viewFirst))); row <= Math.Min(rows - 1, Math.Max(0, viewLast)); row++)
					foreach (Parameter p in traces)
					{
						range[0] = Math.Min(range[0], dataStore.GetValue(p, row));
						range[1] = Math.Max(range[1], dataStore.GetValue(p, row));
					}
				if (range[1] - range[0] < 0.001F)
					range = new float[] { range[0] - 1, range[1] + 1 };
				return range;
			}
			if (yRanges.TryGetValue(frame, out range))
				return range;
			return new float[] { traces[0].MinScaled, traces[0].MaxScaled };
		}

		/// <summary>
		/// Draws the view and returns the plot area; layout, where given, receives each band's
		/// frame and rectangle.
		/// </summary>
		private Rectangle DrawChart(Graphics g, Rectangle bounds, List<KeyValuePair<int, Rectangle>> layout)
		{
			g.FillRectangle(Brushes.White, bounds);
			if (parameterSet == null || dataStore == null || dataStore.GetNumReadings() == 0)
				return Rectangle.Empty;
			g.SmoothingMode = smoothTraces ? SmoothingMode.AntiAlias : SmoothingMode.None;

			SortedList<int, List<Parameter>> bands = Bands();
			Rectangle plot = Rectangle.FromLTRB(bounds.Left + AxisWidth, bounds.Top + 4, bounds.Right - 8, bounds.Bottom - TimeHeight);
			if (bands.Count == 0 || plot.Width < 10 || plot.Height < 10)
				return Rectangle.Empty;
			if (autoScaleX)
			{
				viewFirst = 0;
				viewLast = Math.Max(1, dataStore.GetNumReadings() - 1);
			}
			double first = viewFirst;
			double last = viewLast;

			using (Font small = new Font(Font.FontFamily, 7.5F))
			{
				DrawTimeAxis(g, small, plot, first, last);
				int bandHeight = plot.Height / bands.Count;
				for (int b = 0; b < bands.Count; b++)
				{
					Rectangle band = new Rectangle(plot.Left, plot.Top + b * bandHeight, plot.Width, bandHeight);
					List<Parameter> traces = bands.Values[b];
					float[] range = Range(bands.Keys[b], traces);
					DrawBand(g, small, band, traces, range[0], range[1], first, last, !autoScaleY && !yRanges.ContainsKey(bands.Keys[b]));
					if (layout != null)
						layout.Add(new KeyValuePair<int, Rectangle>(bands.Keys[b], band));
				}
			}
			return plot;
		}

		/// <summary>
		/// Ticks stand at readings, a whole number of rows apart and about 110 pixels apart.
		/// </summary>
		private void DrawTimeAxis(Graphics g, Font font, Rectangle plot, double first, double last)
		{
			double step = Math.Max(1, Math.Ceiling((last - first) * 110 / plot.Width));
			for (double tick = Math.Max(0, Math.Ceiling(first / step) * step); tick <= Math.Min(last, dataStore.GetNumReadings() - 1); tick += step)
			{
				float x = (float)(plot.Left + (tick - first) / (last - first) * plot.Width);
				uint row = (uint)tick;
				g.DrawLine(Pens.Gainsboro, x, plot.Top, x, plot.Bottom);
				string label = dataStore.GetDateStr(row) + "\n" + dataStore.GetTimeStr(row);
				SizeF size = g.MeasureString(label, font);
				float left = Math.Max(plot.Left - AxisWidth, Math.Min(x - size.Width / 2, plot.Right - size.Width));
				g.DrawString(label, font, Brushes.Black, left, plot.Bottom + 2);
			}
		}

		/// <summary>
		/// Draws a band's traces on low to high, or each on its own scale where ownScale is set;
		/// the axis is labelled with low and high.
		/// </summary>
		private void DrawBand(Graphics g, Font font, Rectangle band, List<Parameter> traces, float low, float high, double first, double last, bool ownScale)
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
			uint to = (uint)Math.Max(0, Math.Min(rows - 1, Math.Ceiling(last)));
			uint step = (uint)Math.Max(1, ((double)to - from) / (2 * band.Width));
			for (int n = 0; n < traces.Count; n++)
			{
				Parameter p = traces[n];
				bool own = ownScale && p.MaxScaled > p.MinScaled;
				float bottom = own ? p.MinScaled : low;
				float span = (own ? p.MaxScaled : high) - bottom;
				using (Pen pen = new Pen(traceColours[n % traceColours.Length]))
				{
					List<PointF> points = new List<PointF>();
					for (uint row = from; row <= to && from < rows; row += step)
					{
						float x = (float)(band.Left + (row - first) / (last - first) * band.Width);
						float y = band.Bottom - (dataStore.GetValue(p, row) - bottom) / span * band.Height;
						points.Add(new PointF(x, Math.Max(-10000, Math.Min(10000, y))));
					}
					if (points.Count > 1)
						g.DrawLines(pen, points.ToArray());
					else if (points.Count == 1)
						g.DrawEllipse(pen, points[0].X - 2, points[0].Y - 2, 4, 4);

					pen.DashStyle = DashStyle.Dash;
					if (p.LimitMaxEnabled)
					{
						float y = band.Bottom - (p.LimitMax - bottom) / span * band.Height;
						g.DrawLine(pen, band.Left, y, band.Right, y);
					}
					if (p.LimitMinEnabled)
					{
						float y = band.Bottom - (p.LimitMin - bottom) / span * band.Height;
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
			set { dataStore = value; ShowDataRange(); }
		}
	}
}
