/*
 * Builds a dialog of two identical group boxes, one per external sensor. Each box holds a units
 * box, number boxes for maximum, minimum, decimals and the two limits, and a check box beside each
 * limit. The Ext1 and Ext2 properties read and write these controls directly, so the form keeps no
 * other copy of the values. The numeric setters clamp each value to its box's range through
 * SetNumber.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Calbevio.F5E_Analysis
{
	/// <summary>
	/// Setup -> Config External Sensors: units, graph range, decimal places and the optional
	/// upper and lower limits of the two external sensors, Ext1 and Ext2.
	/// </summary>
	public class ExternalSensorsForm : Form
	{
		/// <summary>
		/// Each array is indexed by sensor: 0 backs the Ext1 properties, 1 the Ext2 ones.
		/// </summary>
		private TextBox[] units = new TextBox[2];
		private NumericUpDown[] max = new NumericUpDown[2];
		private NumericUpDown[] min = new NumericUpDown[2];
		private NumericUpDown[] decimals = new NumericUpDown[2];
		private CheckBox[] showUpper = new CheckBox[2];
		private NumericUpDown[] upper = new NumericUpDown[2];
		private CheckBox[] showLower = new CheckBox[2];
		private NumericUpDown[] lower = new NumericUpDown[2];

		public ExternalSensorsForm()
		{
			for (int s = 0; s < 2; s++)
			{
				GroupBox group = new GroupBox();
				group.Text = "External Sensor " + (s + 1);
				// The groups sit side by side, at x 12 and 252.
				group.SetBounds(12 + s * 240, 12, 228, 220);
				units[s] = new TextBox();
				max[s] = NewNumber(3);
				min[s] = NewNumber(3);
				decimals[s] = NewNumber(0);
				// Narrows the decimals box from the shared ±100000 range to 0 to 3 whole places.
				decimals[s].Minimum = 0;
				decimals[s].Maximum = 3;
				showUpper[s] = new CheckBox();
				showUpper[s].Text = "Upper Limit";
				upper[s] = NewNumber(3);
				showLower[s] = new CheckBox();
				showLower[s].Text = "Lower Limit";
				lower[s] = NewNumber(3);
				Control[] rows = { units[s], max[s], min[s], decimals[s], upper[s], lower[s] };
				// Parallel to rows. The null entries leave the limit boxes without a label,
				// because the check boxes placed below share their rows. Row 4's box is at y 22 +
				// 4 × 30 = 142, the same y as the Upper Limit check box, and row 5's is at 172,
				// beside Lower Limit.
				string[] names = { "Units", "Maximum", "Minimum", "Decimals", null, null };
				for (int r = 0; r < rows.Length; r++)
				{
					if (names[r] != null)
					{
						Label label = new Label();
						label.Text = names[r];
						label.SetBounds(10, 26 + r * 30, 100, 20);
						group.Controls.Add(label);
					}
					rows[r].SetBounds(116, 22 + r * 30, 100, 20);
					group.Controls.Add(rows[r]);
				}
				showUpper[s].SetBounds(10, 142, 104, 20);
				showLower[s].SetBounds(10, 172, 104, 20);
				group.Controls.Add(showUpper[s]);
				group.Controls.Add(showLower[s]);
				Controls.Add(group);
			}
			ColoursForm.MakeDialog(this, "Config External Sensors", new Size(492, 280), new Point(300, 244));
		}

		private static NumericUpDown NewNumber(int decimalPlaces)
		{
			NumericUpDown number = new NumericUpDown();
			number.DecimalPlaces = decimalPlaces;
			number.Minimum = -100000;
			number.Maximum = 100000;
			return number;
		}

		private static void SetNumber(NumericUpDown number, float value)
		{
			// The float is converted to decimal before clamping, so a NaN or a value outside
			// decimal's range throws OverflowException. In-range values are clamped: 250000
			// becomes 100000, and in a decimals box 7 becomes 3.
			number.Value = Math.Max(number.Minimum, Math.Min(number.Maximum, (decimal)value));
		}

		public string Ext1Units { get { return units[0].Text; } set { units[0].Text = value; } }
		public float Ext1Max { get { return (float)max[0].Value; } set { SetNumber(max[0], value); } }
		public float Ext1Min { get { return (float)min[0].Value; } set { SetNumber(min[0], value); } }
		/// <summary>
		/// The int widens to float for SetNumber, and on reading the decimal Value is truncated
		/// back to int.
		/// </summary>
		public int Ext1Decimals { get { return (int)decimals[0].Value; } set { SetNumber(decimals[0], value); } }
		public bool Ext1ShowUpperLimit { get { return showUpper[0].Checked; } set { showUpper[0].Checked = value; } }
		public float Ext1UpperLimit { get { return (float)upper[0].Value; } set { SetNumber(upper[0], value); } }
		public bool Ext1ShowLowerLimit { get { return showLower[0].Checked; } set { showLower[0].Checked = value; } }
		public float Ext1LowerLimit { get { return (float)lower[0].Value; } set { SetNumber(lower[0], value); } }
		public string Ext2Units { get { return units[1].Text; } set { units[1].Text = value; } }
		public float Ext2Max { get { return (float)max[1].Value; } set { SetNumber(max[1], value); } }
		public float Ext2Min { get { return (float)min[1].Value; } set { SetNumber(min[1], value); } }
		public int Ext2Decimals { get { return (int)decimals[1].Value; } set { SetNumber(decimals[1], value); } }
		public bool Ext2ShowUpperLimit { get { return showUpper[1].Checked; } set { showUpper[1].Checked = value; } }
		public float Ext2UpperLimit { get { return (float)upper[1].Value; } set { SetNumber(upper[1], value); } }
		public bool Ext2ShowLowerLimit { get { return showLower[1].Checked; } set { showLower[1].Checked = value; } }
		public float Ext2LowerLimit { get { return (float)lower[1].Value; } set { SetNumber(lower[1], value); } }
	}
}
