/*
 * Keeps time-stamped rows of readings for a set of parameters, holding each value as a scaled
 * integer in one array per parameter, alongside a date, a minute-of-day time and a failure bitmask
 * per row. A row is filled by calling AddDate, AddTime, AddFailures and AddValue against the
 * pending row index, and StoreRow then commits it and enlarges every array by 1000 when full.
 * Readers turn scaled values back into floats with powers of ten. Dates and times past the stored
 * rows are extrapolated using MinsInterval, and failure queries count only bits of parameters
 * flagged Spreadsheet.
 */
using System;

namespace Calbevio.F5E_Analysis
{
  public class DataStore
  {
    // To allow data to be stored in a scaled integer format which reduces the memory overhead too much.
    int[] powers = new int[] { 1, 10, 100, 1000 }; 

    ParameterSet ps;
    int[][] dataSetScaledInt;
    DateTime[] dataSetRowDate;
    /// <summary>
    /// Minutes after midnight, split as time/60 hours and time%60 minutes, so 605 is 10:05.
    /// </summary>
    ushort[] dataSetRowTime;
    /// <summary>
    /// Bit n of each entry belongs to the parameter whose ParamIdent is n.
    /// </summary>
    uint[] dataSetRowFailures;
    /// <summary>
    /// Number of committed rows, which is also the index that the Add methods write the pending row
    /// into.
    /// </summary>
    uint rows;

    /// <summary>
    /// Step used to extrapolate rows past the stored data; it stays 0 until set through
    /// MinsInterval.
    /// </summary>
    uint minsInterval;
    DateTime firstDate;
    uint firstTime;

    // --------------------------------------------------------------
    public DataStore(ParameterSet ParamSet, ushort InitialNumRows)
    {
      ps = ParamSet;
      rows = 0;

      dataSetRowDate = new DateTime[InitialNumRows];
      dataSetRowTime = new ushort[InitialNumRows];
      dataSetRowFailures = new uint[InitialNumRows];

      dataSetScaledInt = new int[ps.NumberOfParameters][];
      for (int paramCount = 0; paramCount < ps.NumberOfParameters; paramCount++)
      {
        dataSetScaledInt[paramCount] = new int[InitialNumRows];
      }
    }

    // --------------------------------------------------------------
    public uint GetSampleForDate(DateTime date)
    {
      uint indexWanted = 0;
					
			// Stops at the first stored row whose date is not earlier than the requested date.
			for (; dataSetRowDate[indexWanted] < date && indexWanted < (rows); indexWanted++);

      // The requested date lies after every stored row, so time is stepped forward from the last
      // row's date and time, adding one index per interval.
      if (indexWanted != 0 && indexWanted == (rows))
      {
				DateTime aDate = dataSetRowDate[rows - 1];
				uint itime = dataSetRowTime[rows - 1];
 				DateTime extDate = new DateTime(aDate.Year, aDate.Month, aDate.Day, (int)(itime/60), (int)(itime%60), 0);
				while (extDate < date)
				{
					extDate = extDate.AddMinutes(minsInterval);
					indexWanted++;
				}
			}
			return indexWanted;
    }
		
		public DateTime GetDate(uint RowIndex)
		{
			if (RowIndex < rows) return dataSetRowDate[RowIndex];
			else
			{
				DateTime aDate = new DateTime(firstDate.Year, firstDate.Month, firstDate.Day, (int)(firstTime/60), (int)(firstTime%60), 0);
				// Assumes evenly spaced rows from the first one: with a first time of 08:00, a
				// 10-minute interval and RowIndex 6, this gives 09:00.
				aDate = aDate.AddMinutes(RowIndex * minsInterval);
				return aDate;
			}
		}

