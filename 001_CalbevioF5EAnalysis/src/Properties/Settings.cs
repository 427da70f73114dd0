/*
 * Declares the per-user settings as typed properties over the ApplicationSettingsBase indexer.
 * Each getter unboxes the stored object to the property's type, and each setter stores the value
 * back under the same key. Until a value is changed and saved, a read returns the
 * DefaultSettingValue string parsed into the property's type. The trace colours are held as int
 * ARGB values. The Ext1 and Ext2 groups match ExternalSensorsForm's properties name for name and
 * type for type.
 */
using System.Configuration;

namespace Calbevio.F5E_Analysis.Properties
{
	/// <summary>
	/// The user's saved settings. Limits are in tenths (CO2 in ppm), colours are ARGB values; the
	/// defaults are the BS EN12021 limits.
	/// </summary>
	internal sealed class Settings : ApplicationSettingsBase
	{
		/// <summary>
		/// Each indexer key must match its property's name exactly, because ApplicationSettingsBase
		/// finds a setting by the property name; a mismatched key throws
		/// SettingsPropertyNotFoundException. CallUpgrade reads true in a store where it has never
		/// been saved.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("True")] public bool CallUpgrade { get { return (bool)this["CallUpgrade"]; } set { this["CallUpgrade"] = value; } }
		/// <summary>
		/// An ARGB colour held as a signed int; with alpha 255 in the top byte, every opaque colour
		/// comes out negative. Here -65536 is 0xFFFF0000: alpha 255, red 255, green and blue 0, the
		/// value Color.Red.ToArgb gives. Color.FromArgb turns it back into a Color.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("-65536")] public int ColorTrace1 { get { return (int)this["ColorTrace1"]; } set { this["ColorTrace1"] = value; } }
		[UserScopedSetting, DefaultSettingValue("-16776961")] public int ColorTrace2 { get { return (int)this["ColorTrace2"]; } set { this["ColorTrace2"] = value; } }
		[UserScopedSetting, DefaultSettingValue("-16744448")] public int ColorTrace3 { get { return (int)this["ColorTrace3"]; } set { this["ColorTrace3"] = value; } }
		[UserScopedSetting, DefaultSettingValue("-29696")] public int ColorTrace4 { get { return (int)this["ColorTrace4"]; } set { this["ColorTrace4"] = value; } }
		[UserScopedSetting, DefaultSettingValue("-8388480")] public int ColorTrace5 { get { return (int)this["ColorTrace5"]; } set { this["ColorTrace5"] = value; } }
		/// <summary>
		/// The six colours pair by number with ColoursForm.Trace1 to Trace6 and
		/// Graph.ColorForTrace1 to ColorForTrace6, which take a Color rather than an int.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("-16741493")] public int ColorTrace6 { get { return (int)this["ColorTrace6"]; } set { this["ColorTrace6"] = value; } }
		/// <summary>
		/// Same name as Graph.SmoothTraces, which switches the chart between antialiased and plain
		/// lines.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("False")] public bool SmoothTraces { get { return (bool)this["SmoothTraces"]; } set { this["SmoothTraces"] = value; } }
		/// <summary>
		/// Stored as a plain int, so nothing here limits it to the choices a caller offers.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("1")] public int SelectedStandard { get { return (int)this["SelectedStandard"]; } set { this["SelectedStandard"] = value; } }
		/// <summary>
		/// The gas limits are floats whose defaults are written as whole numbers, so 50 reads back
		/// as 50.0F.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("50")] public float MaxCO { get { return (float)this["MaxCO"]; } set { this["MaxCO"] = value; } }
		/// <summary>
		/// Like MaxCO, MaxCO2 has only a maximum; O2, dew and H2O below each have a Max and Min
		/// pair.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("500")] public float MaxCO2 { get { return (float)this["MaxCO2"]; } set { this["MaxCO2"] = value; } }
		[UserScopedSetting, DefaultSettingValue("220")] public float MaxO2 { get { return (float)this["MaxO2"]; } set { this["MaxO2"] = value; } }
		[UserScopedSetting, DefaultSettingValue("200")] public float MinO2 { get { return (float)this["MinO2"]; } set { this["MinO2"] = value; } }
		/// <summary>
		/// MaxDew's default string is negative and parses to -100.0F like any other float text.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("-100")] public float MaxDew { get { return (float)this["MaxDew"]; } set { this["MaxDew"] = value; } }
		[UserScopedSetting, DefaultSettingValue("50")] public float MinDew { get { return (float)this["MinDew"]; } set { this["MinDew"] = value; } }
		[UserScopedSetting, DefaultSettingValue("250")] public float MaxH2O { get { return (float)this["MaxH2O"]; } set { this["MaxH2O"] = value; } }
		[UserScopedSetting, DefaultSettingValue("-5000")] public float MinH2O { get { return (float)this["MinH2O"]; } set { this["MinH2O"] = value; } }
		/// <summary>
		/// PrintOrientationLandscape reads false on a fresh store.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("False")] public bool PrintOrientationLandscape { get { return (bool)this["PrintOrientationLandscape"]; } set { this["PrintOrientationLandscape"] = value; } }
		/// <summary>
		/// The four margins are separate ints with the same default of 50; nothing here ties them
		/// to a unit or checks them against the page size.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("50")] public int PrintMarginTop { get { return (int)this["PrintMarginTop"]; } set { this["PrintMarginTop"] = value; } }
		[UserScopedSetting, DefaultSettingValue("50")] public int PrintMarginLeft { get { return (int)this["PrintMarginLeft"]; } set { this["PrintMarginLeft"] = value; } }
		[UserScopedSetting, DefaultSettingValue("50")] public int PrintMarginRight { get { return (int)this["PrintMarginRight"]; } set { this["PrintMarginRight"] = value; } }
		[UserScopedSetting, DefaultSettingValue("50")] public int PrintMarginBottom { get { return (int)this["PrintMarginBottom"]; } set { this["PrintMarginBottom"] = value; } }
		/// <summary>
		/// The Ext1 block lines up with ExternalSensorsForm's Ext1 properties. Passed through that
		/// form's setters, Max 100 and Min 0 fit its ±100000 boxes unchanged, while a Decimals
		/// above 3 would come back as 3.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("")] public string Ext1Units { get { return (string)this["Ext1Units"]; } set { this["Ext1Units"] = value; } }
		[UserScopedSetting, DefaultSettingValue("100")] public float Ext1Max { get { return (float)this["Ext1Max"]; } set { this["Ext1Max"] = value; } }
		[UserScopedSetting, DefaultSettingValue("0")] public float Ext1Min { get { return (float)this["Ext1Min"]; } set { this["Ext1Min"] = value; } }
		/// <summary>
		/// Decimals is an int here, but ExternalSensorsForm holds it in a NumericUpDown limited to
		/// 0 to 3.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("1")] public int Ext1Decimals { get { return (int)this["Ext1Decimals"]; } set { this["Ext1Decimals"] = value; } }
		/// <summary>
		/// Each limit has a show flag and a value; both limits start hidden, with value 0.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("False")] public bool Ext1ShowUpperLimit { get { return (bool)this["Ext1ShowUpperLimit"]; } set { this["Ext1ShowUpperLimit"] = value; } }
		[UserScopedSetting, DefaultSettingValue("0")] public float Ext1UpperLimit { get { return (float)this["Ext1UpperLimit"]; } set { this["Ext1UpperLimit"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool Ext1ShowLowerLimit { get { return (bool)this["Ext1ShowLowerLimit"]; } set { this["Ext1ShowLowerLimit"] = value; } }
		[UserScopedSetting, DefaultSettingValue("0")] public float Ext1LowerLimit { get { return (float)this["Ext1LowerLimit"]; } set { this["Ext1LowerLimit"] = value; } }
		/// <summary>
		/// Ext2 repeats Ext1 key for key with the same defaults, matching the form's second group
		/// box.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("")] public string Ext2Units { get { return (string)this["Ext2Units"]; } set { this["Ext2Units"] = value; } }
		[UserScopedSetting, DefaultSettingValue("100")] public float Ext2Max { get { return (float)this["Ext2Max"]; } set { this["Ext2Max"] = value; } }
		[UserScopedSetting, DefaultSettingValue("0")] public float Ext2Min { get { return (float)this["Ext2Min"]; } set { this["Ext2Min"] = value; } }
		[UserScopedSetting, DefaultSettingValue("1")] public int Ext2Decimals { get { return (int)this["Ext2Decimals"]; } set { this["Ext2Decimals"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool Ext2ShowUpperLimit { get { return (bool)this["Ext2ShowUpperLimit"]; } set { this["Ext2ShowUpperLimit"] = value; } }
		[UserScopedSetting, DefaultSettingValue("0")] public float Ext2UpperLimit { get { return (float)this["Ext2UpperLimit"]; } set { this["Ext2UpperLimit"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool Ext2ShowLowerLimit { get { return (bool)this["Ext2ShowLowerLimit"]; } set { this["Ext2ShowLowerLimit"] = value; } }
		[UserScopedSetting, DefaultSettingValue("0")] public float Ext2LowerLimit { get { return (float)this["Ext2LowerLimit"]; } set { this["Ext2LowerLimit"] = value; } }
		/// <summary>
		/// The SS_ flags come in Min, Max and Ave triples for nine quantities, from air temperature
		/// through Ext2; in every triple only the Ave flag defaults to true.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMinAirTemp { get { return (bool)this["SS_ShowMinAirTemp"]; } set { this["SS_ShowMinAirTemp"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMaxAirTemp { get { return (bool)this["SS_ShowMaxAirTemp"]; } set { this["SS_ShowMaxAirTemp"] = value; } }
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_ShowAveAirTemp { get { return (bool)this["SS_ShowAveAirTemp"]; } set { this["SS_ShowAveAirTemp"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMinAmbTemp { get { return (bool)this["SS_ShowMinAmbTemp"]; } set { this["SS_ShowMinAmbTemp"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMaxAmbTemp { get { return (bool)this["SS_ShowMaxAmbTemp"]; } set { this["SS_ShowMaxAmbTemp"] = value; } }
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_ShowAveAmbTemp { get { return (bool)this["SS_ShowAveAmbTemp"]; } set { this["SS_ShowAveAmbTemp"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMinDewPoint { get { return (bool)this["SS_ShowMinDewPoint"]; } set { this["SS_ShowMinDewPoint"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMaxDewPoint { get { return (bool)this["SS_ShowMaxDewPoint"]; } set { this["SS_ShowMaxDewPoint"] = value; } }
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_ShowAveDewPoint { get { return (bool)this["SS_ShowAveDewPoint"]; } set { this["SS_ShowAveDewPoint"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMinO2 { get { return (bool)this["SS_ShowMinO2"]; } set { this["SS_ShowMinO2"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMaxO2 { get { return (bool)this["SS_ShowMaxO2"]; } set { this["SS_ShowMaxO2"] = value; } }
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_ShowAveO2 { get { return (bool)this["SS_ShowAveO2"]; } set { this["SS_ShowAveO2"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMinBar { get { return (bool)this["SS_ShowMinBar"]; } set { this["SS_ShowMinBar"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMaxBar { get { return (bool)this["SS_ShowMaxBar"]; } set { this["SS_ShowMaxBar"] = value; } }
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_ShowAveBar { get { return (bool)this["SS_ShowAveBar"]; } set { this["SS_ShowAveBar"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMinCO2 { get { return (bool)this["SS_ShowMinCO2"]; } set { this["SS_ShowMinCO2"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMaxCO2 { get { return (bool)this["SS_ShowMaxCO2"]; } set { this["SS_ShowMaxCO2"] = value; } }
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_ShowAveCO2 { get { return (bool)this["SS_ShowAveCO2"]; } set { this["SS_ShowAveCO2"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMinCO { get { return (bool)this["SS_ShowMinCO"]; } set { this["SS_ShowMinCO"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMaxCO { get { return (bool)this["SS_ShowMaxCO"]; } set { this["SS_ShowMaxCO"] = value; } }
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_ShowAveCO { get { return (bool)this["SS_ShowAveCO"]; } set { this["SS_ShowAveCO"] = value; } }
		/// <summary>
		/// The Ext1 and Ext2 triples mirror the Ext settings above only by name; nothing here links
		/// them.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMinExt1 { get { return (bool)this["SS_ShowMinExt1"]; } set { this["SS_ShowMinExt1"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMaxExt1 { get { return (bool)this["SS_ShowMaxExt1"]; } set { this["SS_ShowMaxExt1"] = value; } }
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_ShowAveExt1 { get { return (bool)this["SS_ShowAveExt1"]; } set { this["SS_ShowAveExt1"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMinExt2 { get { return (bool)this["SS_ShowMinExt2"]; } set { this["SS_ShowMinExt2"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowMaxExt2 { get { return (bool)this["SS_ShowMaxExt2"]; } set { this["SS_ShowMaxExt2"] = value; } }
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_ShowAveExt2 { get { return (bool)this["SS_ShowAveExt2"]; } set { this["SS_ShowAveExt2"] = value; } }
		/// <summary>
		/// Of the five single flags from SS_ShowOilImpactor to SS_ShowPoly, only SS_ShowOilImpactor
		/// defaults to true.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_ShowOilImpactor { get { return (bool)this["SS_ShowOilImpactor"]; } set { this["SS_ShowOilImpactor"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowOilTube { get { return (bool)this["SS_ShowOilTube"]; } set { this["SS_ShowOilTube"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowSO2 { get { return (bool)this["SS_ShowSO2"]; } set { this["SS_ShowSO2"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowNOx { get { return (bool)this["SS_ShowNOx"]; } set { this["SS_ShowNOx"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowPoly { get { return (bool)this["SS_ShowPoly"]; } set { this["SS_ShowPoly"] = value; } }
		/// <summary>
		/// SS_ShowOnlineParameters starts on and SS_ShowPointParameters off. They are separate
		/// bools, so both may be saved as true or both as false.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_ShowOnlineParameters { get { return (bool)this["SS_ShowOnlineParameters"]; } set { this["SS_ShowOnlineParameters"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowPointParameters { get { return (bool)this["SS_ShowPointParameters"]; } set { this["SS_ShowPointParameters"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_ShowFailuresOnly { get { return (bool)this["SS_ShowFailuresOnly"]; } set { this["SS_ShowFailuresOnly"] = value; } }
		/// <summary>
		/// The key keeps the spelling SS_IncludeHeadder. Renaming the property alone would break
		/// the indexer lookup, and values saved under the old name would no longer be read.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_IncludeHeadder { get { return (bool)this["SS_IncludeHeadder"]; } set { this["SS_IncludeHeadder"] = value; } }
		/// <summary>
		/// SS_Aggregate starts false; SS_AggregateInterval keeps its own value whether the flag is
		/// on or off.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_Aggregate { get { return (bool)this["SS_Aggregate"]; } set { this["SS_Aggregate"] = value; } }
		/// <summary>
		/// An int with default 60. This class gives no unit for it, and nothing here rejects zero
		/// or a negative value.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("60")] public int SS_AggregateInterval { get { return (int)this["SS_AggregateInterval"]; } set { this["SS_AggregateInterval"] = value; } }
		/// <summary>
		/// Of the four flags SS_First, SS_Average, SS_Maximum and SS_Minimum, only SS_Average
		/// defaults to true. They are independent bools, so any mix of them can be saved.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_First { get { return (bool)this["SS_First"]; } set { this["SS_First"] = value; } }
		[UserScopedSetting, DefaultSettingValue("True")] public bool SS_Average { get { return (bool)this["SS_Average"]; } set { this["SS_Average"] = value; } }
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_Maximum { get { return (bool)this["SS_Maximum"]; } set { this["SS_Maximum"] = value; } }
		/// <summary>
		/// The last setting. Adding another means a new property with its own attribute pair and an
		/// indexer key equal to its name.
		/// </summary>
		[UserScopedSetting, DefaultSettingValue("False")] public bool SS_Minimum { get { return (bool)this["SS_Minimum"]; } set { this["SS_Minimum"] = value; } }
	}
}
