/*
 * Loads a comma-separated monitor log into DataStore objects and flags readings that break the
 * limits held on the main form. CheckFileHeaderForExternalSensors reads only the header to learn
 * which external sensor columns exist and whether columns 9 to 11 hold water content or dew point.
 * ReadFile then makes one pass to sample the logging interval and count lines, reopens the file,
 * and feeds each line to ExtractDataFromLine. Regular rows go to the graph store, with zero rows
 * inserted to fill time gaps, while rows carrying a tube or gas point result go to one of five
 * point stores. Each row gets a failure bitmask whose bit index equals the reading's column in the
 * graph store, and CheckFailures rebuilds those masks from stored values. The stores, parameter
 * sets and loading form must be assigned through the properties before ReadFile runs, and the
 * parent object must be a MainForm.
 */
using System;
using System.Text;
using System.IO;
using System.Windows.Forms;

namespace Calbevio.F5E_Analysis
{
    public class FileManager
    {
        /// <summary>
        /// Codes start at 2 so that code minus 3 gives both the failure bit and the graph column:
        /// Code_MinAir (3) maps to bit 0, Code_MinCO (21) to bit 18 and Code_AveExt2 (29) to bit
        /// 26. The H2O codes 30 to 32 sit after the Ext block, so CheckFailureFlag moves them down
        /// a further 21 onto bits 6 to 8, the same bits dew point uses.
        /// </summary>
        public enum ParameterCodes
        {
            Code_numAverages = 2,
            Code_MinAir,
            Code_MaxAir,
            Code_AveAir,
            Code_MinAmb,
            Code_MaxAmb,
            Code_AveAmb,
            Code_MinDew,
            Code_MaxDew,
            Code_AveDew,
            Code_MinO2,
            Code_MaxO2,
            Code_AveO2,
            Code_MinBar,
            Code_MaxBar,
            Code_AveBar,
            Code_MinCO2,
            Code_MaxCO2,
            Code_AveCO2,
            Code_MinCO,
            Code_MaxCO,
            Code_AveCO,
            Code_MinExt1,
            Code_MaxExt1,
            Code_AveExt1,
            Code_MinExt2,
            Code_MaxExt2,
            Code_AveExt2,
            Code_MinH2O,
            Code_MaxH2O,
            Code_AveH2O
        }

        /// <summary>
        /// Parameter layout of the graph store: indexes 0 to 20 are the fixed readings, and 21
        /// onward hold whichever external sensors are active, Ext1 first.
        /// </summary>
        private ParameterSet    paramSetGraph;
        /// <summary>
        /// One parameter set per point-test column, indexed 0 to 4 in the order Oil-Impactor,
        /// Oil-Tube, SO2, NOx, Poly; each uses slot 21 for the test result.
        /// </summary>
        private ParameterSet[]  paramSetPoints;
        /// <summary>
        /// Shared by both file-reading methods; each opens it and closes it in its finally block.
        /// </summary>
        private Stream          stream;
        private DataStore       dsGraph;
        /// <summary>
        /// Paired by index with paramSetPoints; ExtractDataFromLine picks the pair from the
        /// point-test column that holds a value.
        /// </summary>
        private DataStore[]     dsPoints;
        private Graph           graph;
        /// <summary>
        /// Used as the format provider for the dd-MM-yyyy date parse and for every decimal.Parse in
        /// this class.
        /// </summary>
        private IFormatProvider culture = new System.Globalization.CultureInfo("en-GB", true);

        /// <summary>
        /// Assigned through Loading; ReadFile sets its maximum, steps it once per line and polls it
        /// for cancel.
        /// </summary>
        private LoadingForm     lf;
        /// <summary>
        /// Cast to MainForm wherever limits, multipliers or the Ext limit-display switches are
        /// read.
        /// </summary>
        private Object          mainParentForm;
        /// <summary>
        /// Time of the first regular line sampled by ExtractTimeInterval, or DateTime.MinValue if
        /// none was found.
        /// </summary>
        private DateTime        firstDateTime;
        /// <summary>
        /// Time of the last regular row stored; DateTime.MinValue before the first one, which tells
        /// ExtractDataFromLine to skip the gap check.
        /// </summary>
        private DateTime        lastDateTime;
        /// <summary>
        /// True when the header names columns 9 to 11 MinH2O/MaxH2O/AveH2O instead of dew point; it
        /// decides what lands in graph columns 6 to 8 and which limits they are tested against.
        /// </summary>
        private bool            milligramWaterFile;

        /// <summary>
        /// Only keeps the parent; stores, parameter sets and the loading form are supplied later
        /// through the properties.
        /// </summary>
        public FileManager(Object MainParentForm)
        {
            culture = new System.Globalization.CultureInfo("en-GB", true);
            mainParentForm = MainParentForm;
            milligramWaterFile = false;
        }

        /// <summary>
        /// Reads only the first line to validate the header and collect external sensor names,
        /// returning true when the header matches. A line under 204 characters shows a message,
        /// while a longer line that matches neither layout returns false silently. Any exception,
        /// such as an unreadable file or an empty one giving a null line, is shown and yields false
        /// with the out values left at their defaults. It also sets milligramWaterFile as a side
        /// effect.
        /// </summary>
        public bool CheckFileHeaderForExternalSensors(string FileName,      // Path to file
                                                      out bool ext1Active, out bool ext2Active,       // set to FALSE is sensor not present
                                                      out string ext1Name, out string ext2Name)
        {
            StreamReader reader;
            bool fileValid = true;

            // Set defaults (for headers that don't have ext sensor info
            ext1Name = "";
            ext2Name = "";

            ext1Active      = false;
            ext2Active      = false;

            try
            {
                stream = File.Open(FileName, FileMode.Open, FileAccess.Read, FileShare.Read);
                reader = new StreamReader(stream, Encoding.Default);

                string headerLine = reader.ReadLine();
                // A shorter line cannot hold the fixed column block, and the Substring below would
                // throw.
                if (headerLine.Length < 204)
                {
                    MessageBox.Show("Invalid header found - are you opening the right file?");
                    fileValid = false;
                }
                else
                {
                    // The first 204 characters must equal one of two fixed layouts, which differ
                    // only in whether columns 9 to 11 are water content or dew point.
                    string headerLeft = headerLine.Substring(0, 204);

                    if (headerLeft != "Date,Time,NumAve,MinAir°C,MaxAir°C,AveAir°C,MinAmb°C,MaxAmb°C,AveAmb°C,MinH2O,MaxH2O,AveH2O,MinO2,MaxO2,AveO2,MinBar,MaxBar,AveBar,MinCO2,MaxCO2,AveCO2,MinCO,MaxCO,AveCO,Oil-Impactor,Oil-Tube,SO2,NOx,Poly" &&
                        headerLeft != "Date,Time,NumAve,MinAir°C,MaxAir°C,AveAir°C,MinAmb°C,MaxAmb°C,AveAmb°C,MinDew,MaxDew,AveDew,MinO2,MaxO2,AveO2,MinBar,MaxBar,AveBar,MinCO2,MaxCO2,AveCO2,MinCO,MaxCO,AveCO,Oil-Impactor,Oil-Tube,SO2,NOx,Poly")
                    {
                        fileValid = false;
                    }
                    else
                    {
                        // Set milligram water file flag
                        milligramWaterFile = headerLeft == "Date,Time,NumAve,MinAir°C,MaxAir°C,AveAir°C,MinAmb°C,MaxAmb°C,AveAmb°C,MinH2O,MaxH2O,AveH2O,MinO2,MaxO2,AveO2,MinBar,MaxBar,AveBar,MinCO2,MaxCO2,AveCO2,MinCO,MaxCO,AveCO,Oil-Impactor,Oil-Tube,SO2,NOx,Poly";

                        // Position 204 holds the comma that follows "Poly", so the external sensor
                        // names begin at 205. A header that ends at "Poly" has none.
                        string headerRight = headerLine.Substring(Math.Min(205, headerLine.Length));
                        // External sensors come in groups of three columns (min, max, ave), so
                        // each name is taken from the first column of its group: entry 0 for Ext1
                        // and entry 3 for Ext2.
                        string[] names = headerRight.Split(',');

                        if (names.Length >= 3 && names[0] != "")
                        {
                            ext1Active = true;
                            // Drops the first four characters of the column heading to leave the
                            // sensor name; a heading shorter than four characters makes Substring
                            // throw, and the catch reports it and returns false.
                            headerRight = names[0].Substring(4, names[0].Length - 4);
                            ext1Name = headerRight;
                        }

                        // Tested independently of Ext1, so a file can report Ext2 active while
                        // Ext1 stays inactive because entry 0 is empty.
                        if (names.Length >= 6 && names[3] != "")
                        {
                            ext2Active = true;
                            headerRight = names[3].Substring(4, names[3].Length - 4);
                            ext2Name = headerRight;
                        }
                    }
                }
                
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
                return false;
            }
            finally
            {
                // Runs on every exit path, including the early return from the catch, so the file
                // is not left open.
                if (stream != null)
                    stream.Close();
            }

            return fileValid;
        }