    public String GetDateStr(uint RowIndex)
    {
      String strDate = "";
      if (RowIndex < rows) strDate = dataSetRowDate[RowIndex].ToString("dd-MMM-yy");
      else
      {
        DateTime aDate = new DateTime(firstDate.Year, firstDate.Month, firstDate.Day, (int)(firstTime / 60), (int)(firstTime % 60), 0);
        aDate = aDate.AddMinutes(RowIndex * minsInterval);
       
          strDate = aDate.ToString("dd-MMM-yy");
      }
      return strDate;
    }


    public String GetTimeStr(uint RowIndex)
    {
      int itime = 0, hh = 0;
      String strTime = "";
      if (RowIndex < rows)
      {
        itime = dataSetRowTime[RowIndex];
        hh = itime / 60;
        itime %= 60;
      }
      else
      {
        DateTime aDate = new DateTime(firstDate.Year, firstDate.Month, firstDate.Day, (int)(firstTime / 60), (int)(firstTime % 60), 0);
        aDate = aDate.AddMinutes(RowIndex * minsInterval);
        hh = aDate.Hour;
        itime = aDate.Minute;
       }
			
			
			strTime = hh.ToString("00") + ":" + itime.ToString("00");
      return strTime;
    }
		
		public uint GetFailureFlags(uint RowIndex)
		{
			return dataSetRowFailures[RowIndex];
		}

    // --------------------------------------------------------------
    public int[] GetDataSet(Parameter Param)
    {
      // Returns the internal array itself, whose length is its capacity, so entries at or past
      // GetNumReadings are unused slots.
      if (Param.ParamIdent >= ps.NumberOfParameters)
      {
        throw new ArgumentException("Parameter Invalid");
      }
      return dataSetScaledInt[Param.ParamIdent];
    }

		// --------------------------------------------------------------
		public void Clear()
		{
			// Scaled values are left in place because AddValue overwrites them when rows are
			// filled again.
			for (int i = 0; i < rows; i++)
			{
				dataSetRowDate[i] = DateTime.MinValue;
				dataSetRowTime[i] = 0;
				dataSetRowFailures[i] = 0;
			}
			rows = 0;
		}

    // --------------------------------------------------------------
    public uint GetNumReadings()
    { 
      return rows; 
    }


		// --------------------------------------------------------------
		public uint GetFailureRow(UInt32 wantedRow)
		{
			UInt32 i;
			UInt32 row = 0;
			UInt32 checkMask = 0;
			
			foreach (Parameter p in ps)
			{
				// ParamIdent is used as the bit position, so the mask selects only failures of
				// Spreadsheet parameters.
				if (p.Spreadsheet) checkMask += 1U << p.ParamIdent; 
			}
			
			// Returns the row of the failure at position wantedRow among failure rows.
			for (i = 0; i < rows; i++) if ((dataSetRowFailures[i] & checkMask) > 0U && row++ == wantedRow) break;
			// wantedRow is zero-based because of the post-increment: with failures at rows 3, 7
			// and 9, wantedRow 1 returns 7; with too few failures, rows is returned.
			return i;
		}
		

		// --------------------------------------------------------------
		public uint GetNumFailures()
		{
			UInt32 numFailures = 0;
			UInt32 checkMask = 0;
			UInt32 i;
			foreach (Parameter p in ps)
			{
				if (p.Spreadsheet) checkMask += 1U << p.ParamIdent; 
			}

			for (i = 0; i < rows; i++) if ((dataSetRowFailures[i] & checkMask) > 0U) numFailures++;
			return numFailures;
		}

    // --------------------------------------------------------------
    public float GetValue(Parameter Param, uint RowIndex)
    {
      if (Param.ParamIdent >= ps.NumberOfParameters)
      {
        throw new ArgumentException("Parameter Invalid");
      }
      if (RowIndex >= rows)
      {
        throw new ArgumentException("Row Index out of range");
      }
      float retVal = dataSetScaledInt[Param.ParamIdent][RowIndex];
      // Integer to float, then division by the power of ten for the parameter's decimal places.
      retVal /= powers[Param.DecimalPlaces];
      return retVal;
    }


