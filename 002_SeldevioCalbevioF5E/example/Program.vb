' Lists the attached F5E units, opens the first, prints its versions, live readings and serial
' number, sets the serial number and reads it back, then closes the unit.
Module Program

  ''' <summary>
  ''' OrElse skips Open when no unit is listed, and a return of 1 reports that nothing could be
  ''' opened.
  ''' </summary>
  Function Main() As Integer
    Dim unit As New Driver()
    Dim count As UInteger = unit.NumDevices
    Console.WriteLine("Units found: {0}", count)
    If count = 0 OrElse Not unit.Open(0, Driver.BAUD_RATE.FT_BAUD_115200) Then
      Console.WriteLine("No unit could be opened")
      Return 1
    End If
    Console.WriteLine("Opened unit {0}", unit.UsbSerialNumber)
    Console.WriteLine("Firmware {0}, hardware {1}", unit.ReadFWVersion(), unit.ReadHWVersion())

    Dim onBattery, gas As Boolean
    Dim battery, airTemp, ambTemp, co2, flow, extOil, extFlow As Integer
    Dim oxygen, pressure, co, dewpoint, rawDewpoint As Single
    ' Sensors are powered first because an unpowered unit reports zero for its oxygen, pressure,
    ' CO, CO2, flow and dewpoint readings.
    unit.SetSensorsPower(True)
    unit.ReadSensorValues(onBattery, battery, airTemp, ambTemp, oxygen, pressure, co, co2, flow, dewpoint, gas, extOil, extFlow, rawDewpoint)
    Console.WriteLine("On battery {0} ({1}%), air {2} C, ambient {3} C", onBattery, battery, airTemp, ambTemp)
    Console.WriteLine("O2 {0} %, pressure {1} bar, CO {2} ppm, CO2 {3} ppm, flow {4}", oxygen, pressure, co, co2, flow)
    Console.WriteLine("Dewpoint {0} C (raw {1} C), gas {2}, ext oil {3}, ext flow {4}", dewpoint, rawDewpoint, gas, extOil, extFlow)

    Console.WriteLine("Serial number {0}", unit.GetSerial())
    ' The new serial number is one more than the current one, and it is read back after the write
    ' to show that the unit kept it.
    Dim newSerial As Integer = unit.GetSerial() + 1
    unit.SetSerial(newSerial)
    Console.WriteLine("Serial number set to {0}, read back {1}", newSerial, unit.GetSerial())
    ' Closing releases the unit so another Driver can open it.
    unit.Close()
    Return 0
  End Function

End Module