        /// <summary>
        /// Loads the whole file in two passes: the first samples the interval and counts lines for
        /// the progress bar, the second parses every line into the stores. Returns false on a bad
        /// header, on cancel, or after showing any exception. The ext flags fix both which columns
        /// are parsed and which graph slots are filled, so they are expected to match what
        /// CheckFileHeaderForExternalSensors reported for the same file.
        /// </summary>
        public bool ReadFile(string FileName, bool ext1Active, 
                            bool ext2Active)
        {
            StreamReader reader;
            bool        fileValid    = true;
            string      headerLine;
            ushort      expectedInterval;
            int         numLines    = 0;
            // Read once here and passed to every line, so all rows of one load share the same Ext
            // scaling.
            int         ext1Multiplier = ((MainForm)mainParentForm).Ext1Multiplier;
            int         ext2Multiplier = ((MainForm)mainParentForm).Ext2Multiplier;

            // Reset so that the first regular row of this load skips the gap check.
            firstDateTime = DateTime.MinValue;
            lastDateTime = DateTime.MinValue;

            try
            {

                stream = File.Open(FileName, FileMode.Open, FileAccess.Read, FileShare.Read);
                reader = new StreamReader(stream, Encoding.Default);

                headerLine = reader.ReadLine();
                // A header under 204 characters throws here; the catch reports it and returns
                // false.
                headerLine = headerLine.Substring(0, 204);

                if (headerLine != "Date,Time,NumAve,MinAir°C,MaxAir°C,AveAir°C,MinAmb°C,MaxAmb°C,AveAmb°C,MinH2O,MaxH2O,AveH2O,MinO2,MaxO2,AveO2,MinBar,MaxBar,AveBar,MinCO2,MaxCO2,AveCO2,MinCO,MaxCO,AveCO,Oil-Impactor,Oil-Tube,SO2,NOx,Poly" &&
                   headerLine != "Date,Time,NumAve,MinAir°C,MaxAir°C,AveAir°C,MinAmb°C,MaxAmb°C,AveAmb°C,MinDew,MaxDew,AveDew,MinO2,MaxO2,AveO2,MinBar,MaxBar,AveBar,MinCO2,MaxCO2,AveCO2,MinCO,MaxCO,AveCO,Oil-Impactor,Oil-Tube,SO2,NOx,Poly")
                {
                    MessageBox.Show("File header appears to be incorrect", "File read error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    fileValid = false;
                }
                else
                {
                    // Set milligram water file flag
                    milligramWaterFile = headerLine == "Date,Time,NumAve,MinAir°C,MaxAir°C,AveAir°C,MinAmb°C,MaxAmb°C,AveAmb°C,MinH2O,MaxH2O,AveH2O,MinO2,MaxO2,AveO2,MinBar,MaxBar,AveBar,MinCO2,MaxCO2,AveCO2,MinCO,MaxCO,AveCO,Oil-Impactor,Oil-Tube,SO2,NOx,Poly";

                    // Passes the field by ref, so ExtractTimeInterval writes FirstDateTime
                    // directly. The reader is left partway through the file, which is why the file
                    // is reopened below.
                    expectedInterval = ExtractTimeInterval(reader, ref numLines, ref firstDateTime);
                    // The interval is in seconds and integer division gives whole minutes, so 300
                    // s becomes 5 and 90 s becomes 1.
                    dsGraph.MinsInterval = (uint)(expectedInterval / 60);

                    // Set the mins interval in the datastores to make sure that missing values are reconstructed at correct intervals
                    for (int i = 0; i < dsPoints.Length; i++)
                        dsPoints[i].MinsInterval = (uint)(expectedInterval / 60);

                    // Progress maximum from the first pass; the loop below steps once per line it
                    // reads.
                    lf.Max = numLines;

                    // Re-open the file to start reading from the beginning
                    reader.Close();
                    stream.Close();
                    stream = File.Open(FileName, FileMode.Open, FileAccess.Read, FileShare.Read);
                    reader = new StreamReader(stream, Encoding.Default);

                    // Skip header lines
                    headerLine = reader.ReadLine();
                    // The first read discards the header and the second fetches the first data
                    // line.
                    headerLine = reader.ReadLine();

                    lf.DoStep();

                    // A blank line ends the data; end of file is caught by the null check at the
                    // bottom of the loop.
                    while (headerLine != "")
                    {
                        // The returned time becomes the previous-row time for the next line;
                        // point-test lines return it unchanged, so gaps are measured between
                        // regular rows only.
                        lastDateTime = ExtractDataFromLine(headerLine, expectedInterval, lastDateTime, ext1Active, ext2Active, ext1Multiplier, ext2Multiplier);

                        headerLine = reader.ReadLine();
                        lf.DoStep();
                        // Lets the loading form repaint and register a cancel click between lines.
                        Application.DoEvents();

                        if (lf.CancelRequested)
                        {
                            // Rows already passed to the stores before the cancel are not removed
                            // here; only the return value reports the stop.
                            fileValid = false;
                            break;
                        }

                        if (headerLine == null)
                            break;
                    }


                }
            }
            catch (Exception ex)
            {
                // Exceptions from the line parser for time going backwards, a changing interval,
                // an unknown tube result or a value too large for a short all end here and stop
                // the load.
                MessageBox.Show(ex.ToString());
                return false;
            }
            finally
            {
                if (stream != null)
                    stream.Close();
            }

            return fileValid;
        }

        /// <summary>
        /// Finds the logging interval in seconds as the smallest gap between consecutive regular
        /// lines among the first ten found, and counts lines for the progress bar. For lines at
        /// 10:00, 10:05 and 10:15 the gaps are 300 and 600 seconds, so 300 is returned. Returns 0
        /// when no regular line is found; seconds in the time field are ignored, so only
        /// whole-minute intervals can be seen.
        /// </summary>
        private ushort ExtractTimeInterval(StreamReader reader, ref int numLines, ref DateTime firstDateTime)
        {
            string[]    strs;
            // Ten slots, matching the sampling limit of the loop below.
            DateTime[]  dates           = new DateTime[10];
            ushort[]    hours           = new ushort[10];
            ushort[]    minutes         = new ushort[10];
            TimeSpan[]  timeIntervals   = new TimeSpan[10];

            numLines = 0;
            DateTime    dateTime, newDateTime;
            int         count = 0;
            ushort      smallestInterval = 0;
           
            // Read first 10 (or fewer) lines and check the time
            string line = reader.ReadLine();

            // Read lines until the max hours and mins have been read, each line of data will be divided into strings using comma as seperator
            while (count < 10)
            {
                // The first data line is read before the loop; a file holding only the header
                // gives a null line and Split throws, which ReadFile catches.
                strs = line.Split(',');

                // Point-test lines are left out of the timing because they are not part of the
                // regular sequence.
                if (!CheckIfPointTest(ref strs))
                {
                    ExtractDateAndTime(ref strs, out dates[count], out hours[count], out minutes[count]);
                    count++;
                }

                line = reader.ReadLine();

                // line will be null if run out of data
                if (line == "" || line == null)
                    break;
            }

            // With no regular line, the interval and numLines both stay 0.
            if (count == 0)
                MessageBox.Show("No data found", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            else
            {
                // With three or fewer lines there are at most two gaps to compare; a single line
                // leaves timeIntervals[0] at zero, giving an interval of 0.
                if (count <= 3)
                    MessageBox.Show("Not enough data to determine reliable time interval", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                // Work out the smallest time interval
                dateTime = new DateTime(dates[0].Year, dates[0].Month, dates[0].Day, hours[0], minutes[0], 0);
                firstDateTime = dateTime;

                for (int i=0; i < count-1; i++)
                {
                    // Rebuilt from date, hour and minute, so a day change between lines is kept in
                    // the difference.
                    newDateTime = new DateTime(dates[i+1].Year, dates[i+1].Month, dates[i+1].Day, hours[i+1], minutes[i+1], 0);
                    timeIntervals[i] = newDateTime - dateTime;
                    dateTime = newDateTime;
                }

                // Cast to ushort, so only intervals below 65536 seconds, just over 18 hours, fit.
                smallestInterval = (ushort)timeIntervals[0].TotalSeconds;

                for (int i=1; i < count-1; i++)
                {
                    if (timeIntervals[i].TotalSeconds < smallestInterval)
                        smallestInterval = (ushort)timeIntervals[i].TotalSeconds;
                }

                // Working out the number of lines 
                numLines = count;

                // If we didn't use up all the data when determining the time interval, then read the rest of the file just to get a count of the lines
                if (count == 10)
                {
                    // numLines already holds the regular lines sampled above; this adds the line
                    // left over from sampling and every further line up to a blank line or end of
                    // file.
                    while (line != "" && line != null)
                    {
                        numLines++;
                        line = reader.ReadLine();
                    }
                }
            }

            return smallestInterval;
        }

        /// <summary>
        /// A line is a point test when any of fields 24 to 28 (Oil-Impactor, Oil-Tube, SO2, NOx,
        /// Poly) is non-empty. The line needs at least 29 fields or the indexing throws.
        /// </summary>
        private bool CheckIfPointTest(ref string[] strs)
        {
            bool pointTest = false;

            pointTest |= strs[24] != "";
            pointTest |= strs[25] != "";
            pointTest |= strs[26] != "";
            pointTest |= strs[27] != "";
            pointTest |= strs[28] != "";

            return pointTest;
        }

        /// <summary>
        /// The date must be dd-MM-yyyy; the time is split on colons and only hours and minutes are
        /// kept, so 14:07:30 gives 14 and 7.
        /// </summary>
        private void ExtractDateAndTime(ref string[] strs, out DateTime date, out ushort hours, out ushort mins)
        {
            date        = DateTime.ParseExact(strs[0], "dd-MM-yyyy", culture);

            string time = strs[1];
            string[] times = time.Split(':');

            hours       = ushort.Parse(times[0]);
            mins        = ushort.Parse(times[1]);
        }

        /// <summary>
        /// Parses one data line, routes it to the graph store or a point store, and returns the
        /// time of the last regular row. Regular rows are checked against the previous one: a gap
        /// that is a whole multiple of the interval is filled with zero rows, while any other gap
        /// or a backward step throws. The date, time, failure mask and scaled values are then added
        /// in parameter order, and StoreRow completes the row.
        /// </summary>
        private DateTime ExtractDataFromLine(string line, ushort expectedInterval, DateTime lastDateTime, 
                                                    bool ext1Active, bool ext2Active,
                                                    int ext1Multiplier, int ext2Multiplier)
        {
            DateTime    date;
            ushort      sampleMins;
            DateTime    newDateTime = lastDateTime;
            TimeSpan    diff;
            ParameterSet parSet;
            DataStore   ds;

            short       minAir, maxAir, aveAir, minAmb, maxAmb, aveAmb, minDew, maxDew, aveDew;
            short       minO2, maxO2, aveO2, minBar, maxBar, aveBar, minCO2, maxCO2, aveCO2;
            short       minCO, maxCO, aveCO, minExt1 = 0, maxExt1 = 0, aveExt1 = 0, minExt2 = 0, maxExt2 = 0, aveExt2 = 0;
            short       minH2O, maxH2O, aveH2O;

            uint        failureMask;

            short       tubeResult = 0;

            ushort      hours;
            ushort 		mins;

            int         numPadding;
            // Without Ext1, Ext2 is stored in Ext1's slots and its failure bits move down by 3.
            int         extOffset   = ext1Active ? 0 : 3;

            // Get the units (hours, mins, seconds)
            string[] strs = line.Split(',');
            // Seconds in the time field are dropped, so every row sits on a whole minute.
            ExtractDateAndTime(ref strs, out date, out hours, out mins);

            // Minutes since midnight, so 14:07 gives 847; this is the time value the stores keep.
            sampleMins = (ushort)(hours * 60 + mins);
            newDateTime = new DateTime(date.Year, date.Month, date.Day, hours, mins, 0);

            // Replace string with numeric data
            failureMask = 0;

            // Averages count, air, ambient and CO2 fields are whole numbers parsed with the
            // current culture rather than the en-GB provider; a decimal point in them throws.
            ushort    numAvg    = ushort.Parse(strs[2]);
            minAir    = short.Parse(strs[3]);
            maxAir    = short.Parse(strs[4]);
            aveAir    = short.Parse(strs[5]);
            minAmb    = short.Parse(strs[6]);
            maxAmb    = short.Parse(strs[7]);
            aveAmb    = short.Parse(strs[8]);
            // Decimal fields are stored as tenths in a short. For example, "12.3" becomes 123. The
            // field is parsed exactly and the cast truncates toward zero, so 12.37 gives 123 and
            // -0.05 gives 0. Values above 3276.7 do not fit and stop the load.
            minDew    = (short)(decimal.Parse(strs[9], culture) * 10.0m);
            maxDew    = (short)(decimal.Parse(strs[10], culture) * 10.0m);
            aveDew    = (short)(decimal.Parse(strs[11], culture) * 10.0m);
            minO2     = (short)(decimal.Parse(strs[12], culture) * 10.0m);
            maxO2     = (short)(decimal.Parse(strs[13], culture) * 10.0m);
            aveO2     = (short)(decimal.Parse(strs[14], culture) * 10.0m);
            minBar    = (short)(decimal.Parse(strs[15], culture) * 10.0m);
            maxBar    = (short)(decimal.Parse(strs[16], culture) * 10.0m);
            aveBar    = (short)(decimal.Parse(strs[17], culture) * 10.0m);
            minCO2    = short.Parse(strs[18]);
            maxCO2    = short.Parse(strs[19]);
            aveCO2    = short.Parse(strs[20]);
            minCO     = (short)(decimal.Parse(strs[21], culture) * 10.0m);
            maxCO     = (short)(decimal.Parse(strs[22], culture) * 10.0m);
            aveCO     = (short)(decimal.Parse(strs[23], culture) * 10.0m);

            if (ext1Active)
            {
                // Ext values are scaled by the form's multiplier instead of ten, so 2.35 with
                // multiplier 100 gives 235; CheckFailureFlag scales the Ext limits by the
                // multiplier in the same way.
                minExt1 = (short)(decimal.Parse(strs[29], culture) * ext1Multiplier);
                maxExt1 = (short)(decimal.Parse(strs[30], culture) * ext1Multiplier);
                aveExt1 = (short)(decimal.Parse(strs[31], culture) * ext1Multiplier);
            }

            if (ext2Active)
            {
                // Ext2 always reads fields 32 to 34, so a file with Ext2 but no Ext1 still has to
                // carry the three Ext1 fields before them.
                minExt2 = (short)(decimal.Parse(strs[32], culture) * ext2Multiplier);
                maxExt2 = (short)(decimal.Parse(strs[33], culture) * ext2Multiplier);
                aveExt2 = (short)(decimal.Parse(strs[34], culture) * ext2Multiplier);
            }

            // Replace water test with milligram bit if required
            if (milligramWaterFile)
            {
                // In milligram files fields 9 to 11 hold water content, parsed and scaled the same
                // way as dew point.
                minH2O = (short)(decimal.Parse(strs[9], culture) * 10.0m);
                maxH2O = (short)(decimal.Parse(strs[10], culture) * 10.0m);
                aveH2O = (short)(decimal.Parse(strs[11], culture) * 10.0m);

                // Change these values to zero since milligram values are in the MinH2O and MaxH2O maps
                minDew = maxDew = aveDew = 0;
            }
            else
            {
                // Change these values to zero since milligram isn't turned on
                minH2O = maxH2O = aveH2O = 0;
            }

            // Check to see if data exists, it might not - it might be a point test on the tube
            if (!CheckIfPointTest(ref strs))
            {
                // If this (old) line isn't empty
                if (lastDateTime != DateTime.MinValue)
                {
                    // Gap from the previous regular row; both times have zero seconds.
                    diff = newDateTime - lastDateTime;

                    if (diff.TotalSeconds < 0)
                    {
                        // Handle the possibility that this is the end of the day and it's rolled over to the next day - in which case the hour will be 00
                        if (lastDateTime.Day == newDateTime.Day && lastDateTime.Hour == 23 && newDateTime.Hour == 0)
                        {
                            // With the previous row at 23:55 and this line dated the same day at
                            // 00:00, adding a day gives a gap of 300 seconds instead of minus 23 h
                            // 55 min.
                            newDateTime = newDateTime.AddDays(1);
                            diff = newDateTime - lastDateTime;
                        }
                        else
                        {
                            // Any other backward step throws, which ends the load in ReadFile.
                            throw new Exception("Inconsistent dates found in file - time appears to go backwards");
                        }
                    }

                    // Check to see if the timespan is different than the expected interval - if so, then we need to insert values of 0
                    if (diff.TotalSeconds != expectedInterval)
                    {
                        // If the next date is not a multiple, then something wrong happened with the sampling period
                        if (diff.TotalSeconds % expectedInterval != 0)
                            throw new Exception("Inconsistent time span found in file - sampling period appears to change");
                        else
                        {
                            // With interval 300, previous 10:00 and this line at 10:20, diff 1200
                            // gives 4, and the loop pads 10:05, 10:10 and 10:15 before this row is
                            // stored.
                            numPadding = (int)(diff.TotalSeconds / expectedInterval);
                            for (int i = 1; i < numPadding; i++)
                                AddPaddingValues(lastDateTime.AddSeconds(i * expectedInterval));
                        }
                    }
                }

                // CHECK SENSOR LIMITS 
                failureMask = 0;
                // Each check returns 0 or one bit, and within a line no two checks share a bit, so
                // adding them acts as a bitwise OR.
                failureMask += CheckFailureFlag(minCO, ParameterCodes.Code_MinCO, 0, 0);
                failureMask += CheckFailureFlag(maxCO, ParameterCodes.Code_MaxCO, 0, 0);
                failureMask += CheckFailureFlag(aveCO, ParameterCodes.Code_AveCO, 0, 0);

                failureMask += CheckFailureFlag(minCO2, ParameterCodes.Code_MinCO2, 0, 0);
                failureMask += CheckFailureFlag(maxCO2, ParameterCodes.Code_MaxCO2, 0, 0);
                failureMask += CheckFailureFlag(aveCO2, ParameterCodes.Code_AveCO2, 0, 0);

                failureMask += CheckFailureFlag(minO2, ParameterCodes.Code_MinO2, 0, 0);
                failureMask += CheckFailureFlag(maxO2, ParameterCodes.Code_MaxO2, 0, 0);
                failureMask += CheckFailureFlag(aveO2, ParameterCodes.Code_AveO2, 0, 0);

                if (milligramWaterFile)
                {
                    failureMask += CheckFailureFlag(minH2O, ParameterCodes.Code_MinH2O, 0, 0);
                    failureMask += CheckFailureFlag(maxH2O, ParameterCodes.Code_MaxH2O, 0, 0);
                    failureMask += CheckFailureFlag(aveH2O, ParameterCodes.Code_AveH2O, 0, 0);
                }
                else
                {
                    // Dew point's lower test uses ambient as the reference, so the matching
                    // ambient reading is passed; the H2O checks above pass 0.
                    failureMask += CheckFailureFlag(minDew, ParameterCodes.Code_MinDew, minAmb, 0);
                    failureMask += CheckFailureFlag(maxDew, ParameterCodes.Code_MaxDew, maxAmb, 0);
                    failureMask += CheckFailureFlag(aveDew, ParameterCodes.Code_AveDew, aveAmb, 0);
                }

                if (ext1Active)
                {
                    // Ext1 readings are only checked when the form shows at least one of its Ext1
                    // limits.
                    if (((MainForm)mainParentForm).Ext1ShowUpperLimit || ((MainForm)mainParentForm).Ext1ShowLowerLimit)
                    {
                        failureMask += CheckFailureFlag(minExt1, ParameterCodes.Code_MinExt1, 0, 0);
                        failureMask += CheckFailureFlag(maxExt1, ParameterCodes.Code_MaxExt1, 0, 0);
                        failureMask += CheckFailureFlag(aveExt1, ParameterCodes.Code_AveExt1, 0, 0);
                    }
                }

                if (ext2Active)
                {
                    if (((MainForm)mainParentForm).Ext2ShowUpperLimit || ((MainForm)mainParentForm).Ext2ShowLowerLimit)
                    {
                        // extOffset moves Ext2's bits from 24-26 down to 21-23 when Ext1 is
                        // absent, matching the graph slots Ext2 is stored in below.
                        failureMask += CheckFailureFlag(minExt2, ParameterCodes.Code_MinExt2, 0, extOffset);
                        failureMask += CheckFailureFlag(maxExt2, ParameterCodes.Code_MaxExt2, 0, extOffset);
                        failureMask += CheckFailureFlag(aveExt2, ParameterCodes.Code_AveExt2, 0, extOffset);
                    }
                }

                // STORE THE DATA INTO DATASTORE
                dsGraph.AddDate(date);
                dsGraph.AddTime(sampleMins);
                dsGraph.AddFailures(failureMask);

                dsGraph.AddValue(paramSetGraph[0], minAir);
                dsGraph.AddValue(paramSetGraph[1], maxAir);
                dsGraph.AddValue(paramSetGraph[2], aveAir);
                dsGraph.AddValue(paramSetGraph[3], minAmb);
                dsGraph.AddValue(paramSetGraph[4], maxAmb);
                dsGraph.AddValue(paramSetGraph[5], aveAmb);

                // Columns 6 to 8 carry water content or dew point, never both; the other set was
                // zeroed above.
                if (milligramWaterFile)
                {
                    dsGraph.AddValue(paramSetGraph[6], minH2O);
                    dsGraph.AddValue(paramSetGraph[7], maxH2O);
                    dsGraph.AddValue(paramSetGraph[8], aveH2O);
                }
                else
                {
                    dsGraph.AddValue(paramSetGraph[6], minDew);
                    dsGraph.AddValue(paramSetGraph[7], maxDew);
                    dsGraph.AddValue(paramSetGraph[8], aveDew);
                }

                dsGraph.AddValue(paramSetGraph[9], minO2);
                dsGraph.AddValue(paramSetGraph[10], maxO2);
                dsGraph.AddValue(paramSetGraph[11], aveO2);
                dsGraph.AddValue(paramSetGraph[12], minBar);
                dsGraph.AddValue(paramSetGraph[13], maxBar);
                dsGraph.AddValue(paramSetGraph[14], aveBar);
                dsGraph.AddValue(paramSetGraph[15], minCO2);
                dsGraph.AddValue(paramSetGraph[16], maxCO2);
                dsGraph.AddValue(paramSetGraph[17], aveCO2);
                dsGraph.AddValue(paramSetGraph[18], minCO);
                dsGraph.AddValue(paramSetGraph[19], maxCO);
                dsGraph.AddValue(paramSetGraph[20], aveCO);
                
                // Ext slots are handed out in sequence from 21, so Ext2 takes 24-26 after Ext1 or
                // 21-23 alone; CheckFailures reads them back with the same rule.
                int ii = 20; 
                if (ext1Active)
       	        {
		            dsGraph.AddValue(paramSetGraph[++ii], minExt1);
        		    dsGraph.AddValue(paramSetGraph[++ii], maxExt1);
		            dsGraph.AddValue(paramSetGraph[++ii], aveExt1);
                }

                if (ext2Active)
                {
                    dsGraph.AddValue(paramSetGraph[++ii], minExt2);
                    dsGraph.AddValue(paramSetGraph[++ii], maxExt2);
                    dsGraph.AddValue(paramSetGraph[++ii], aveExt2);
                }

                dsGraph.StoreRow();
                
                // Only regular rows advance the previous time; after a day rollover this holds the
                // adjusted date.
                lastDateTime = newDateTime;
            }
            else
            {
                // It's a point test
                Console.WriteLine("point test data found");

                // Determine oil level and tube result
                tubeResult = 0;

                // Defaults before the column checks; CheckIfPointTest has already confirmed that
                // at least one of them matches.
                parSet = paramSetPoints[0];
                ds = dsPoints[0];

                // If several result fields are filled, the last non-empty one decides both the
                // store and the result.
                if (strs[24] != "")
                {
                    parSet = paramSetPoints[0];
                    ds = dsPoints[0];

                    string pointStr = strs[24];

                    // Oil bands map to codes 0 to 4 through GetOilValFromString.
                    tubeResult = GetOilValFromString(pointStr);
                }

                if (strs[25] != "")
                {
                    parSet = paramSetPoints[1];
                    ds = dsPoints[1];

                    string pointStr = strs[25];

                    tubeResult = GetOilValFromString(pointStr);
                }

                if (strs[26] != "")
                {
                    parSet = paramSetPoints[2];
                    ds = dsPoints[2];

                    string pointStr = strs[26];
                    // SO2 and NOx results are stored in tenths, so 3.4 gives 34.
                    tubeResult = (short)(decimal.Parse(pointStr, culture) * 10);
                }

                if (strs[27] != "")
                {
                    parSet = paramSetPoints[3];
                    ds = dsPoints[3];

                    string pointStr = strs[27];
                    tubeResult = (short)(decimal.Parse(pointStr, culture) * 10);
                }

                if (strs[28] != "")
                {
                    parSet = paramSetPoints[4];
                    ds = dsPoints[4];

                    string pointStr = strs[28];
                    // Poly results are 1 for Pass and 0 for Fail; any other text shows a message
                    // and throws.
                    if (pointStr == "Pass")
                        tubeResult = 1;
                    else
                    {
                        if (pointStr == "Fail")
                            tubeResult = 0;
                        else
                            ShowUnrecognisedStringWarning(pointStr);
                    }
                }

                // Point rows get the same gas and water checks as regular rows but no Ext checks,
                // and their Ext values are not stored.
                failureMask = 0;
                failureMask += CheckFailureFlag(minCO, ParameterCodes.Code_MinCO, 0, 0);
                failureMask += CheckFailureFlag(maxCO, ParameterCodes.Code_MaxCO, 0, 0);
                failureMask += CheckFailureFlag(aveCO, ParameterCodes.Code_AveCO, 0, 0);

                failureMask += CheckFailureFlag(minCO2, ParameterCodes.Code_MinCO2, 0, 0);
                failureMask += CheckFailureFlag(maxCO2, ParameterCodes.Code_MaxCO2, 0, 0);
                failureMask += CheckFailureFlag(aveCO2, ParameterCodes.Code_AveCO2, 0, 0);

                failureMask += CheckFailureFlag(minO2, ParameterCodes.Code_MinO2, 0, 0);
                failureMask += CheckFailureFlag(maxO2, ParameterCodes.Code_MaxO2, 0, 0);
                failureMask += CheckFailureFlag(aveO2, ParameterCodes.Code_AveO2, 0, 0);

                if (milligramWaterFile)
                {
                    failureMask += CheckFailureFlag(minH2O, ParameterCodes.Code_MinH2O, 0, 0);
                    failureMask += CheckFailureFlag(maxH2O, ParameterCodes.Code_MaxH2O, 0, 0);
                    failureMask += CheckFailureFlag(aveH2O, ParameterCodes.Code_AveH2O, 0, 0);
                }
                else
                {
                    failureMask += CheckFailureFlag(minDew, ParameterCodes.Code_MinDew, minAmb, 0);
                    failureMask += CheckFailureFlag(maxDew, ParameterCodes.Code_MaxDew, maxAmb, 0);
                    failureMask += CheckFailureFlag(aveDew, ParameterCodes.Code_AveDew, aveAmb, 0);
                }

                // STORE THE DATA INTO DATASTORE
                ds.AddDate(date);
                ds.AddTime(sampleMins);
                ds.AddFailures(failureMask);

                ds.AddValue(parSet[0], minAir);
                ds.AddValue(parSet[1], maxAir);
                ds.AddValue(parSet[2], aveAir);
                ds.AddValue(parSet[3], minAmb);
                ds.AddValue(parSet[4], maxAmb);
                ds.AddValue(parSet[5], aveAmb);

                if (milligramWaterFile)
                {
                    ds.AddValue(parSet[6], minH2O);
                    ds.AddValue(parSet[7], maxH2O);
                    ds.AddValue(parSet[8], aveH2O);
                }
                else
                {
                    ds.AddValue(parSet[6], minDew);
                    ds.AddValue(parSet[7], maxDew);
                    ds.AddValue(parSet[8], aveDew);
                }

                ds.AddValue(parSet[9], minO2);
                ds.AddValue(parSet[10], maxO2);
                ds.AddValue(parSet[11], aveO2);
                ds.AddValue(parSet[12], minBar);
                ds.AddValue(parSet[13], maxBar);
                ds.AddValue(parSet[14], aveBar);
                ds.AddValue(parSet[15], minCO2);
                ds.AddValue(parSet[16], maxCO2);
                ds.AddValue(parSet[17], aveCO2);
                ds.AddValue(parSet[18], minCO);
                ds.AddValue(parSet[19], maxCO);
                ds.AddValue(parSet[20], aveCO);
                // Slot 21 of each point parameter set holds the test result.
                ds.AddValue(parSet[21], tubeResult);

                ds.StoreRow();
            }

            // For a point test this is the value passed in, so the previous regular time carries
            // over to the next line.
            return lastDateTime;
       }


       /// <summary>
       /// Rebuilds the failure mask of every graph row from the stored scaled values, so the masks
       /// follow the limits currently on the form. It reads the same columns and bits that
       /// ExtractDataFromLine writes, so a change to the column layout has to be made in both
       /// places. Padding rows are checked like any other row.
       /// </summary>
       public void CheckFailures(bool ext1Active, bool ext2Active)
       {
            ParameterSet parameterSet = paramSetGraph;
            uint     x;
            int[]    decimalMultipliers;
            short minCOFail, maxCOFail, aveCOFail;
            short minCO2Fail, maxCO2Fail, aveCO2Fail;
            short maxO2Fail, minO2Fail, aveO2Fail;
            short minDewFail, minAmbFail, maxDewFail, maxAmbFail, aveDewFail, aveAmbFail;
            short minExt1Fail, maxExt1Fail, aveExt1Fail;
            short minExt2Fail, maxExt2Fail, aveExt2Fail;
            short minH2OFail;

            uint        failureMask;
            // Without Ext1, Ext2 is stored in columns 21..23. It must match the extOffset rule
            // used in ExtractDataFromLine.
            int ext2Offset = ext1Active ? 0 : 3;

            // Convert decimal places into multipliers for numeric display

            decimalMultipliers = new int[parameterSet.NumberOfParameters];
            int[] decimalMults = { 1, 10, 100, 1000 };
            for (int i = 0; i < parameterSet.NumberOfParameters; i++)
            {
                decimalMultipliers[i] = decimalMults[parameterSet[i].DecimalPlaces];
            }

            // Values are read back from DataSetScaledInt by graph column: 3-5 ambient, 6-8 water
            // or dew point, 9-11 O2, 15-17 CO2, 18-20 CO, and 21 onward Ext.
            for (x = 0; x < dsGraph.ReadingsPerParam; x++)
            {
                // Map failures onto any values outside the required limits
                failureMask = 0;

                minCOFail   = (short) dsGraph.DataSetScaledInt[18][x];
                failureMask += CheckFailureFlag(minCOFail, ParameterCodes.Code_MinCO, 0, 0);

                maxCOFail   = (short) dsGraph.DataSetScaledInt[19][x];
                failureMask += CheckFailureFlag(maxCOFail, ParameterCodes.Code_MaxCO, 0, 0);

                aveCOFail   = (short) dsGraph.DataSetScaledInt[20][x];
                failureMask += CheckFailureFlag(aveCOFail, ParameterCodes.Code_AveCO, 0, 0);

                minCO2Fail  = (short) dsGraph.DataSetScaledInt[15][x];
                failureMask += CheckFailureFlag(minCO2Fail, ParameterCodes.Code_MinCO2, 0, 0);

                maxCO2Fail  = (short) dsGraph.DataSetScaledInt[16][x];
                failureMask += CheckFailureFlag(maxCO2Fail, ParameterCodes.Code_MaxCO2, 0, 0);

                aveCO2Fail  = (short) dsGraph.DataSetScaledInt[17][x];
                failureMask += CheckFailureFlag(aveCO2Fail, ParameterCodes.Code_AveCO2, 0, 0);

                minO2Fail   = (short) dsGraph.DataSetScaledInt[9][x];
                failureMask += CheckFailureFlag(minO2Fail, ParameterCodes.Code_MinO2, 0, 0);

                maxO2Fail   = (short) dsGraph.DataSetScaledInt[10][x];
                failureMask += CheckFailureFlag(maxO2Fail, ParameterCodes.Code_MaxO2, 0, 0);

                aveO2Fail   = (short) dsGraph.DataSetScaledInt[11][x];
                failureMask += CheckFailureFlag(aveO2Fail, ParameterCodes.Code_AveO2, 0, 0);


                // In milligram files columns 6 to 8 are water content, tested against the H2O
                // limits with 0 as the comparison.
                if (milligramWaterFile)
                {
                    minH2OFail  = (short) dsGraph.DataSetScaledInt[6][x];
                    minAmbFail  = (short) dsGraph.DataSetScaledInt[3][x];
                    failureMask += CheckFailureFlag(minH2OFail, ParameterCodes.Code_MinH2O, 0, 0);

                    maxDewFail  = (short) dsGraph.DataSetScaledInt[7][x];
                    maxAmbFail  = (short) dsGraph.DataSetScaledInt[4][x];
                    failureMask += CheckFailureFlag(maxDewFail, ParameterCodes.Code_MaxH2O, 0, 0);

                    aveDewFail  = (short) dsGraph.DataSetScaledInt[8][x];
                    aveAmbFail  = (short) dsGraph.DataSetScaledInt[5][x];
                    failureMask += CheckFailureFlag(aveDewFail, ParameterCodes.Code_AveH2O, 0, 0);
                }
                else
                {
                    minDewFail  = (short) dsGraph.DataSetScaledInt[6][x];
                    minAmbFail  = (short) dsGraph.DataSetScaledInt[3][x];
                    failureMask += CheckFailureFlag(minDewFail, ParameterCodes.Code_MinDew, minAmbFail, 0);

                    maxDewFail  = (short) dsGraph.DataSetScaledInt[7][x];
                    maxAmbFail  = (short) dsGraph.DataSetScaledInt[4][x];
                    failureMask += CheckFailureFlag(maxDewFail, ParameterCodes.Code_MaxDew, maxAmbFail, 0);

                    aveDewFail  = (short) dsGraph.DataSetScaledInt[8][x];
                    aveAmbFail  = (short) dsGraph.DataSetScaledInt[5][x];
                    failureMask += CheckFailureFlag(aveDewFail, ParameterCodes.Code_AveDew, aveAmbFail, 0);
                }

                if (ext1Active)
                {
                    if (((MainForm)mainParentForm).Ext1ShowUpperLimit || ((MainForm)mainParentForm).Ext1ShowLowerLimit)
                    {
                        minExt1Fail = (short)dsGraph.DataSetScaledInt[21][x];
                        failureMask += CheckFailureFlag(minExt1Fail, ParameterCodes.Code_MinExt1, 0, 0);

                        maxExt1Fail = (short)dsGraph.DataSetScaledInt[22][x];
                        failureMask += CheckFailureFlag(maxExt1Fail, ParameterCodes.Code_MaxExt1, 0, 0);

                        aveExt1Fail = (short)dsGraph.DataSetScaledInt[23][x];
                        failureMask += CheckFailureFlag(aveExt1Fail, ParameterCodes.Code_AveExt1, 0, 0);
                    }
                }

                if (ext2Active)
                {
                    if (((MainForm)mainParentForm).Ext2ShowUpperLimit || ((MainForm)mainParentForm).Ext2ShowLowerLimit)
                    {
                        // 24 minus the offset gives column 24 when Ext1 is present and 21 when it
                        // is not.
                        minExt2Fail = (short)dsGraph.DataSetScaledInt[24 - (ext2Offset)][x];
                        failureMask += CheckFailureFlag(minExt2Fail, ParameterCodes.Code_MinExt2, 0, ext2Offset);

                        maxExt2Fail = (short)dsGraph.DataSetScaledInt[25 - (ext2Offset)][x];
                        failureMask += CheckFailureFlag(maxExt2Fail, ParameterCodes.Code_MaxExt2, 0, ext2Offset);

                        aveExt2Fail = (short)dsGraph.DataSetScaledInt[26 - ext2Offset][x];
                        failureMask += CheckFailureFlag(aveExt2Fail, ParameterCodes.Code_AveExt2, 0, ext2Offset);
                    }
                }

                // The mask is built from zero for each row, so it reflects only the limits in
                // force now.
                dsGraph.SetFailures(x, failureMask);
            }

        }

        /// <summary>
        /// Returns the single failure bit for one reading when it breaks the form's limits, or 0
        /// when it passes or when its code has no case here (averages count, air, ambient,
        /// barometer). The bit index is code minus 3, which is the reading's graph column;
        /// Code_AveCO (23) sets bit 20. Limits are read from the form on each call.
        /// </summary>
        private uint CheckFailureFlag(short val, ParameterCodes parameterCodes, short comparison, int extOffset)
        {
            uint failFlags = 0;
            int mult;

            switch (parameterCodes)
            {
                // CO, O2, dew point and H2O readings are stored in tenths and their limits are in
                // whole units, so the limits are scaled by ten here.
                case ParameterCodes.Code_MinCO : if (val > ((MainForm)mainParentForm).MaxCO*10)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;
                case ParameterCodes.Code_MaxCO : if (val > ((MainForm)mainParentForm).MaxCO*10)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;
                case ParameterCodes.Code_AveCO : if (val > ((MainForm)mainParentForm).MaxCO*10)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;

                // CO2 is stored in whole units, so its limit is used unscaled, and like CO it has
                // only an upper limit.
                case ParameterCodes.Code_MinCO2 : if (val > ((MainForm)mainParentForm).MaxCO2)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;
                case ParameterCodes.Code_MaxCO2 : if (val > ((MainForm)mainParentForm).MaxCO2)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;
                case ParameterCodes.Code_AveCO2 : if (val > ((MainForm)mainParentForm).MaxCO2)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;

                // O2 has both limits, scaled to tenths: with MinO2 19 and MaxO2 23, a stored 185
                // (18.5) fails and 205 (20.5) passes.
                case ParameterCodes.Code_MinO2 : if (val > ((MainForm)mainParentForm).MaxO2*10 || val < ((MainForm)mainParentForm).MinO2*10)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;
                case ParameterCodes.Code_MaxO2 : if (val > ((MainForm)mainParentForm).MaxO2*10 || val < ((MainForm)mainParentForm).MinO2*10)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;
                case ParameterCodes.Code_AveO2 : if (val > ((MainForm)mainParentForm).MaxO2*10 || val < ((MainForm)mainParentForm).MinO2*10)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;

                // The lower test is on the water content itself; callers pass 0 as comparison.
                // H2O is stored as parameters 6 to 8, so its failure bits sit 21 below its codes.
                case ParameterCodes.Code_MinH2O : if (val > ((MainForm)mainParentForm).MaxH2O*10 || val < ((MainForm)mainParentForm).MinH2O*10)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-21-1)); break;
                case ParameterCodes.Code_MaxH2O : if (val > ((MainForm)mainParentForm).MaxH2O*10 || val < ((MainForm)mainParentForm).MinH2O*10)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-21-1)); break;
                case ParameterCodes.Code_AveH2O : if (val > ((MainForm)mainParentForm).MaxH2O*10 || val < ((MainForm)mainParentForm).MinH2O*10)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-21-1)); break;

