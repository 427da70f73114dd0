using System;
using System.Text;
using System.Xml.Serialization;

namespace Calbevio.F5E_Analysis {
    /// <summary>
    /// Parameter class - contains all the settings for a parameter.
    /// Early versions of the F5E-Analysis software had one-to-one
    /// matching between certain variables and certain columns.  Since
    /// the formats have changed, those variables are only retained for
    /// backwards compatibility.
    /// </summary>
    public class Parameter {

        #region Private member variables
        private ushort paramIdent;          // The internal ident number of the parameter.
        private string paramLongName;       // The name that will appear in the graph.
        private string paramShortName;      // Not used.  To be deleted in future versions.
        private string paramUnits;          // Engineering units.
        private int decimalPlaces;          // Number of decimal places to show.
        private short paramValue;
        private short paramMaxRaw;          // Raw value to map to maximum scaled value.
        private short paramMinRaw;          // Raw value to map to minimum scaled value.
        private float paramMaxScaled;       // Scaled value to map to maximum raw value.
        private float paramMinScaled;       // Scaled value to map to minimum raw value.
        private float spanScaled;
        private float spanRaw;
        private float scale;
        private float result;
        private bool displayed;             // True if parameter should be displayed in graph.
        private int frame;
        private bool spreadsheet;           // True if parameter should be displayed in spreadsheet.
        private float limitMax;             // If non-zero, maximum scaled value to allow.
        private float limitMin;             // If non-zero, minimum scaled value to allow.
        private bool limitMaxEnabled;       // True if a maximum scaled limit is being applied.
        private bool limitMinEnabled;       // True if a minimum scaled limit is being applied.
        #endregion End private member variables

        #region Constructors
        /// <summary>
        /// Basic constructor just initializes all variables to zero and
        /// defaults to not displayed, not shown in spreadsheet, frame 0.
        /// </summary>
        public Parameter() {
            // The scaled and raw bounds stay zero here, so conversions give NaN or infinity until
            // the bounds are set.
            paramIdent = 0;
            paramLongName = "";
            paramShortName = "";
            paramUnits = "";
            decimalPlaces = 0;

            displayed = false;
            spreadsheet = false;
            frame = 0;
        }

        /// <summary>
        /// Constructor initializes all the variables from function call.
        /// </summary>
        /// <param name="ParamIdent">ShortInt identifier of GEV command.</param>
        /// <param name="LongName">Name to display in graph.</param>
        /// <param name="MaxScaled">Scaled value to map to maximum raw.</param>
        /// <param name="MinScaled">Scaled value to map to minimum raw.</param>
        /// <param name="DecimalPlaces">Number of decimal places to show.</param>
        /// <param name="Units">Engineering units.</param>
        /// <param name="Displayed">Flag if it should be visible in graph.</param>
        /// <param name="Spreadsheet">Flag if it should be visible in spreadsheet.</param>
        public Parameter(ushort ParamIdent, string LongName, float MaxScaled, float MinScaled,
                            ushort DecimalPlaces, string Units, bool Displayed, bool Spreadsheet,
                            int Frame) {

            paramIdent = ParamIdent;
            paramLongName = LongName;
            paramShortName = "";
            paramUnits = Units;
            decimalPlaces = DecimalPlaces;
            
            paramMaxScaled = MaxScaled;
            // The raw bounds are the scaled bounds truncated toward zero and cast to short. With
            // MaxScaled 100.5 and MinScaled 0, the raw span is 100 against a scaled span of 100.5,
            // so the conversion scale is about 0.995 and not 1.
            paramMaxRaw = (short)paramMaxScaled;
            paramMinScaled = MinScaled;
            paramMinRaw = (short)paramMinScaled;

            displayed = Displayed;
            spreadsheet = Spreadsheet;
            frame = Frame;

            // Limits start disabled and are enabled only through the LimitMax and LimitMin
            // setters.
            limitMax = 0;
            limitMin = 0;
            limitMaxEnabled = false;
            limitMinEnabled = false;
        }
        #endregion End constructors

        #region Properties
        public bool LimitMaxEnabled {
            get { return limitMaxEnabled; }
        }

        public bool LimitMinEnabled {
            get { return limitMinEnabled; }
        }

        public float LimitMax {
            get { return limitMax; }
            // Setting a limit always enables it, even when the value is zero. Only LimitMaxDisable
            // turns it off again.
            set {
                limitMax = value;
                limitMaxEnabled = true;
            }
        }

        public float LimitMin {
            get { return limitMin; }
            // Setting a limit always enables it, even when the value is zero. Only LimitMinDisable
            // turns it off again.
            set {
                limitMin = value;
                limitMinEnabled = true;
            }
        }

        public bool Displayed {
            get { return displayed; }
            set { displayed = value; }
        }

        public bool Spreadsheet {
            get { return spreadsheet; }
            set { spreadsheet = value; }
        }

        public int Frame {
            get { return frame; }
            set { frame = value; }
        }

        public ushort ParamIdent {
            get { return paramIdent; }
            set { paramIdent = value; }
        }

        public string LongName {
            get { return paramLongName; }
            set { paramLongName = value; }
        }

