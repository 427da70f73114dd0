/*
 * Exercises DataStore, Parameter, ParameterSet and PressConfig directly, without forms. The stored
 * readings, failure counts, scaling, renumbering and XML round-trip checked here are the rules
 * that the form-level checks rely on.
 */
using System;
using System.IO;
using System.Xml;
using Xunit;

namespace Calbevio.F5E_Analysis.Tests
{
	/// <summary>
	/// The rules the jobs rest on: stored values and failures, parameter scaling and sets, and
	/// the chart configuration's XML form.
	/// </summary>
	public class RulesTests
	{
		/// <summary>
		/// The two parameters have idents 0 and 1. O2 takes one decimal place, so raw 209 reads
		/// 20.9, while CO2 takes none. They differ only in their last boolean argument.
		/// </summary>
		private static ParameterSet Set()
		{
			ParameterSet set = new ParameterSet();
			set.AddParameter(new Parameter(0, "Average O2", 25, 0, 1, "%", true, true, 2));
			set.AddParameter(new Parameter(1, "Average CO2", 1000, 0, 0, "ppm", true, false, 4));
			return set;
		}

		[Fact]
		public void DataStoreScalesValuesAndCountsShownFailures()
		{
			ParameterSet set = Set();
			DataStore store = new DataStore(set, 1);
			store.MinsInterval = 15;
			for (int i = 0; i < 3; i++)
			{
				store.AddDate(new DateTime(2026, 3, 2));
				// Times are in minutes from midnight: 480 + 15i gives 08:00, 08:15 and 08:30.
				store.AddTime((ushort)(480 + 15 * i));
				store.AddFailures(i == 1 ? 1U : i == 2 ? 2U : 0U);
				store.AddValue(set[0], (short)(209 + i));
				store.AddValue(set[1], (short)(420 + i));
				store.StoreRow();
			}
			Assert.Equal(21.1F, store.GetValue(set[0], 2));
			Assert.Equal(422F, store.GetValue(set[1], 2));
			// Row 1's flag 1 is bit 0 (O2), and row 2's flag 2 is bit 1 (CO2). Only one failure is
			// counted, found at row 1.
			Assert.Equal(1U, store.GetNumFailures());
			Assert.Equal(1U, store.GetFailureRow(0));
			Assert.Equal(0U, store.GetSampleForDate(new DateTime(2026, 3, 2)));
			Assert.Equal(5U, store.GetSampleForDate(new DateTime(2026, 3, 2, 9, 0, 0)));
			// Index 4 is past the three stored rows, yet its time still follows the interval: 480
			// + 4 × 15 = 540 minutes, giving 09:00.
			Assert.Equal("09:00", store.GetTimeStr(4));
			// Row 3 is out of range, and a parameter ident missing from the set is refused. Both
			// throw ArgumentException.
			Assert.Throws<ArgumentException>(() => store.GetValue(set[0], 3));
			Assert.Throws<ArgumentException>(() => store.AddValue(new Parameter(5, "x", 1, 0, 0, "", false, false, 0), 1));
		}

		[Fact]
		public void ParameterScalesBetweenRawAndEngineeringValues()
		{
			Parameter p = new Parameter(0, "Dew", 20.5F, -80, 1, "°C", true, true, 1);
			Assert.Equal(-29.75F, p.RawToScaled(-30, false), 3);
			Assert.Equal(-80.4F, p.RawToScaled(-80, true), 3);
			Assert.Equal((short)-29, p.ScaledToRaw(-29.7F, false));
			// The display text is the name followed by the maximum, units and minimum, each to two
			// decimals. A parameter built with no arguments shows "Not Used".
			Assert.Equal("Dew (20.50 °C -80.00)", p.ToDisplayString());
			Assert.Equal("Not Used", new Parameter().ToDisplayString());
			Assert.False(p.LimitMaxEnabled);
			// Setting any maximum, even zero, turns the limit on, so its enabled state is tracked
			// apart from its value. LimitMaxDisable turns it off again.
			p.LimitMax = 0;
			Assert.True(p.LimitMaxEnabled);
			p.LimitMaxDisable();
			Assert.False(p.LimitMaxEnabled);
		}

		[Fact]
		public void ParameterSetFindsByNameAndRenumbers()
		{
			ParameterSet set = Set();
			// A repeated ident is refused. Only one parameter of Set() counts toward the
			// spreadsheet.
			Assert.Throws<ArgumentException>(() => set.AddParameter(new Parameter(1, "Other", 1, 0, 0, "", false, false, 0)));
			Assert.Equal(1, set.NumberOfSpreadParameters);
			set.SetParameterDisplayed("Average CO2", false);
			Assert.False(set[1].Displayed);
			// An index past the two entries returns an empty-named parameter instead of throwing.
			Assert.Equal("", set[7].LongName);
			set[1].ShortName = "AveCO2";
			Assert.True(set.ParameterExists("AveCO2"));
			// Inserting renumbers idents by position, so the new parameter's 9 becomes 0. Removing
			// it renumbers O2 back to 0.
			set.InsertParameterAt(0, new Parameter(9, "First", 1, 0, 0, "", false, false, 0));
			Assert.Equal(new ushort[] { 0, 1, 2 }, new[] { set[0].ParamIdent, set[1].ParamIdent, set[2].ParamIdent });
			set.RemoveParameterAt(0);
			Assert.Equal("Average O2", set[0].LongName);
			Assert.Equal(0, set[0].ParamIdent);
		}

		[Fact]
		public void PressConfigIsWrittenAndReadBackAsXml()
		{
			PressConfig config = new PressConfig();
			config.AutoScaleX = true;
			config.AutoScaleY = false;
			config.FileNameTemplate = "F6100_<date>&.csv";
			config.PathRoot = "/data";
			StringWriter text = new StringWriter();
			using (XmlTextWriter writer = new XmlTextWriter(text))
				config.WriteConfig(writer);

			PressConfig read = new PressConfig();
			read.AutoScaleY = true;
			// The written output is wrapped in a Root element so it parses as one document.
			// ReadToFollowing then places the reader on the Config element that ReadConfig
			// expects. AutoScaleY is preset to true, so reading false proves the value was loaded.
			// The template's <, > and & must survive the round trip.
			using (XmlTextReader reader = new XmlTextReader(new StringReader("<Root>" + text + "</Root>")))
			{
				reader.ReadToFollowing("Config");
				read.ReadConfig(reader);
			}
			Assert.True(read.AutoScaleX);
			Assert.False(read.AutoScaleY);
			Assert.Equal("F6100_<date>&.csv", read.FileNameTemplate);
			Assert.Equal("/data", read.PathRoot);
		}
	}
}