                // The lower limit applies to how far the dew point sits below ambient. Ambient is
                // in whole degrees, so it is scaled by ten too: with ambient 20 and dew 150 (15.0
                // after scaling), the margin is 50 (5.0), which is compared with MinDew*10.
                case ParameterCodes.Code_MinDew : if (val > ((MainForm)mainParentForm).MaxDew*10 || (comparison*10 - val) < ((MainForm)mainParentForm).MinDew*10)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;
                case ParameterCodes.Code_MaxDew : if (val > ((MainForm)mainParentForm).MaxDew*10 || (comparison*10 - val) < ((MainForm)mainParentForm).MinDew*10)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;
                case ParameterCodes.Code_AveDew : if (val > ((MainForm)mainParentForm).MaxDew*10 || (comparison*10 - val) < ((MainForm)mainParentForm).MinDew*10)
			    failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;

                // With multiplier 100 and an upper limit of 5, a stored 520 (5.20) fails and 480
                // passes.
                case ParameterCodes.Code_MinExt1 : mult = ((MainForm)mainParentForm).Ext1Multiplier;
			        if (val > ((MainForm)mainParentForm).Ext1UpperLimit*mult || val < ((MainForm)mainParentForm).Ext1LowerLimit*mult)
                        failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;
                case ParameterCodes.Code_MaxExt1 : mult = ((MainForm)mainParentForm).Ext1Multiplier;
			        if (val > ((MainForm)mainParentForm).Ext1UpperLimit*mult || val < ((MainForm)mainParentForm).Ext1LowerLimit*mult)
                        failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;
                case ParameterCodes.Code_AveExt1 : mult = ((MainForm)mainParentForm).Ext1Multiplier;
			        if (val > ((MainForm)mainParentForm).Ext1UpperLimit*mult || val < ((MainForm)mainParentForm).Ext1LowerLimit*mult)
                        failFlags = (uint)(1 << (((int)parameterCodes-2)-1)); break;