        public string ShortName {
            get { return paramShortName; }
            set { paramShortName = value; }
        }

        public string Units {
            get { return paramUnits; }
            set { paramUnits = value; }
        }

        public string StringValue {
            get { return this.paramValue.ToString(); }
        }

        public int DecimalPlaces {
            get { return decimalPlaces; }
            set { decimalPlaces = value; }
        }

        public short Value {
            get { return paramValue; }
            set { paramValue = value; }
        }

        public float MaxScaled {
            get { return paramMaxScaled; }
            set { paramMaxScaled = value; }
        }

        public float MinScaled {
            get { return paramMinScaled; }
            set { paramMinScaled = value; }
        }
        #endregion End properties

        #region Public methods
        /// <summary>
        /// Simple operation to disable any scaled minimum limit placed on this parameter.
        /// </summary>
        public void LimitMinDisable() {
            // The stored LimitMin value is kept, and only the flag is cleared.
            limitMinEnabled = false;
        }

        /// <summary>
        /// Simple operation to disable any scaled maximum limit placed on 
        /// this parameter.
        /// </summary>
        public void LimitMaxDisable() {
            // The stored LimitMax value is kept, and only the flag is cleared.
            limitMaxEnabled = false;
        }

        /// <summary>
        /// Method takes a raw value and converts it to the scaled value.
        /// </summary>
        /// <param name="raw">Number of counts (raw) to convert to real-world engineering values.</param>
        /// <returns>Scaled value to map to scaled data.</returns>
        /// <param name="IsOffset">True if cutting off from 0, false if floor starts at minimum count number.</param>
        public float RawToScaled(short raw, bool IsOffset) {
            // The spans are recomputed on every call, so later changes to MaxScaled or MinScaled
            // apply to the scaled side at once. The raw bounds keep whatever the constructor set.
            spanScaled = this.paramMaxScaled - this.paramMinScaled;
            spanRaw = paramMaxRaw - paramMinRaw;
            // When MaxScaled equals MinScaled, as after the default constructor, the spans are
            // zero and float division gives NaN or infinity instead of throwing.
            scale = spanRaw / spanScaled;
            if (IsOffset) {
                // Offset mode ignores both minimums and scales raw from zero. With bounds of 410
                // and -410 the scale is 820/820 = 1, so raw 100 gives 100.
                result = raw / scale;
            } else {
                // Range mode maps MinRaw to MinScaled. With MaxScaled 100.5 and MinScaled 0, the
                // scale is about 0.995, so raw 50 gives (50 - 0)/0.995 + 0, which is about 50.25.
                result = (raw - paramMinRaw)/scale + paramMinScaled;
            }
            return result;
        }

        /// <summary>
        /// Method takes a scaled engineering value and outputs the raw count.
        /// </summary>
        /// <param name="scaled">Scaled value to convert to raw.</param>
        /// <returns>Raw count.</returns>
        /// <param name="IsOffset">True if raw should start at zero, false if raw should be mapped to between MinScaled and MaxScaled.</param>
        public short ScaledToRaw(float scaled, bool IsOffset) {
            spanScaled = this.paramMaxScaled - this.paramMinScaled;
            spanRaw = paramMaxRaw - paramMinRaw;
            scale = spanRaw / spanScaled;
            if (IsOffset) {
                // This is the inverse of the offset branch of RawToScaled.
                result = scaled * scale;
            } else {
                // This is the inverse of the range branch of RawToScaled. The cast below truncates
                // toward zero and does not clamp to the short range, so a round trip can lose up
                // to one count.
                result = (scaled - paramMinScaled) * scale + paramMinRaw;
            }
            return (short)result;
        }

        /// <summary>
        /// Override the ToString() method so it's easier to dump to a text widget.
        /// </summary>
        /// <returns>Entire parameter listing as one string.</returns>
        public override string ToString() {
            // The fields are joined with no separators, so the text cannot be split back into
            // fields.
            string value =
                        this.paramIdent.ToString() +
                        this.paramLongName +
                        this.paramShortName +
                        this.paramUnits +
                        this.paramValue.ToString() +
                        this.paramMaxScaled.ToString() +
                        this.paramMinScaled.ToString() +
                        this.decimalPlaces.ToString();
            return value;
        }

        /// <summary>
        /// Returns a string that can be used in an X-Y plot legend or in a spreadsheet header.
        /// </summary>
        /// <returns>String >> "LongName (410.00 D/s -410.00)".</returns>
        public string ToDisplayString() {
            // An empty name marks the parameter as unused. A null name does not match here and
            // yields a label that starts with " (".
            if (paramLongName != "") {
                // The bounds are formatted with the current culture, so the decimal separator
                // follows the user's locale. DecimalPlaces is not used here.
                string value = paramLongName + " (" +
                    this.paramMaxScaled.ToString("0.00") + " " +
                    this.paramUnits + " " +
                    this.paramMinScaled.ToString("0.00") + ")";
                return value;
            } else {
                return Program.resourceMgr.GetString("ParameterUnused");
            }
            
        }
        #endregion End public methods
    }
}