    // --------------------------------------------------------------
    public int GetScaledIntValue(Parameter Param, uint RowIndex)
    {
      if (Param.ParamIdent >= ps.NumberOfParameters)
      {
        throw new ArgumentException("Parameter Invalid");
      }
      if (RowIndex >= rows)
      {
        throw new ArgumentException("Row Index out of range");
      }
      return (dataSetScaledInt[Param.ParamIdent][RowIndex]);
    }

    // --------------------------------------------------------------
    public void AddValue(Parameter Param, short NewValue)
    {
      if (Param.ParamIdent >= ps.NumberOfParameters)
      {
        throw new ArgumentException("Parameter Invalid");
      }

      // Writes into the pending row, which only becomes visible to readers after StoreRow.
      dataSetScaledInt[Param.ParamIdent][rows] = NewValue;
    }

    public void StoreRow()
    {
      rows++;
      // The first parameter's array length serves as the shared capacity, because all arrays grow
      // together; growing as soon as rows reaches capacity keeps the next pending write in bounds.
      if (rows == (UInt32)(dataSetScaledInt[0].Length))
      {
        IncreaseArrays();
      }
    }

		public void AddFailures(UInt32 failures)
		{
			dataSetRowFailures[rows] = failures;
		}

		/// <summary>
		/// Unlike AddFailures, this edits an already stored row chosen by the caller.
		/// </summary>
		public void SetFailures(UInt32 affectedRow, UInt32 failures)
		{
			dataSetRowFailures[affectedRow] = failures;
		}

    public void AddDate(DateTime date)
    {
      if (rows == 0)
      {
        // The first row's date and time are the anchor that GetDate, GetDateStr and GetTimeStr
        // extrapolate from.
        firstDate = date;
      }
      dataSetRowDate[rows] = date;
    }

    public void AddTime(UInt16 time)
    {
      if (rows == 0)
      {
        firstTime = time;
      }

      dataSetRowTime[rows] = time;
    }

		public void DeleteValues(UInt32 numToDelete)
		{
			// Drops trailing rows by lowering the count only; their slots are overwritten by later
			// rows.
			rows -= numToDelete;
		}

    private void IncreaseArrays()
    {
      // For each parameter add more space to each array
      int[][] tempScaled = new int[ps.NumberOfParameters][];

      // Add more space at the end.
      DateTime[] d = new DateTime[dataSetRowDate.Length + 1000];
      ushort[] t = new ushort[dataSetRowTime.Length + 1000];
      UInt32[] f = new UInt32[dataSetRowFailures.Length + 1000];
      // Only committed rows are copied; the pending row's slots are not carried over.
      for (int i = 0; i < rows; i++)
      {
        d[i] = dataSetRowDate[i];
        t[i] = dataSetRowTime[i];
        f[i] = dataSetRowFailures[i];
      }
      dataSetRowDate = d;
      dataSetRowTime = t;
      dataSetRowFailures = f;

      

      
      for (int i = 0; i < ps.NumberOfParameters; i++)
      {
        tempScaled[i] = new int[dataSetScaledInt[i].Length + 1000];
        for (int j = 0; j < rows; j++)
          tempScaled[i][j] = dataSetScaledInt[i][j];
        // Each parameter's array is replaced inside the existing outer array, so tempScaled is
        // only scaffolding.
        dataSetScaledInt[i] = tempScaled[i];
      }
    }

		public DateTime FirstDate
		{
			get { return firstDate; }
		}

		public DateTime LastDate
		{
			get { return dataSetRowDate[rows - 1]; }
		}

    public uint MinsInterval
    {
      get { return minsInterval; }
      set { minsInterval = value; }
    }


    /// <summary>
    /// Exposes the live arrays, including their unused capacity past the row count.
    /// </summary>
    public int[][] DataSetScaledInt
    {
      get { return dataSetScaledInt; }
    }

    public uint ReadingsPerParam
    {
      get { return rows; }
    }

  }
}