                // extOffset is 3 when Ext1 is absent, moving MinExt2 (27) from bit 24 to bit 21.
                case ParameterCodes.Code_MinExt2 : mult = ((MainForm)mainParentForm).Ext2Multiplier;
			        if (val > ((MainForm)mainParentForm).Ext2UpperLimit*mult || val < ((MainForm)mainParentForm).Ext2LowerLimit*mult)
                        failFlags = (uint)(1 << (((int)parameterCodes-2)-extOffset-1)); break;
                case ParameterCodes.Code_MaxExt2 : mult = ((MainForm)mainParentForm).Ext2Multiplier;
			        if (val > ((MainForm)mainParentForm).Ext2UpperLimit*mult || val < ((MainForm)mainParentForm).Ext2LowerLimit*mult)
                        failFlags = (uint)(1 << (((int)parameterCodes-2)-extOffset-1)); break;
                case ParameterCodes.Code_AveExt2 : mult = ((MainForm)mainParentForm).Ext2Multiplier;
			        if (val > ((MainForm)mainParentForm).Ext2UpperLimit*mult || val < ((MainForm)mainParentForm).Ext2LowerLimit*mult)
                        failFlags = (uint)(1 << (((int)parameterCodes-2)-extOffset-1)); break;
            }

            return failFlags;
        }

        /// <summary>
        /// Maps the oil band text to a code: "&lt; 0.1" and "&lt; 0.5" give 0, "0.1 - 0.5" gives 1,
        /// "0.5 - 1.0" gives 2, "&gt; 1.0" gives 3 and "&gt; 0.5" gives 4. Matching is exact,
        /// spaces included; any other text shows a message and throws.
        /// </summary>
        private short GetOilValFromString(string pointStr)
        {
            short tubeResult = 0;

            if (pointStr == "< 0.1" || pointStr == "< 0.5")
                tubeResult = 0;
            else if	(pointStr == "0.1 - 0.5")
                tubeResult = 1;
            else if (pointStr == "0.5 - 1.0")
                tubeResult = 2;
            else if (pointStr == "> 1.0")
                tubeResult = 3;
            else if (pointStr == "> 0.5")
                tubeResult = 4;
            else
                ShowUnrecognisedStringWarning(pointStr);

            return tubeResult;
        }

        /// <summary>
        /// Shows the unknown text and then throws, so the caller never receives a value and
        /// ReadFile's catch ends the load with a second message.
        /// </summary>
        private void ShowUnrecognisedStringWarning(string pointStr)
        {
            {
                MessageBox.Show("Unrecognised tube result (" + pointStr + ")", "Error reading file", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                throw new Exception("Error reading file - cannot continue");
            }
        }

        /// <summary>
        /// Adds one all-zero row at the given time to fill a gap, covering the fixed parameters 0
        /// to 20.
        /// </summary>
        private void AddPaddingValues(DateTime dateTime)
        {
            DateTime    date = new DateTime(dateTime.Year, dateTime.Month, dateTime.Day);
            int         hour = dateTime.Hour;
            int         min = dateTime.Minute;
            // Minutes since midnight, so 10:05 gives 605, the same time format regular rows use.
            ushort      sampleMins = (ushort)(60 * hour + min);

            dsGraph.AddDate(date);
            dsGraph.AddTime(sampleMins);

            dsGraph.AddValue(paramSetGraph[0], 0);
            dsGraph.AddValue(paramSetGraph[1], 0);
            dsGraph.AddValue(paramSetGraph[2], 0);
            dsGraph.AddValue(paramSetGraph[3], 0);
            dsGraph.AddValue(paramSetGraph[4], 0);
            dsGraph.AddValue(paramSetGraph[5], 0);
            dsGraph.AddValue(paramSetGraph[6], 0);
            dsGraph.AddValue(paramSetGraph[7], 0);
            dsGraph.AddValue(paramSetGraph[8], 0);
            dsGraph.AddValue(paramSetGraph[9], 0);
            dsGraph.AddValue(paramSetGraph[10], 0);
            dsGraph.AddValue(paramSetGraph[11], 0);
            dsGraph.AddValue(paramSetGraph[12], 0);
            dsGraph.AddValue(paramSetGraph[13], 0);
            dsGraph.AddValue(paramSetGraph[14], 0);
            dsGraph.AddValue(paramSetGraph[15], 0);
            dsGraph.AddValue(paramSetGraph[16], 0);
            dsGraph.AddValue(paramSetGraph[17], 0);
            dsGraph.AddValue(paramSetGraph[18], 0);
            dsGraph.AddValue(paramSetGraph[19], 0);
            dsGraph.AddValue(paramSetGraph[20], 0);

            dsGraph.StoreRow();
        }

        /// <summary>
        /// Reflects the last file whose header was checked by either reading method.
        /// </summary>
        public bool MilligramWaterFile
        {
            get { return milligramWaterFile; }
        }

        #region Properties
        /// <summary>
        /// Must be set before ReadFile, which uses it for progress and cancel.
        /// </summary>
        public LoadingForm Loading
        {
            set { lf = value; }
        }

        /// <summary>
        /// Must be set before ReadFile; it receives regular and padding rows, and CheckFailures
        /// rewrites its masks.
        /// </summary>
        public DataStore DataStoreGraph
        {
            get { return dsGraph; }
            set { dsGraph = value; }
        }

        public ParameterSet ParameterSetGraph
        {
            get { return paramSetGraph; }
            set { paramSetGraph = value; }
        }

        /// <summary>
        /// Needs at least five stores, one per point-test column.
        /// </summary>
        public DataStore[] DataStorePoints
        {
            get { return dsPoints; }
            set { dsPoints = value; }
        }

        /// <summary>
        /// Needs five sets, each with at least 22 parameters, since slot 21 holds the test result.
        /// </summary>
        public ParameterSet[] ParameterSetPoints
        {
            get { return paramSetPoints; }
            set { paramSetPoints = value; }
        }

        public Graph Graph
        {
            set { graph = value; }
        }

        /// <summary>
        /// DateTime.MinValue until a file with at least one regular line has been read.
        /// </summary>
        public DateTime FirstDateTime
        {
            get { return firstDateTime; }
        }

        /// <summary>
        /// Time of the last regular row, adjusted for day rollover, or DateTime.MinValue if none
        /// was stored.
        /// </summary>
        public DateTime LastDateTime
        {
            get { return lastDateTime; }
        }
        #endregion
    }
}
