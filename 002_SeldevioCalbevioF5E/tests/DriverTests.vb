' Drives the stand-in unit (stubs/FTDI232) through Driver, as a program using the library does.
' There is one unit, so the tests run one after another in this class.
Public Class DriverTests
  Implements IDisposable

  ''' <summary>
  ''' xUnit makes a new DriverTests for each test and disposes it afterwards, so every test opens
  ''' and closes the one unit itself.
  ''' </summary>
  Private ReadOnly unit As New Driver()

  Public Sub New()
    ' FTDI232Driver.Units is shared, so the unit's state carries over between tests; only what
    ' this constructor resets is known at the start.
    Assert.Equal(1UI, unit.NumDevices)
    Assert.True(unit.Open(0, Driver.BAUD_RATE.FT_BAUD_115200))
    ' Any frame with a good checksum returns the unit's loader to Off, so a version read here ends
    ' a loader state an earlier test left.
    unit.ReadFWVersion()
    ' Hardware 3.20 is the unit's initial version; a test that raised it would otherwise send
    ' later LCD tests down the fast path.
    unit.SetHWVer(3, 20)
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Closing clears the unit's InUse so the next test's constructor can open it.
    unit.Close()
  End Sub

  <Fact>
  Public Sub OpenUnitIsHiddenFromOtherDriversUntilClosed()
    Assert.Equal("FT5E0001", unit.UsbSerialNumber)
    Dim other As New Driver()
    ' Another Driver does not count an open unit, and opening index 0 throws.
    Assert.Equal(0UI, other.NumDevices)
    Dim ex = Assert.Throws(Of Exception)(Function() other.Open(0, Driver.BAUD_RATE.FT_BAUD_115200))
    Assert.Equal("Invalid device number", ex.Message)
    unit.Close()
    ' After Close the unit is listed again and can be opened at a different rate.
    Assert.Equal(1UI, other.NumDevices)
    Assert.True(other.Open(0, Driver.BAUD_RATE.FT_BAUD_9600))
    other.Close()
    Assert.Equal("", other.UsbSerialNumber)
  End Sub

  <Fact>
  Public Sub CommandsOnAClosedDriverFail()
    Dim closed As New Driver()
    ' With no open unit, each call returns its failure value: False, 0 or Nothing.
    Assert.False(closed.SetFan(True))
    Assert.Equal(0, closed.GetSerial())
    Assert.Equal(0, closed.ReadFWVersion())
    Assert.Null(closed.GetCertificateLogoAsStream())
    Dim found As Integer, dates(9) As Date, readings(9), cals(9), since(9) As Integer
    Assert.False(closed.GetCO2CalRecords(found, dates, readings, cals, since))
  End Sub

  <Fact>
  Public Sub VersionsAreReadAndHardwareVersionSet()
    ' The expected numbers are major × 100 + minor: 1.27 gives 127, and 4.01 gives 401.
    Assert.Equal(127, unit.ReadFWVersion())
    Assert.Equal(320, unit.ReadHWVersion())
    Assert.True(unit.SetHWVer(4, 1))
    Assert.Equal(401, unit.ReadHWVersion())
  End Sub

  <Fact>
  Public Sub LiveReadingsFollowSensorPower()
    Dim onBattery, gas As Boolean
    Dim battery, air, amb, co2, flow, extOil, extFlow As Integer
    Dim o2, pressure, co, dew, rawDew As Single
    Assert.True(unit.SetSensorsPower(True))
    Assert.Equal(200, unit.ReadSensorValues(onBattery, battery, air, amb, o2, pressure, co, co2, flow, dew, gas, extOil, extFlow, rawDew))
    Assert.False(onBattery)
    ' extOil and extFlow come from the raw 393 and 786 that the unit sends; the others are its
    ' stored readings.
    Assert.Equal({87, 21, 22, 250, 120, 200}, {battery, air, amb, flow, extOil, extFlow})
    ' The unit stores tenths and hundredths: oxygen 209 is 20.9, pressure 700 is 7.0, and dewpoint
    ' -4512 is -45.12.
    Assert.Equal({20.9F, 7.0F, 1.5F, -45.12F, -45.2F}, {o2, pressure, co, dew, rawDew})
    Assert.False(gas)
    ' Only positivity is checked, because the CO2 test changes the reading and the test order is
    ' not fixed.
    Assert.True(co2 > 0)
    ' -4512 \ 10 gives -451.
    Assert.Equal(-451, unit.ReadDewpointAverage())
    Assert.Equal(250, unit.ReadFlowPressureAverage())
    Assert.Equal(15, unit.ReadCOAverage())
    ' The raw value and the live reading both come from the unit's one CO2 field.
    Assert.Equal(co2, unit.ReadCO2Raw())

    Assert.True(unit.SetSensorsPower(False))
    unit.ReadSensorValues(onBattery, battery, air, amb, o2, pressure, co, co2, flow, dew, gas, extOil, extFlow, rawDew)
    Assert.Equal(0.0F, o2)
    ' Power goes back on so that later tests see live readings.
    unit.SetSensorsPower(True)
  End Sub

  <Fact>
  Public Sub SerialNumberIsSetAndReadBack()
    Assert.True(unit.SetSerial(4321))
    Assert.Equal(4321, unit.GetSerial())
  End Sub

  <Fact>
  Public Sub CalibrationDateIsTheUnitsClockDate()
    ' The unit's clock is set two seconds before midnight, so SetCalDate soon after still falls on
    ' that day.
    Assert.True(unit.SetDateTime(New Date(2025, 6, 30, 23, 59, 58)))
    Assert.True(unit.SetCalDate())
    Assert.Equal(New Date(2025, 6, 30), unit.GetCalDate())
    ' With no arguments, the clock is set so that the calibration date becomes today, as the next
    ' assert expects.
    Assert.True(unit.SetDateTime())
    unit.SetCalDate()
    Assert.Equal(Date.Today, unit.GetCalDate())
  End Sub

  <Fact>
  Public Sub PcControlsTheScreen()
    Assert.True(unit.SetPCControl())
    Assert.True(unit.SetPCScreen())
    Assert.True(unit.SetPCText(1, "+"c, 10, 300, New String("x"c, 50)))
    Assert.True(unit.SendMacro(4))
  End Sub

  <Fact>
  Public Sub OutputsAndResetAreAcknowledged()
    Assert.True(unit.SetFan(True))
    Assert.True(unit.SetSolenoids(Driver.SOLENOIDS.SOL_OIL2_ON, True))
    Assert.True(unit.SetRelay(False))
    Assert.True(unit.TestMMC())
    ' After ResetF5E the unit's loader announces; the version read that follows must still answer
    ' 127, showing that normal operation resumes.
    Assert.True(unit.ResetF5E())
    Assert.Equal(127, unit.ReadFWVersion())
  End Sub

  <Fact>
  Public Sub CalibrationIsReadBackAndDefaultsRestored()
    Dim fs, fo, cs, co, p1, p2, ds, dof As Integer
    ' The negative values and 70000, which needs more than 16 bits, exercise the 32-bit fields;
    ' the flow offset is 16 bits and the CO offset one byte.
    Assert.True(unit.SetDewpointCalibration(-1500, -20))
    Assert.True(unit.SetFlowCalibration(70000, 300))
    Assert.True(unit.SetCOCalibration(512, 7))
    Assert.True(unit.SetPortCalibration(-5, 123456))
    Assert.True(unit.ReadCalibrationInfo(fs, fo, cs, co, p1, p2, ds, dof))
    Assert.Equal({70000, 300, 512, 7, -5, 123456, -1500, -20}, {fs, fo, cs, co, p1, p2, ds, dof})
    Assert.True(unit.SetCalDefaults())
    unit.ReadCalibrationInfo(fs, fo, cs, co, p1, p2, ds, dof)
    ' These are the values SetCalDefaults puts back in the unit.
    Assert.Equal({1000, 0, 100, 0, 1000, 1000, 1000, 0}, {fs, fo, cs, co, p1, p2, ds, dof})
  End Sub

  <Fact>
  Public Sub CO2SensorSettingsAndRecords()
    Dim reference, actual, temperature, found As Integer
    Assert.True(unit.SetCO2Calibration(400))
    ' SetCO2Calibration makes the reading 400, and the fine step moves it to 1010, the actual
    ' value read back; the temperature is the unit's ambient 22.
    Assert.True(unit.SetCO2CalibrationFine(400, 1010))
    Assert.True(unit.ReadCO2ExtendedValues(reference, actual, temperature))
    Assert.Equal({400, 1010, 22}, {reference, actual, temperature})
    Assert.True(unit.SetCO2Filter(32))
    Assert.True(unit.SetCO2ManualZero(12345))
    Dim info As String = ""
    Assert.True(unit.InspectCozirSensor(info))
    Assert.Contains("Filt=32 Air=400 MZero=12345", info)
    Assert.True(unit.ResetCozirSensor())
    unit.InspectCozirSensor(info)
    Assert.Contains("Filt=16", info)

    Dim ver As Integer
    Dim zero, span, tcal As Double
    Assert.True(unit.SetCo2SensorCalValues(1234567, 98765, 2981))
    Assert.True(unit.InspectCozirSensorValues(ver, zero, span, tcal))
    ' The expected values are the zero, span and temperature written above, as Driver scales them.
    Assert.Equal({1.234567, 0.098765, 25.0}, {zero, span, tcal})
    Assert.True(unit.CheckCO2AutoCalDisabled())

    Dim dates(9) As Date, readings(9), cals(9), since(9) As Integer
    ' Records persist in the unit, so they are cleared first.
    Assert.True(unit.ResetCO2CalRecords())
    Assert.True(unit.AddCO2CalRecord(420, 400))
    Assert.True(unit.AddCO2CalRecord(1010, 1000))
    Assert.True(unit.GetCO2CalRecords(found, dates, readings, cals, since))
    Assert.Equal(2, found)
    Assert.Equal({420, 1010}, readings.Take(2))
    Assert.Equal({400, 1000}, cals.Take(2))
    ' Only since(1) is checked: since(0) counts tests made since an earlier test's record, but no
    ' test runs between these two adds.
    Assert.Equal(0, since(1))
    ' The test expects the record time to be within a minute of now.
    Assert.True(Math.Abs((dates(1) - Date.Now).TotalMinutes) < 1)
    unit.ResetCO2CalRecords()
    unit.GetCO2CalRecords(found, dates, readings, cals, since)
    Assert.Equal(0, found)
  End Sub

  <Fact>
  Public Sub WaterAndDewpointSettingsAreKept()
    Assert.True(unit.SetH2OCode(3))
    Assert.Equal(CByte(3), unit.GetH2OCode())
    Assert.True(unit.SetDewpointIsAtPressure(True))
    Assert.True(unit.GetDewpointIsAtPressure())
    unit.SetDewpointIsAtPressure(False)
    Assert.False(unit.GetDewpointIsAtPressure())
  End Sub

  <Fact>
  Public Sub StandardsAndOnlineConfigAreReadBack()
    Assert.True(unit.SetStandards(&H105))
    ' &H105 is 261, which fits the unit's 16-bit standards field.
    Assert.Equal(&H105, unit.ReadAllowedStandards())

    ' The negative dew limits -100 and -600 are stored as two's complement and must come back
    ' negative through the unit's sign-and-magnitude answer.
    Assert.True(unit.WriteOnlineConfig(2, True, 30, True, 300, 45, 60, 100000, 480, 1020, False, True, True, False, True,
                                       True, "Oil", "mg/m3", 500, 0, 2, True, 100, False, 0, True, False,
                                       True, "Pressure", "bar", 1600, 10, 1, False, 0, True, 50, False, True,
                                       5, 500, 235, 195, 29, -100, -600, 7, 12))
    Dim configured, mains, atPressure, anytime, remind, beep, alarm, dewNotH2O As Boolean
    Dim used1, up1, low1, beep1, alarm1, used2, up2, low2, beep2, alarm2 As Boolean
    Dim std, holdoff, dimAfter, delay, perReading, perReminder, dayStart, dayEnd As Integer
    Dim max1, min1, dec1, upper1, lower1, max2, min2, dec2, upper2, lower2 As Integer
    Dim coMax, co2Max, o2Max, o2Min, h2oMax, dewMax, dewMin, warnLow As Integer
    Dim name1 As String = "", units1 As String = "", name2 As String = "", units2 As String = ""
    Dim flags As Byte
    Assert.True(unit.ReadOnlineConfig(configured, std, holdoff, atPressure, mains, dimAfter, delay, perReading, perReminder,
                                      dayStart, dayEnd, anytime, remind, beep, alarm, dewNotH2O,
                                      used1, name1, units1, max1, min1, dec1, up1, upper1, low1, lower1, beep1, alarm1,
                                      used2, name2, units2, max2, min2, dec2, up2, upper2, low2, lower2, beep2, alarm2,
                                      coMax, co2Max, o2Max, o2Min, h2oMax, dewMax, dewMin, flags, warnLow))
    Assert.Equal({configured, mains, atPressure, anytime, remind, beep, alarm, dewNotH2O},
                 {True, True, True, False, True, True, False, True})
    Assert.Equal({std, holdoff, dimAfter, delay, perReading, perReminder, dayStart, dayEnd}, {2, 30, 300, 45, 60, 100000, 480, 1020})
    Assert.Equal({"Oil", "mg/m3", "Pressure", "bar"}, {name1, units1, name2, units2})
    Assert.Equal({used1, up1, low1, beep1, alarm1, used2, up2, low2, beep2, alarm2},
                 {True, True, False, True, False, True, False, True, False, True})
    Assert.Equal({max1, min1, dec1, upper1, lower1, max2, min2, dec2, upper2, lower2}, {500, 0, 2, 100, 0, 1600, 10, 1, 0, 50})
    Assert.Equal({coMax, co2Max, o2Max, o2Min, h2oMax, dewMax, dewMin, CInt(flags), warnLow}, {5, 500, 235, 195, 29, -100, -600, 7, 12})
  End Sub

  <Fact>
  Public Sub StoredTestsAreRead()
    Assert.True(unit.GetIsPointTester())
    ' The unit starts with the three tests its constructor stores.
    Assert.Equal(3, unit.GetNumTestsStored())
    ' The coded string is, in hex, the seconds from the unit's epoch to the first test's time.
    Assert.Equal(CInt((New Date(2026, 3, 2, 9, 15, 0) - New Date(2000, 1, 1)).TotalSeconds).ToString("X"), unit.GetTestDateTimeCodedString(0))
    Dim testDate As Date
    Dim testType, tube, s2, s3, s4, s5, std As Integer
    Dim air, amb, dew, o2, press, sysPress, flow, co As Single
    Dim useSys, useOil, pass As Boolean
    Dim oilTime, water, co2 As UShort
    Dim oil, source As Byte
    Dim location As String = ""
    Assert.True(unit.GetTestValues(1, testDate, testType, air, amb, dew, o2, press, sysPress, useSys, flow, oilTime, useOil,
                                   oil, water, co2, co, tube, s2, s3, s4, s5, source, pass, std, location))
    ' The record keeps only day, month and year, so the time of day is lost.
    Assert.Equal(New Date(2026, 3, 9), testDate)
    ' -128 tenths is -12.8 and 650 hundredths is 6.5; CO is the 15 tenths the unit read when it
    ' stored the test.
    Assert.Equal({24.0F, 23.0F, -12.8F, 20.1F, 6.5F, 1.5F}, {air, amb, dew, o2, press, co})
    Assert.Equal({1, 15, 2}, {testType, CInt(co2), std})
    ' The test passes because its CO2 of 15 is under 500 and its O2 of 201 is at least 195.
    Assert.True(pass)
    Assert.Equal("Compressor 2", location)
    ' Index 9 is past the stored tests, so the unit gives no answer and the call fails.
    Assert.False(unit.GetTestValues(9, testDate, testType, air, amb, dew, o2, press, sysPress, useSys, flow, oilTime, useOil,
                                    oil, water, co2, co, tube, s2, s3, s4, s5, source, pass, std, location))
    Assert.True(unit.ResetTotalNumTests())
    ' Only the total count is reset; the stored records stay.
    Assert.Equal(0, unit.GetTotalNumTests())
  End Sub

  <Fact>
  Public Sub LogoWrittenInBlocksIsTheCertificateLogo()
    ' 1352 bytes fill the unit's logo exactly, and i Mod 251 keeps the 100-byte blocks from
    ' repeating each other.
    Dim logo(1351) As Byte
    For i As Integer = 0 To logo.Length - 1
      logo(i) = CByte(i Mod 251)
    Next
    Assert.True(unit.LogoStartProgram())
    For start As Integer = 0 To logo.Length - 1 Step 100
      Dim n As Integer = Math.Min(100, logo.Length - start)
      ' The last of the 14 blocks carries 52 bytes.
      Assert.True(unit.LogoDoProgram(logo.Skip(start).Take(n).ToArray(), n))
    Next
    Dim stored As New IO.MemoryStream()
    unit.GetCertificateLogoAsStream().CopyTo(stored)
    Assert.Equal(logo, stored.ToArray())
  End Sub

  <Theory>
  <InlineData(3, 50)>
  <InlineData(4, 0)>
  Public Sub LcdIsProgrammedOnBothHardwarePaths(ByVal major As Integer, ByVal minor As Integer)
    ' This is 255 - (i Mod 256), since Mod binds tighter than the minus.
    Dim image(599) As Byte
    For i As Integer = 0 To image.Length - 1
      image(i) = CByte(255 - i Mod 256)
    Next
    ' Major 3 uses LCD_DO_PROG frames, and major 4 uses the fast framed blocks.
    Assert.True(unit.SetHWVer(major, minor))
    Assert.True(unit.LCDStartProgram())
    Assert.True(unit.LCDDoProgram(image, image.Length, image.Length))
    Assert.True(unit.LCDEndProgram())
    If major >= 4 Then
      ' After LCDEndProgram, a further block on the fast path is expected to fail.
      Assert.False(unit.LCDDoProgram(image, image.Length, image.Length))
    End If
    Assert.Equal(127, unit.ReadFWVersion())
  End Sub

  <Theory>
  <InlineData(":10010000214601360121470136007EFE09D2190140", Driver.FW_LOAD_ERRORS.ERROR_OK)>
  <InlineData(":10010000214601360121470136007EFE09D2190141", Driver.FW_LOAD_ERRORS.ERROR_CHECKSUM)>
  Public Sub FirmwareUpgradeReportsTheLoadersResult(ByVal dataLine As String, ByVal expected As Driver.FW_LOAD_ERRORS)
    ' Each line ends with LF, and the size given to the loader is the total, 44 + 12 = 56
    ' characters, so the end record completes it.
    Dim lines As String() = {dataLine & vbLf, ":00000001FF" & vbLf}
    Assert.True(unit.ResetF5E())
    Assert.True(unit.EnterFWUpgradeMode(lines.Sum(Function(l) l.Length), 3000))
    For Each line As String In lines
      Dim bytes As Byte() = Text.Encoding.ASCII.GetBytes(line)
      Assert.True(unit.ProgramBytes(bytes, bytes.Length, 1000))
    Next
    ' The two data lines differ only in their last hex pair, by one, so one line's bytes sum to
    ' zero mod 256 and the other's to one.
    Assert.Equal(expected, unit.CheckFWUpgradeResult(2000))
    Dim afterLoader As Byte() = Text.Encoding.ASCII.GetBytes(lines(0))
    ' With the loader finished, a bare HEX line is not a frame and gets no answer.
    Assert.False(unit.ProgramBytes(afterLoader, afterLoader.Length, 200))
    Assert.Equal(127, unit.ReadFWVersion())
  End Sub

  <Fact>
  Public Sub RtccCalibrationIsAcknowledged()
    Assert.True(unit.RTCCCalOn())
    Assert.True(unit.RTCCCalSet(CByte(253)))
    Assert.True(unit.RTCCCalOff())
  End Sub

End Class
