' Stand-in for the F5E unit (part of the FTDI232 stand-in): it decodes each frame written to its
' port (DLE, command code, payload, checksum), keeps what SET commands send in its state and
' answers ACK, the command code, then the data in the layout of firmware 1.27. After a reset its
' loader takes a firmware file; from hardware 4.00 the LCD image comes in fast framed blocks.
Friend Class F5EUnit

  ''' <summary>
  ''' The port's DeviceInfo gives this as the description of every listed unit.
  ''' </summary>
  Friend Const DESCRIPTION As String = "F6000 Safe Air Tester"
  ''' <summary>
  ''' DLE opens every command frame, and a write of 55 DLEs ends fast LCD programming.
  ''' </summary>
  Private Const DLE As Byte = &H1B
  ''' <summary>
  ''' ACK leads every answer, ahead of the echoed command code.
  ''' </summary>
  Private Const ACK As Byte = 6
  Private Const NAK As Byte = &H15
  ''' <summary>
  ''' Size of the logo buffer: LOGO_CONTINUE_WRITE stops filling at this length, and GET_TEST_LOGO
  ''' sends all of it.
  ''' </summary>
  Private Const LOGO_SIZE As Integer = 1352

  ' Command codes as the unit numbers them.
  Private Enum Command As Byte
    ''' <summary>
    ''' Execute has a case for each code named here; a frame with any other code passes its checksum
    ''' yet gets no reply.
    ''' </summary>
    GET_SW_VER = 1
    GET_HW_VER = 2
    SET_PC_CONTROL = 3
    SET_PC_SCREEN = 4
    SET_PC_TEXT = 5
    SET_PC_MACRO = 6
    SET_SENSOR_POWER = 7
    GET_SENSOR_READINGS = 8
    SET_DEWPOINT_CAL = 9
    GET_DEWPOINT_AVERAGE = 10
    SET_FLOW_CAL = 11
    GET_FLOW_AVERAGE = 12
    SET_CO_CAL = 13
    GET_CO_AVERAGE = 14
    SET_CAL_DEFAULTS = 16
    SET_PORT_CAL = 17
    SET_FAN = 18
    SET_SOLENOIDS = 19
    SET_RELAY = 20
    SET_DATETIME = 21
    SET_CALDATE = 22
    GET_CALDATE = 23
    GET_TOTAL_TESTS = 24
    RESET_TOTAL_TESTS = 25
    GET_NUM_TESTS_STORED = 26
    GET_TEST_DATE_TIME = 27
    GET_TEST_DETAILS = 28
    GET_TEST_LOGO = 29
    LOGO_START_WRITE = 30
    LOGO_CONTINUE_WRITE = 31
    SET_ALLOWED_STANDARDS = 32
    GET_ALLOWED_STANDARDS = 33
    SET_HW_VERSION = 34
    SET_SERIAL = 36
    GET_SERIAL = 37
    LCD_START_PROG = 38
    LCD_END_PROG = 39
    LCD_DO_PROG = 40
    RESET = 42
    ONLINE_OPTIONS_WRITE = 43
    ONLINE_OPTIONS_READ = 44
    TEST_MMC = 45
    RTCC_CAL_ON = 46
    RTCC_CAL_OFF = 47
    RTCC_CAL_SET = 48
    RESET_CO2_SENSOR = 49
    SET_DEWPOINT_EXTENDED = 50
    GET_DEWPOINT_EXTENDED = 51
    SET_CO2_CAL_AIR = 52
    SET_DEWPOINT_IS_AT_PRESSURE = 53
    GET_DEWPOINT_IS_AT_PRESSURE = 54
    GET_COZIR_INFO = 55
    TEST_CO2_AUTO_CAL_DISABLED = 56
    SET_CO2_CAL_FINE = 57
    SET_CO2_FILTER = 58
    SET_CO2_MANUAL_ZERO = 59
    GET_CO2_RAW = 60
    GET_CALIBRATION_PARAMETERS = 61
    ADD_CO2_CAL_RECORD = 62
    GET_CO2_CAL_RECORDS = 63
    RESET_CO2_CAL_RECORDS = 64
    READ_CO2_EXTENDED_VALUES = 65
    SET_CO2_ZERO = 66
    SET_CO2_SPAN = 67
    SET_CO2_TEMP = 68
  End Enum

  ''' <summary>
  ''' RESET moves Off to Announcing, a valid header moves on to Programming, and enough line bytes
  ''' move on to Finished; Prompt then reports the result and returns to Off, and any frame with a
  ''' good checksum also returns to Off.
  ''' </summary>
  Private Enum LoaderState
    Off
    Announcing
    Programming
    Finished
  End Enum

  ''' <summary>
  ''' The port's Open matches this against the serial number it is asked for.
  ''' </summary>
  Friend ReadOnly UsbSerial As String
  ''' <summary>
  ''' The port's Open sets this and its Close clears it, so only one port holds the unit at a time.
  ''' </summary>
  Friend InUse As Boolean
  ''' <summary>Bytes the unit has sent and the port has not read yet.</summary>
  Friend ReadOnly Output As New Queue(Of Byte)

  ' Versions, identity and clock
  Private fwMajor As Byte = 1, fwMinor As Byte = 27
  ''' <summary>
  ''' A major version of 4 or more makes LCD_START_PROG choose fast framed blocks.
  ''' </summary>
  Private hwMajor As Byte = 3, hwMinor As Byte = 20
  ''' <summary>
  ''' GET_SERIAL sends this as 16 bits, so only its low 16 bits reach the port.
  ''' </summary>
  Private serial As Integer = 1001
  ''' <summary>
  ''' SET_DATETIME stores the gap from the host clock rather than a fixed time, so the unit's clock
  ''' keeps running.
  ''' </summary>
  Private clockOffset As TimeSpan = TimeSpan.Zero
  Private calDate As Date = New Date(2026, 1, 15)

  ' Live readings: oxygen, CO and raw dewpoint in tenths, pressure and dewpoint in hundredths
  Private sensorsPowered As Boolean = True
  Private onMains As Boolean = True
  Private battery As Integer = 87
  Private airTemp As Integer = 21, ambTemp As Integer = 22
  Private oxygen As Integer = 209, pressure As Integer = 700, co As Integer = 15
  Private co2 As Integer = 420, flow As Integer = 250
  ''' <summary>
  ''' GET_DEWPOINT_AVERAGE sends dewpoint \ 10, truncated toward zero: -4512 gives -451, sent as '-'
  ''' and 451.
  ''' </summary>
  Private dewpoint As Integer = -4512, rawDewpoint As Integer = -452
  Private gas As Boolean = False
  ''' <summary>
  ''' Every sensor reading sends these as they stand, whether or not the sensors are powered.
  ''' </summary>
  Private extOilRaw As Integer = 393, extFlowRaw As Integer = 786

  ' Calibration
  Private flowSlope, flowOffset, coSlope, coOffset, port1Rate, port2Rate, dewSlope, dewOffset As Integer
  ''' <summary>
  ''' These CO2 settings come back in the text of GET_COZIR_INFO.
  ''' </summary>
  Private co2CalAir As Integer = 400, co2Filter As Integer = 16, co2ManualZero As Integer = 0
  Private co2Zero As Integer = 1000000, co2Span As Integer = 100000, co2Temp As Integer = 2981
  Private co2AutoCalDisabled As Boolean = True
  Private co2SensorVersion As Integer = 12
  ''' <summary>
  ''' Ten records at most, the oldest dropped first; GET_CO2_CAL_RECORDS copies 11 bytes from each,
  ''' the payload plus the tests-since count.
  ''' </summary>
  Private co2CalRecords As New List(Of Byte())
  ''' <summary>
  ''' Holds totalTests as of the last ADD_CO2_CAL_RECORD, so each record counts only the tests made
  ''' since.
  ''' </summary>
  Private testsAtLastCal As Integer = 0

  ' Settings and outputs
  Private h2oCode As Byte = 0
  Private dewpointAtPressure As Boolean = False
  Private standards As Integer = 3
  Private onlineConfigured As Boolean = False
  ''' <summary>
  ''' 100 bytes; bytes 94 to 97 hold two 16-bit values that ONLINE_OPTIONS_READ sends as sign and
  ''' magnitude.
  ''' </summary>
  Private onlineConfig(99) As Byte
  Private pcControl, pcScreen, fan, relay, rtccCalOn As Boolean
  ''' <summary>
  ''' Keyed by the two 16-bit numbers at payload offsets 2 and 4, packed into one Integer; the same
  ''' pair again overwrites its text.
  ''' </summary>
  Private pcText As New Dictionary(Of Integer, String)
  Private lastMacro As Integer
  ''' <summary>
  ''' SET_SOLENOIDS builds up this bit mask.
  ''' </summary>
  Private solenoids As Integer
  Private rtccCal As Byte
  Private mmcPresent As Boolean = True

  ' Stored tests, logo and LCD image
  Private totalTests As Integer = 3
  ''' <summary>
  ''' Kept in step with testRecords, so the same index names the same test.
  ''' </summary>
  Private testTimes As New List(Of Date)
  Private testRecords As New List(Of Byte())
  Private logo(LOGO_SIZE - 1) As Byte
  Private logoPos As Integer
  Private lcdFast As Boolean
  ''' <summary>
  ''' Collects the image from both LCD paths; LCD_START_PROG clears it.
  ''' </summary>
  Friend ReadOnly LcdImage As New List(Of Byte)

  ' Loader
  Private loader As LoaderState = LoaderState.Off
  ''' <summary>
  ''' Byte counts: fwSize comes from the loader header, and fwReceived adds the length of each line
  ''' written.
  ''' </summary>
  Private fwSize, fwReceived As Long
  ''' <summary>
  ''' Holds the first nonzero line error; zero means every line so far passed.
  ''' </summary>
  Private fwError As Integer

  Friend Sub New(ByVal usbSerial As String)
    Me.UsbSerial = usbSerial
    ' AddTest reads the flow and co fields, which their initialisers have set before this body
    ' runs; the three tests match the initial totalTests of 3.
    SetCalDefaults()
    AddTest(New Date(2026, 3, 2, 9, 15, 0), 1, 20, 21, -452, 209, 700, 0, 2, "Workshop A")
    AddTest(New Date(2026, 3, 9, 14, 40, 0), 1, 24, 23, -128, 201, 650, 15, 2, "Compressor 2")
    AddTest(New Date(2026, 4, 1, 8, 5, 0), 2, 19, 18, -503, 210, 720, 0, 1, "Dive shop")
  End Sub

  ''' <summary>
  ''' The constructor and SET_CAL_DEFAULTS both use this, so a reset gives the values a new unit
  ''' starts with.
  ''' </summary>
  Private Sub SetCalDefaults()
    flowSlope = 1000 : flowOffset = 0 : coSlope = 100 : coOffset = 0
    port1Rate = 1000 : port2Rate = 1000 : dewSlope = 1000 : dewOffset = 0
  End Sub

  ''' <summary>Stores a test as the unit records it: the 55 bytes GET_TEST_DETAILS sends.</summary>
  Private Sub AddTest(ByVal taken As Date, ByVal testType As Byte, ByVal air As Byte, ByVal amb As Byte,
                      ByVal dew As Integer, ByVal o2 As Integer, ByVal press As Integer, ByVal co2Ppm As Integer,
                      ByVal std As Byte, ByVal location As String)
    ' The record grows to 55 bytes: 6 here, 3 for the dewpoint, 24 of readings and flags, a length
    ' byte and 21 characters.
    Dim r As New List(Of Byte) From {CByte(taken.Day), CByte(taken.Month), CByte(taken.Year - 2000), testType, air, amb}
    r.AddRange(Signed(dew))
    r.AddRange(Word(o2)) : r.AddRange(Word(press)) : r.AddRange(Word(press)) : r.Add(0)
    r.AddRange(Word(flow)) : r.AddRange(Word(30)) : r.Add(1) : r.Add(3)
    r.AddRange(Word(12)) : r.AddRange(Word(co2Ppm)) : r.AddRange(Word(co)) : r.AddRange(Word(0))
    ' The pass byte is 1 when co2Ppm is under 500 and o2 is at least 195; the second test, with 15
    ' and 201, passes.
    r.Add(1) : r.Add(If(co2Ppm < 500 AndAlso o2 >= 195, CByte(1), CByte(0))) : r.Add(std)
    r.Add(CByte(location.Length))
    ' Names are padded with zero characters to 21, so the record keeps its 55 bytes for names of
    ' up to 21 characters.
    For Each c As Char In location.PadRight(21, ChrW(0))
      r.Add(CByte(AscW(c)))
    Next
    testTimes.Add(taken)
    testRecords.Add(r.ToArray())
  End Sub

  Private Shared Function Word(ByVal v As Integer) As Byte()
    ' Sends the low 16 bits big-endian: 700 gives 2 and 188 (&H02BC), and a negative value sends
    ' its two's-complement low half.
    Return New Byte() {CByte((v >> 8) And &HFF), CByte(v And &HFF)}
  End Function

  Private Shared Function Long32(ByVal v As Integer) As Byte()
    ' Big-endian, so a negative value goes out as its 32-bit two's complement, which Int32At
    ' restores.
    Return New Byte() {CByte((v >> 24) And &HFF), CByte((v >> 16) And &HFF), CByte((v >> 8) And &HFF), CByte(v And &HFF)}
  End Function

  ''' <summary>A sign byte ('-' for negative) and the 16-bit magnitude.</summary>
  Private Shared Function Signed(ByVal v As Integer) As Byte()
    ' 43 and 45 are the ASCII codes of '+' and '-'; -4512 gives '-', &H11, &HA0, and magnitudes
    ' over 65535 lose their high bits.
    Return New Byte() {If(v < 0, CByte(45), CByte(43)), CByte((Math.Abs(v) >> 8) And &HFF), CByte(Math.Abs(v) And &HFF)}
  End Function

  Private Shared Function Int16At(ByVal p() As Byte, ByVal i As Integer) As Integer
    ' Gives an unsigned 0 to 65535 and sign-extends nothing, so callers that need signed values do
    ' that themselves.
    Return (CInt(p(i)) << 8) + p(i + 1)
  End Function

  Private Shared Function Int32At(ByVal p() As Byte, ByVal i As Integer) As Integer
    ' Shifting the top byte into bit 31 makes a first byte of &H80 or more give a negative result,
    ' so negative values written by Long32 round-trip.
    Return (CInt(p(i)) << 24) Or (CInt(p(i + 1)) << 16) Or (CInt(p(i + 2)) << 8) Or p(i + 3)
  End Function

  ''' <summary>Reads a right-aligned ASCII number padded with leading spaces.</summary>
  Private Shared Function AsciiNumber(ByVal p() As Byte) As Integer
    ' Integer.Parse throws on an empty or non-numeric field.
    Return Integer.Parse(Text.Encoding.ASCII.GetString(p).Trim())
  End Function

  Private Sub Send(ByVal ParamArray bytes() As Byte)
    For Each b As Byte In bytes
      ' The port's ReadBytes dequeues these in order.
      Output.Enqueue(b)
    Next
  End Sub

  Private Sub Answer(ByVal cmd As Command, ByVal ParamArray data()() As Byte)
    ' With no data arrays the answer is just ACK and the command code.
    Send(ACK, CByte(cmd))
    For Each d As Byte() In data
      Send(d)
    Next
  End Sub

  Private Sub SendText(ByVal s As String)
    Send(Text.Encoding.ASCII.GetBytes(s))
  End Sub

  Private ReadOnly Property Clock As Date
    Get
      ' Host time plus the offset set by SET_DATETIME, so the unit's clock advances in real time.
      Return Date.Now + clockOffset
    End Get
  End Property

  ''' <summary>
  ''' While the loader runs, it prompts whenever the port finds nothing to read: the upgrade
  ''' sequence and '+' while it waits for the header, '+' before each line, then the result once.
  ''' </summary>
  Friend Sub Prompt()
    ' Returning while output is pending makes a prompt appear only after the port has read
    ' everything queued.
    If Output.Count > 0 Then
      Return
    End If
    Select Case loader
      Case LoaderState.Announcing
        ' This repeats on every empty read until a header arrives.
        Send(DLE, DLE, ACK, DLE, DLE, NAK, DLE, DLE)
        SendText("+")
      Case LoaderState.Programming
        SendText("+")
      Case LoaderState.Finished
        If fwError = 0 Then
          Send(DLE, DLE, ACK, ACK, DLE)
        Else
          ' The error code goes out as an ASCII digit: 48 + 1 sends '1' for a checksum error.
          Send(DLE, DLE, NAK, CByte(48 + fwError), DLE)
        End If
        SendText("-")
        ' Returning to Off keeps later reads from repeating the result.
        loader = LoaderState.Off
    End Select
  End Sub

  Friend Sub Receive(ByVal data() As Byte)
    ' The 55-DLE terminator is tested first so that it is never taken for a frame; outside fast
    ' mode it is ignored.
    If data.Length = 55 AndAlso Array.TrueForAll(data, Function(b) b = DLE) Then
      If lcdFast Then
        lcdFast = False
        Send(ACK, DLE, ACK)
      End If
    ElseIf lcdFast AndAlso data(0) = 17 Then
      LcdBlock(data)
    ElseIf loader = LoaderState.Programming Then
      FirmwareLine(data)
    ElseIf loader = LoaderState.Announcing AndAlso data(0) = &H3A Then
      FirmwareHeader(data)
    ElseIf data(0) = DLE AndAlso data.Length >= 3 Then
      Dim sum As Byte = 0
      For i As Integer = 0 To data.Length - 2
        sum = CByte((sum + CInt(data(i))) And &HFF)
      Next
      If sum = data(data.Length - 1) Then
        ' A regular frame finds the unit back in normal operation.
        loader = LoaderState.Off
        ' The payload is three bytes shorter than the frame, so a 3-byte frame gives an empty
        ' payload.
        Dim payload(data.Length - 4) As Byte
        Array.Copy(data, 2, payload, 0, payload.Length)
        Execute(CType(data(1), Command), payload)
      End If
    End If
  End Sub

  Private Sub LcdBlock(ByVal data() As Byte)
    ' Block layout: 17, count, count bytes, then a checksum over everything before it; count 2
    ' means 5 bytes, with the checksum at index 4.
    Dim count As Integer = data(1)
    Dim sum As Byte = 0
    For i As Integer = 0 To count + 1
      sum = CByte((sum + CInt(data(i))) And &HFF)
    Next
    If data.Length = count + 3 AndAlso sum = data(count + 2) Then
      For i As Integer = 2 To count + 1
        LcdImage.Add(data(i))
      Next
      Send(ACK)
    Else
      ' A failing block adds nothing to LcdImage.
      Send(NAK)
    End If
  End Sub

  ''' <summary>Header: ':', ACK, ACK, DLE, ACK, DLE, the file size in eight hex digits, LF.</summary>
  Private Sub FirmwareHeader(ByVal data() As Byte)
    ' Any other write in the announce state is ignored, and the loader keeps announcing.
    If data.Length = 15 AndAlso data(14) = 10 Then
      ' Bytes 6 to 13 hold the size in hex, so "00000038" means 56 bytes.
      fwSize = Convert.ToInt64(Text.Encoding.ASCII.GetString(data, 6, 8), 16)
      fwReceived = 0
      fwError = 0
      loader = LoaderState.Programming
      Send(ACK, 0, ACK)
      SendText("=")
    End If
  End Sub

  ''' <summary>
  ''' Echoes an Intel HEX line and checks it: a line without ':' lacks its sync (3), one whose
  ''' bytes do not add up to zero fails its checksum (1). The first error is the result.
  ''' </summary>
  Private Sub FirmwareLine(ByVal data() As Byte)
    ' Trailing zero bytes are dropped before the echo and the check, but fwReceived below still
    ' counts them.
    Dim line As String = Text.Encoding.ASCII.GetString(data).TrimEnd(ChrW(0))
    SendText(line)
    Dim hex As String = line.Trim()
    Dim err As Integer = 0
    If Not hex.StartsWith(":") Then
      err = 3
    Else
      Dim sum As Integer = 0
      ' Hex pairs are summed from after the ':'. An even total length leaves an odd digit count,
      ' which also counts as a checksum error. ":00000001FF" sums to &H100, whose low byte is 0,
      ' so it passes.
      For i As Integer = 1 To hex.Length - 2 Step 2
        sum += Convert.ToInt32(hex.Substring(i, 2), 16)
      Next
      If hex.Length Mod 2 = 0 OrElse (sum And &HFF) <> 0 Then
        err = 1
      End If
    End If
    If fwError = 0 Then
      fwError = err
    End If
    fwReceived += data.Length
    ' Once the bytes received reach the size from the header, the next empty read reports the
    ' result.
    If fwReceived >= fwSize Then
      loader = LoaderState.Finished
    End If
  End Sub

  ''' <summary>
  ''' The Select has no Case Else, and the two test lookups answer only for an index in range, so
  ''' other requests get no reply at all.
  ''' </summary>
  Private Sub Execute(ByVal cmd As Command, ByVal p() As Byte)
    Select Case cmd
      Case Command.GET_SW_VER
        Answer(cmd, {fwMajor, fwMinor})
      Case Command.GET_HW_VER
        Answer(cmd, {hwMajor, hwMinor})
      Case Command.SET_HW_VERSION
        hwMajor = p(0) : hwMinor = p(1)
        Answer(cmd)
      Case Command.SET_SERIAL
        serial = Int16At(p, 0)
        Answer(cmd)
      Case Command.GET_SERIAL
        Answer(cmd, Word(serial))
      Case Command.SET_PC_CONTROL
        pcControl = True
        Answer(cmd)
      Case Command.SET_PC_SCREEN
        pcScreen = True
        pcText.Clear()
        Answer(cmd)
      Case Command.SET_PC_TEXT
        ' The text runs from offset 6 to the first zero byte after it, or to the end of the
        ' payload when there is none.
        Dim length As Integer = Array.IndexOf(p, CByte(0), 6) - 6
        If length < 0 Then length = p.Length - 6
        pcText((Int16At(p, 2) << 16) + Int16At(p, 4)) = Text.Encoding.ASCII.GetString(p, 6, length)
        Answer(cmd)
      Case Command.SET_PC_MACRO
        lastMacro = p(0)
        Answer(cmd)
      Case Command.SET_SENSOR_POWER
        sensorsPowered = p(0) <> 0
        Answer(cmd)
      Case Command.GET_SENSOR_READINGS
        ' Unpowered sensors read zero.
        Dim k As Integer = If(sensorsPowered, 1, 0)
        ' Answer layout: 'M' or 'B', then battery and the two temperatures a byte each, five
        ' 16-bit readings, two signed dewpoints, the gas flag and the two raw external values.
        Answer(cmd, {CByte(AscW(If(onMains, "M"c, "B"c))), CByte(battery), CByte(airTemp), CByte(ambTemp)},
               Word(oxygen * k), Word(pressure * k), Word(co * k), Word(co2 * k), Word(flow * k),
               Signed(dewpoint * k), Signed(rawDewpoint * k), {CByte(If(gas, 1, 0))}, Word(extOilRaw), Word(extFlowRaw))
      Case Command.GET_DEWPOINT_AVERAGE
        Answer(cmd, Signed(dewpoint \ 10))
      Case Command.GET_FLOW_AVERAGE
        Answer(cmd, Word(flow))
      Case Command.GET_CO_AVERAGE
        Answer(cmd, Word(co))
      Case Command.GET_CO2_RAW
        Answer(cmd, Word(co2))
      Case Command.SET_DEWPOINT_CAL
        dewSlope = Int32At(p, 0) : dewOffset = Int32At(p, 4)
        Answer(cmd)
      Case Command.SET_FLOW_CAL
        flowSlope = Int32At(p, 0) : flowOffset = Int16At(p, 4)
        Answer(cmd)
      Case Command.SET_CO_CAL
        coSlope = Int16At(p, 0) : coOffset = p(2)
        Answer(cmd)
      Case Command.SET_PORT_CAL
        port1Rate = Int32At(p, 0) : port2Rate = Int32At(p, 4)
        Answer(cmd)
      Case Command.SET_CAL_DEFAULTS
        SetCalDefaults()
        Answer(cmd)
      Case Command.GET_CALIBRATION_PARAMETERS
        Answer(cmd, Long32(flowSlope), Word(flowOffset), Word(coSlope), {CByte(coOffset)},
               Long32(port1Rate), Long32(port2Rate), Long32(dewSlope), Long32(dewOffset))
      Case Command.SET_FAN
        fan = p(0) <> 0
        Answer(cmd)
      Case Command.SET_SOLENOIDS
        ' p(0) is a mask and p(1) turns it on or off: with solenoids at 5 (binary 101), mask 4 and
        ' p(1) = 0 give 1.
        solenoids = If(p(1) <> 0, solenoids Or p(0), solenoids And Not p(0))
        Answer(cmd)
      Case Command.SET_RELAY
        relay = p(0) <> 0
        Answer(cmd)
      Case Command.RESET
        ' The unit answers before it enters the loader, and the next regular frame brings it back
        ' out.
        Answer(cmd)
        lcdFast = False
        loader = LoaderState.Announcing
      Case Command.TEST_MMC
        Answer(cmd, {If(mmcPresent, ACK, NAK)})
      Case Command.SET_DATETIME
        ' Payload: day, month, year less 2000, hour, minute, second.
        clockOffset = New Date(2000 + p(2), p(1), p(0), p(3), p(4), p(5)) - Date.Now
        Answer(cmd)
      Case Command.SET_CALDATE
        ' The date comes from the unit's clock, not the host's, so SET_DATETIME decides it.
        calDate = Clock.Date
        Answer(cmd)
      Case Command.GET_CALDATE
        Answer(cmd, {CByte(calDate.Day), CByte(calDate.Month), CByte(calDate.Year - 2000)})
      Case Command.SET_DEWPOINT_EXTENDED
        h2oCode = p(0)
        Answer(cmd)
      Case Command.GET_DEWPOINT_EXTENDED
        Answer(cmd, {h2oCode})
      Case Command.SET_DEWPOINT_IS_AT_PRESSURE
        dewpointAtPressure = p(0) <> 0
        Answer(cmd)
      Case Command.GET_DEWPOINT_IS_AT_PRESSURE
        Answer(cmd, {CByte(If(dewpointAtPressure, 1, 0))})
      Case Command.SET_ALLOWED_STANDARDS
        standards = Int16At(p, 0)
        Answer(cmd)
      Case Command.GET_ALLOWED_STANDARDS
        Answer(cmd, Word(standards))
      Case Command.ONLINE_OPTIONS_WRITE
        ' Copies at most 100 bytes; a shorter payload leaves the rest as it was.
        Array.Copy(p, onlineConfig, Math.Min(p.Length, onlineConfig.Length))
        onlineConfigured = True
        Answer(cmd)
      Case Command.ONLINE_OPTIONS_READ
        ' The stored write layout, with the configured byte ahead and the dew limits, stored as
        ' two's complement, sent as sign and magnitude.
        Dim head(93) As Byte
        ' The answer is the configured byte, bytes 0 to 93, the two signed dew limits, then bytes
        ' 98 and 99: 103 bytes. Bytes &HFF, &H9C make 65436 - 65536 = -100, sent as '-', 0, 100.
        Array.Copy(onlineConfig, head, 94)
        Answer(cmd, {CByte(If(onlineConfigured, 1, 0))}, head,
               Signed(CShort(Int16At(onlineConfig, 94) - If(onlineConfig(94) >= &H80, 65536, 0))),
               Signed(CShort(Int16At(onlineConfig, 96) - If(onlineConfig(96) >= &H80, 65536, 0))),
               {onlineConfig(98), onlineConfig(99)})
      Case Command.GET_TOTAL_TESTS
        Answer(cmd, Word(totalTests))
      Case Command.RESET_TOTAL_TESTS
        ' Zeroing testsAtLastCal too keeps the next CO2 record's count of tests from going
        ' negative.
        totalTests = 0
        testsAtLastCal = 0
        Answer(cmd)
      Case Command.GET_NUM_TESTS_STORED
        Answer(cmd, {CByte(testRecords.Count)})
      Case Command.GET_TEST_DATE_TIME
        ' Coded as the seconds since the start of 2000.
        If p(0) < testTimes.Count Then
          ' A test taken one day after the start of the count codes as 86400.
          Answer(cmd, Long32(CInt((testTimes(p(0)) - New Date(2000, 1, 1)).TotalSeconds)))
        End If
      Case Command.GET_TEST_DETAILS
        If p(0) < testRecords.Count Then
          Answer(cmd, testRecords(p(0)))
        End If
      Case Command.GET_TEST_LOGO
        Answer(cmd, logo)
      Case Command.LOGO_START_WRITE
        logoPos = 0
        Answer(cmd)
      Case Command.LOGO_CONTINUE_WRITE
        ' p(0) bytes follow, and the count is clipped to the room left, so with 1300 bytes stored
        ' a block of 100 writes only 52.
        Dim n As Integer = Math.Min(CInt(p(0)), LOGO_SIZE - logoPos)
        Array.Copy(p, 1, logo, logoPos, n)
        logoPos += n
        Answer(cmd)
      Case Command.LCD_START_PROG
        LcdImage.Clear()
        ' From hardware 4 on, the image comes in framed blocks that LcdBlock reads until the 55
        ' DLEs; below 4 it comes in LCD_DO_PROG frames.
        lcdFast = hwMajor >= 4
        Answer(cmd)
      Case Command.LCD_DO_PROG
        ' A 16-bit count, then that many bytes from offset 2.
        For i As Integer = 0 To Int16At(p, 0) - 1
          LcdImage.Add(p(i + 2))
        Next
        Answer(cmd)
      Case Command.LCD_END_PROG
        ' This only acknowledges; fast mode ends with the 55-DLE write or with RESET.
        Answer(cmd)
      Case Command.RTCC_CAL_ON
        rtccCalOn = True
        Answer(cmd)
      Case Command.RTCC_CAL_OFF
        rtccCalOn = False
        Answer(cmd)
      Case Command.RTCC_CAL_SET
        rtccCal = p(0)
        Answer(cmd)
      Case Command.SET_CO2_CAL_AIR
        ' Calibrating in a known gas makes the reading that concentration.
        co2CalAir = AsciiNumber(p)
        co2 = co2CalAir
        Answer(cmd)
      Case Command.SET_CO2_CAL_FINE
        ' The first four characters are the measured value and the rest the target; the reading
        ' moves by their difference, so 400 and 1010 move a reading of 400 to 1010.
        Dim measured As Integer = AsciiNumber(p.Take(4).ToArray())
        co2 += AsciiNumber(p.Skip(4).ToArray()) - measured
        Answer(cmd)
      Case Command.SET_CO2_FILTER
        co2Filter = AsciiNumber(p)
        Answer(cmd)
      Case Command.SET_CO2_MANUAL_ZERO
        co2ManualZero = AsciiNumber(p)
        Answer(cmd)
      Case Command.SET_CO2_ZERO
        co2Zero = Int32At(p, 0)
        Answer(cmd)
      Case Command.SET_CO2_SPAN
        co2Span = Int32At(p, 0)
        Answer(cmd)
      Case Command.SET_CO2_TEMP
        co2Temp = Int16At(p, 0)
        Answer(cmd)
      Case Command.RESET_CO2_SENSOR
        ' Only the filter and the manual zero return to their initial values; the answer carries
        ' one more ACK after the code.
        co2Filter = 16
        co2ManualZero = 0
        Answer(cmd, {ACK})
      Case Command.GET_COZIR_INFO
        Answer(cmd)
        ' The text follows the answer, padded with spaces to 139 characters, and starts "*Ver=012
        ' Zero=1000000" with the initial values.
        SendText(String.Format("*Ver={0:000} Zero={1:0000000} Span={2:000000} Tcal={3:0000} Filt={4} Air={5} MZero={6}",
                               co2SensorVersion, co2Zero, co2Span, co2Temp, co2Filter, co2CalAir, co2ManualZero).PadRight(139))
      Case Command.TEST_CO2_AUTO_CAL_DISABLED
        Answer(cmd, {If(co2AutoCalDisabled, ACK, NAK)})
      Case Command.READ_CO2_EXTENDED_VALUES
        Answer(cmd)
        ' With the initial values this is "R 00400   A 00420   T 00022", 27 characters padded to
        ' 37.
        SendText(String.Format("R {0:00000}   A {1:00000}   T {2:00000}", co2CalAir, co2, ambTemp).PadRight(37))
      Case Command.ADD_CO2_CAL_RECORD
        Dim record As New List(Of Byte)(p)
        ' The tests since the last record go in one byte, capped at 255.
        record.Add(CByte(Math.Min(255, totalTests - testsAtLastCal)))
        testsAtLastCal = totalTests
        co2CalRecords.Add(record.ToArray())
        If co2CalRecords.Count > 10 Then co2CalRecords.RemoveAt(0)
        Answer(cmd)
      Case Command.GET_CO2_CAL_RECORDS
        ' Ten slots of 11 bytes, with unused ones left zero; the count byte comes first.
        Dim records(109) As Byte
        For i As Integer = 0 To co2CalRecords.Count - 1
          Array.Copy(co2CalRecords(i), 0, records, i * 11, 11)
        Next
        Answer(cmd, {CByte(co2CalRecords.Count)}, records)
      Case Command.RESET_CO2_CAL_RECORDS
        co2CalRecords.Clear()
        Answer(cmd)
    End Select
  End Sub

End Class
