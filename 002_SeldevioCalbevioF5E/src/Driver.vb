Imports System.Text
Imports Seldevio.FTDI232
Imports Seldevio.FTDI232.FTDI232Driver

Public Class Driver

  ''' <summary>
  ''' Signature of the adviseDriverError event. Response passes itself as sender, with a short text
  ''' saying either that a reply echoed the wrong command or that no valid reply arrived in time.
  ''' </summary>
  Public Delegate Sub DriverErrorHandler(ByVal sender As Object, ByVal message As String)

  ''' <summary>
  ''' CheckFWUpgradeResult converts the loader's digit 0–5 straight into this type by value, so the
  ''' first six members must keep their numbers. It returns ERROR_OK for the success pattern and
  ''' ERROR_UNKNOWN for anything it cannot read.
  ''' </summary>
  Public Enum FW_LOAD_ERRORS
    ERROR_NO_MAIN = 0
    ERROR_CHECKSUM = 1
    ERROR_READING = 2
    ERROR_SYNC_MISSING = 3
    ERROR_INCOMPLETE = 4
    ERROR_OK = 5
    ERROR_UNKNOWN = 6
    ERROR_TIMEOUT = 7
  End Enum

  ''' <summary>
  ''' Each value equals its bit rate, and Open hands the chosen value unchanged to the driver's
  ''' SetBaudRate. LCDStartProgram and LCDEndProgram change the rate using the driver's own
  ''' enumeration instead.
  ''' </summary>
  Public Enum BAUD_RATE
    FT_BAUD_300 = 300
    FT_BAUD_600 = 600
    FT_BAUD_1200 = 1200
    FT_BAUD_2400 = 2400
    FT_BAUD_4800 = 4800
    FT_BAUD_9600 = 9600
    FT_BAUD_14400 = 14400
    FT_BAUD_19200 = 19200
    FT_BAUD_38400 = 38400
    FT_BAUD_57600 = 57600
    FT_BAUD_115200 = 115200
    FT_BAUD_230400 = 230400
    FT_BAUD_460800 = 460800
    FT_BAUD_921600 = 921600
  End Enum

  ''' <summary>
  ''' SetSolenoids sends the chosen value as one byte, followed by a separate on/off byte. Each
  ''' value is a single bit, so all four fit in that byte.
  ''' </summary>
  Public Enum SOLENOIDS
    SOL_OIL1_ON = 1
    SOL_OIL1_OFF = 2
    SOL_OIL2_ON = 4
    SOL_OIL2_OFF = 8
  End Enum

  '**********************************************************************************************************
  '**********************************************************************************************************
  ' Private Section
  '**********************************************************************************************************
  '**********************************************************************************************************
  Private Const DEVICE_DESCRIPTION As String = "F6000 Safe Air Tester"
  ''' <summary>
  ''' Response measures its timeout from the moment it is called, and that one timeout covers the
  ''' CTS wait, every resend and the read. The short queries that pass this value therefore get 50
  ''' ms for the whole exchange, retries included.
  ''' </summary>
  Private Const LONG_TIMEOUT_MS As Integer = 50
  ''' <summary>
  ''' Response sends while its counter is still at or above zero, so 3 allows up to four
  ''' transmissions, all inside the single timeout. Once those are used up it only keeps waiting for
  ''' late bytes.
  ''' </summary>
  Private Const NUM_RETRIES As Integer = 3

  ''' <summary>
  ''' First byte of every command frame and part of its checksum. LCDEndProgram also sends a run of
  ''' 55 of these bytes, and the loader sequences in the upgrade methods are built from it.
  ''' </summary>
  Private Const DLE As Integer = &H1B
  ''' <summary>
  ''' Appears only inside loader byte sequences: in EnterFWUpgradeMode's second start pattern and in
  ''' the failure pattern that CheckFWUpgradeResult decodes.
  ''' </summary>
  Private Const NAK As Integer = &H15
  ''' <summary>
  ''' Response accepts a reply only if it begins with this byte, or, for over-long reads, at the
  ''' position where the command echo is found. TestMMC, ResetCozirSensor and
  ''' CheckCO2AutoCalDisabled also expect it as the third reply byte to report a positive outcome.
  ''' </summary>
  Private Const ACK As Integer = 6

  ''' <summary>
  ''' The members have no explicit values, so each one's position is the code sent on the wire,
  ''' starting with CMD_FW_UPGRADE at 0. Inserting, removing or reordering a member changes every
  ''' later code.
  ''' </summary>
  Private Enum F5E_CMD_IDS
    ''' <summary>
    ''' Response's over-long-reply scan looks for the request's code as the byte after the reply
    ''' start. WriteOnlineConfig, LogoDoProgram and LCDDoProgram also require it as the second reply
    ''' byte, so each code must match what the device echoes.
    ''' </summary>
    CMD_FW_UPGRADE
    CMD_GET_SW_VER
    CMD_GET_HW_VER
    CMD_SET_PC_CONTROL
    CMD_SET_PC_SCREEN
    CMD_SET_PC_TEXT
    CMD_SET_PC_MACRO
    CMD_SET_SENSOR_POWER
    CMD_GET_SENSOR_READINGS
    CMD_SET_DEWPOINT_CAL
    CMD_GET_DEWPOINT_AVERAGE
    CMD_SET_FLOW_CAL
    CMD_GET_FLOW_AVERAGE
    CMD_SET_CO_CAL
    CMD_GET_CO_AVERAGE
    CMD_SET_CO2_CAL
    CMD_SET_CAL_DEFAULTS
    CMD_SET_PORT_CAL
    CMD_SET_FAN
    CMD_SET_SOLENOIDS
    CMD_SET_RELAY
    CMD_SET_DATETIME
    CMD_SET_CALDATE
    CMD_GET_CALDATE
    CMD_GET_TOTAL_TESTS
    CMD_RESET_TOTAL_TESTS
    CMD_GET_NUM_TESTS_STORED
    CMD_GET_TEST_DATE_TIME
    CMD_GET_TEST_DETAILS
    CMD_GET_TEST_LOGO
    CMD_LOGO_START_WRITE
    CMD_LOGO_CONTINUE_WRITE
    CMD_SET_ALLOWED_STANDARDS
    CMD_GET_ALLOWED_STANDARDS
    CMD_SET_HW_VERSION
    CMD_GET_HW_VERSION
    CMD_SET_SERIAL
    CMD_GET_SERIAL
    CMD_LCD_START_PROG
    CMD_LCD_END_PROG
    CMD_LCD_DO_PROG
    CMD_LCD_START_RAW_PROG
    CMD_RESET
    CMD_ONLINE_OPTIONS_WRITE
    CMD_ONLINE_OPTIONS_READ
    CMD_TEST_MMC
    CMD_RTCC_CAL_ON
    CMD_RTCC_CAL_OFF
    CMD_RTCC_CAL_SET
    CMD_RESET_CO2_SENSOR
    CMD_SET_DEWPOINT_EXTENDED
    CMD_GET_DEWPOINT_EXTENDED
    CMD_SET_CO2_CAL_AIR
    CMD_SET_DEWPOINT_IS_AT_PRESSURE
    CMD_GET_DEWPOINT_IS_AT_PRESSURE
    CMD_GET_COZIR_INFO
    CMD_TEST_CO2_AUTO_CAL_DISABLED
    CMD_SET_CO2_CAL_FINE
    CMD_SET_CO2_FILTER
    CMD_SET_CO2_MANUAL_ZERO
    CMD_GET_CO2_RAW
    CMD_GET_CALIBRATION_PARAMETERS
    CMD_ADD_CO2_CAL_RECORD
    CMD_GET_CO2_CAL_RECORDS
    CMD_RESET_CO2_CAL_RECORDS
    CMD_READ_CO2_EXTENDED_VALUES
    CMD_SET_CO2_ZERO
    CMD_SET_CO2_SPAN
    CMD_SET_CO2_TEMP
  End Enum

  ''' <summary>
  ''' Raised only from Response, synchronously on the calling thread, after a request has failed.
  ''' The failing method still returns its own failure value.
  ''' </summary>
  Public Event adviseDriverError As DriverErrorHandler

  ''' <summary>
  ''' Created in the constructor and used for all I/O; Open configures it and Close closes it.
  ''' </summary>
  Private usbDriver As FTDI232Driver

  ''' <summary>
  ''' Holds major*100+minor from ReadFWVersion and is 0 until then, or after a failed read. At 0,
  ''' ReadSensorValues, GetTestValues, GetCO2CalRecords and the online-config methods use their
  ''' oldest layouts.
  ''' </summary>
  Private fwVer As Integer
  ''' <summary>
  ''' Set by ReadHWVersion or by a successful SetHWVer, using the same major*100+minor encoding. A
  ''' value of 400 or more switches LCDStartProgram, LCDEndProgram and LCDDoProgram to the
  ''' high-speed block protocol.
  ''' </summary>
  Private hwVer As Integer
  ''' <summary>
  ''' Holds 1 or 2 after EnterFWUpgradeMode sees the matching loader sequence, and 0 before that.
  ''' ProgramBytes chooses its handshake from it and returns False when it is neither 1 nor 2.
  ''' </summary>
  Private fwUpgradeSequenceUsed As Integer

  ''' <summary>
  ''' Serial numbers of matching, unclaimed devices in discovery order. A position in this list is
  ''' the devNum that Open and GetUSBSerialNumber take, and NumDevices rebuilds the list on each
  ''' read.
  ''' </summary>
  Private devList As New ArrayList(1)

  ' saved on Open, also used to remove the port from the used list on the close
  Private openSerialNumber As String = ""
  ''' <summary>
  ''' Shared by every Driver in the process and always touched inside SyncLock on itself. Open adds
  ''' a serial, Close removes it, and FindDevices leaves out any serial found here.
  ''' </summary>
  Private Shared usbSerialNumbersInUse As New ArrayList(1)

  ''' <summary>
  ''' Maps a device index from the last enumeration to its serial number. An index at or past the
  ''' end of the list raises the exception from InvalidDeviceNumber, and the unsigned parameter type
  ''' rules out negative values.
  ''' </summary>
  Private Function GetUSBSerialNumber(ByVal devNum As UInt32) As String
    If devNum >= devList.Count Then
      InvalidDeviceNumber()
    End If
    Return CStr(devList(CInt(devNum)))
  End Function

  '************************************************************
  ' Send a command to the device
  '************************************************************
  Private Function SendCommand(ByVal command As F5E_CMD_IDS, ByVal bytes() As Byte) As Boolean
    ' Frames a command as DLE, the command code, the payload bytes and a checksum, then writes it
    ' in one call. The checksum is the low 8 bits of the sum of all earlier bytes. For
    ' CMD_GET_SW_VER (code 1) with no payload the frame is 1B 01 1C, since 27 + 1 = 28. Returns
    ' the driver's write result, or False without writing when the port is not open.
    Dim ftBuffer As Byte()
    Dim index As Byte = 0
    Dim i As Integer

    If usbDriver.IsOpen Then
      If bytes IsNot Nothing Then
        ' ReDim takes the upper bound, so this gives payload length + 3 slots: two header bytes,
        ' the payload and the checksum.
        ReDim ftBuffer(bytes.Length + 2)

        ftBuffer(0) = DLE
        ftBuffer(1) = CByte(command)
        ' The header sum is added without masking. It stays within a byte because DLE (27) plus
        ' the highest code in F5E_CMD_IDS (68) is 95.
        index = ftBuffer(0)
        index += ftBuffer(1)

        For i = 0 To bytes.Length - 1
          ftBuffer(i + 2) = bytes(i)
          ' Masking to 8 bits keeps the running sum within a byte. For example,
          ' CMD_SET_SENSOR_POWER (code 7) with payload 01 gives 27 + 7 + 1 = 35, so the frame is
          ' 1B 07 01 23.
          index = CByte((index + CInt(bytes(i))) And &HFF)
        Next
        ' After the loop, i equals the payload length, so i + 2 is the last slot. An empty,
        ' non-Nothing payload leaves i at 0 and yields the same 3-byte frame as Nothing.
        ftBuffer(i + 2) = index
      Else
        ' With no payload the frame is just the two header bytes and the checksum.
        ReDim ftBuffer(2)
        ftBuffer(0) = DLE
        ftBuffer(1) = CByte(command)
        index = ftBuffer(0)
        index += ftBuffer(1)
        ftBuffer(2) = index
      End If
      Return usbDriver.WriteBytes(ftBuffer, ftBuffer.Length)
    End If
    Return False

  End Function

  ''' <summary>
  ''' Only reports whether the driver says the port is open; Open uses it as its final check.
  ''' </summary>
  Private Function OpenPort() As Boolean
    Return usbDriver.IsOpen
  End Function

  ''' <summary>
  ''' Throws a plain Exception. Open and GetUSBSerialNumber call it for an index outside the last
  ''' enumeration.
  ''' </summary>
  Private Sub InvalidDeviceNumber()
    Throw New Exception("Invalid device number")
  End Sub

  ''' <summary>
  ''' Appends to devList the serial number of each connected device whose description equals
  ''' DEVICE_DESCRIPTION and whose serial is not claimed. It does not clear the list; NumDevices
  ''' does that first. A failed device count leaves the list as it was, and the method returns True
  ''' whenever it returns.
  ''' </summary>
  Private Function FindDevices() As Boolean
    Dim ftStatus As Seldevio.FTDI232.FTDI232Driver.FT_STATUS = Seldevio.FTDI232.FTDI232Driver.FT_STATUS.FT_OTHER_ERROR
    Dim numDevs As UInt32
    Dim i As Short
    Dim s As String

    ftStatus = Seldevio.FTDI232.FTDI232Driver.NumberOfDevices(numDevs)
    ' The description is queried for every device, and the serial number only for matches; devices
    ' with any other description are skipped.
    If (ftStatus = Seldevio.FTDI232.FTDI232Driver.FT_STATUS.FT_OK) AndAlso (numDevs > 0) Then
      i = 0
      While (i < numDevs)
        ftStatus = Seldevio.FTDI232.FTDI232Driver.DeviceInfo(CUInt(i), s, Seldevio.FTDI232.FTDI232Driver.DEVICE_INFO.DESCRIPTION)
        If (ftStatus = Seldevio.FTDI232.FTDI232Driver.FT_STATUS.FT_OK) AndAlso (s = DEVICE_DESCRIPTION) Then
          ftStatus = Seldevio.FTDI232.FTDI232Driver.DeviceInfo(CUInt(i), s, Seldevio.FTDI232.FTDI232Driver.DEVICE_INFO.SERIAL_NUMBER)
          ' The in-use check runs under the same lock that Open and Close use, so a serial claimed
          ' by another instance is left out of this instance's list.
          SyncLock usbSerialNumbersInUse
            If (ftStatus = Seldevio.FTDI232.FTDI232Driver.FT_STATUS.FT_OK) AndAlso Not usbSerialNumbersInUse.Contains(s) Then
              devList.Add(s)
            End If
          End SyncLock
        End If
        ' i is a Short loop counter, stepped by hand.
        i = CShort(i + 1)
      End While
    End If
    Return True
  End Function

  '************************************************************
  ' Send a command and wait for an acknowledged (ie. 06)
  ' In many cases we then read the returned data - the
  ' expected data is the ACK + <num_return_bytes> bytes
  ' Returns as soon as the ack is received
  '************************************************************
  Private Function Response(ByVal minLength As Integer, ByVal maxLength As Integer,
                            ByVal command As F5E_CMD_IDS, ByRef bytes() As Byte,
                            ByVal byteWrite() As Byte, ByVal timeoutMS As Integer, ByVal numRetries As Integer) As Boolean
    ' Sends one command and collects its reply. minLength and maxLength give the expected reply
    ' size, and every caller in this class sets them equal. bytes must hold at least minLength
    ' entries and receives the reply from its ACK onward; byteWrite is the payload or Nothing. One
    ' deadline covers the CTS wait, up to numRetries + 1 sends and the reads. On failure bytes is
    ' not written, adviseDriverError is raised and the result is False.
    Dim ret As Boolean = False
    Dim retriesLeft As Integer
    ' The buffer holds at least 55 bytes, or maxLength + 2, so a read slightly longer than
    ' expected, with leading junk, still fits in one go and can be scanned.
    Dim ftBuffer(Math.Max(55, maxLength + 2) - 1) As Byte
    Dim datalen As UInt32 = 0
    ' The deadline is fixed once here; the retries below share it instead of each getting a full
    ' timeout.
    Dim timeout As Date = System.DateTime.Now.AddMilliseconds(timeoutMS)
    Dim index As Integer = 0

    retriesLeft = numRetries

    ' Only proceed if the CTS signal is set - means F5e is ready
    While usbDriver.GetCTS() = False
      Threading.Thread.Sleep(10)
      ' If CTS stays low past the deadline, this exits and the send loop below never starts. The
      ' call then fails with the "repeated attempts" message without anything having been sent.
      If System.DateTime.Now > timeout Then
        Exit While
      End If
    End While

    ' Each pass assumes success, sends again while retries remain, waits for minLength bytes and
    ' then decides. A failed pass loops back until the deadline.
    Do While ret = False AndAlso System.DateTime.Now < timeout

      ret = True
      If retriesLeft >= 0 Then
        retriesLeft -= 1
        ' Purging first discards bytes left from earlier exchanges, so the length test and ACK
        ' check below see only the reply to this send.
        usbDriver.PurgeIO(FTDI232Driver.PURGE.SendAndReceiveBuffers)
        SendCommand(command, byteWrite)
      End If

      ' Polls every 10 ms instead of blocking, so the deadline is respected.
      While usbDriver.NumInBytes < minLength AndAlso System.DateTime.Now < timeout
        Threading.Thread.Sleep(10)
      End While

      If usbDriver.NumInBytes >= minLength Then
        ' Reads everything waiting into ftBuffer; datalen can exceed minLength if extra bytes
        ' arrived.
        datalen = usbDriver.ReadBytes(ftBuffer)
        ' A read no longer than maxLength is taken as the reply starting at offset 0, and is
        ' accepted only if its first byte is ACK.
        If (datalen <= maxLength) Then
          'This works if the length of response is fixed. 
          'First Response should be ACK for all case.
          index = 0
          ret = (ftBuffer(0) = ACK)
        Else
          ' For a read longer than maxLength, the code searches for the first offset whose
          ' following byte equals the command code and treats that offset as the reply start; the
          ' byte at that offset is not checked for ACK. For example, with maxLength 4, command 1
          ' and bytes 00 00 06 01 xx yy, offsets 0 and 1 fail and offset 2 is chosen.
          ret = False
          index = 0
          ' The bound keeps a full minLength reply inside the data read, so the fixed-length copy
          ' below stays within datalen.
          While index + minLength <= datalen
            If ftBuffer(index + 1) <> command Then
              index += 1
            Else
              ret = True
              Exit While
            End If
          End While
          If Not ret Then
            ' -1 marks a reply that never echoed the command. It is reported as "Wrong Command
            ' Received" only if no later pass within the deadline reads a reply, because any later
            ' read resets index to 0.
            index = -1
          End If

        End If
      Else
        ' Too few bytes by the deadline also counts as failure for this pass.
        ret = False
      End If

    Loop

    ' Failure leaves the caller's array untouched; only the event text tells which of the two
    ' failure kinds occurred.
    If index = -1 OrElse Not ret Then
      If index = -1 Then
        RaiseEvent adviseDriverError(Me, "Wrong Command Received")
      Else
        RaiseEvent adviseDriverError(Me, "USB comms error - invalid after repeated attempts")
      End If

    Else
      ' With equal limits, exactly minLength bytes are copied from the reply start. Otherwise the
      ' whole read is copied, and the array must be large enough for it.
      If minLength = maxLength Then
        For i As Integer = 0 To minLength - 1
          bytes(i) = ftBuffer(i + index)
        Next
      Else
        For i As Integer = 0 To CInt(datalen) - 1
          bytes(i) = ftBuffer(i + index)
        Next
      End If
    End If
    Return ret
  End Function

  ' Return the number of devices connected to us
  Public ReadOnly Property NumDevices() As UInteger
    Get
      ' Reading this property re-enumerates: devList is cleared and rebuilt, so indexes from an
      ' earlier read may now point to a different device. Open needs at least one read first,
      ' because it indexes devList. Any exception during enumeration yields 0.
      Try
        Dim i As UInt32
        devList.Clear()
        FindDevices()
        i = CUInt(devList.Count)
        Return i
      Catch
        Return 0
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Only creates the driver object; no device is opened until Open.
  ''' </summary>
  Public Sub New()
    usbDriver = New FTDI232Driver
  End Sub

  ''' <summary>
  ''' Releases this instance's claim in the shared serial list if the object is collected without
  ''' Close having been called.
  ''' </summary>
  Protected Overrides Sub Finalize()
    Me.Close()
    MyBase.Finalize()
  End Sub

  '***********************************************************
  '* Close the port if we still have it open. Allows another thread
  '* or process to open it
  '***********************************************************
  Public Sub Close()
    ' Does nothing unless this instance claimed a serial in Open. Otherwise it closes the port,
    ' drops the serial from the shared list so FindDevices in any instance lists it again, and
    ' clears openSerialNumber so a second call has no effect.
    If openSerialNumber <> "" Then
      If usbDriver.IsOpen Then
        usbDriver.Close()
      End If
      SyncLock usbSerialNumbersInUse
        usbSerialNumbersInUse.Remove(openSerialNumber)
      End SyncLock
      openSerialNumber = ""
    End If
  End Sub

  ''' <summary>
  ''' devNum indexes the list from the last NumDevices read, and an index past its end throws. The
  ''' serial is claimed in the shared list before the port is opened and stays claimed, even if
  ''' opening fails, until Close. The port is then set to 8 data bits, 1 stop bit, no parity,
  ''' 64-byte USB transfers, and read and write timeouts of 3000.
  ''' </summary>
  Public Function Open(ByVal devNum As UInteger, ByVal baud As BAUD_RATE) As Boolean
    If CULng(devNum) >= devList.Count Then
      InvalidDeviceNumber()
    End If
    ' This is also the value UsbSerialNumber returns.
    openSerialNumber = CStr(devList(CInt(devNum)))
    SyncLock usbSerialNumbersInUse
      usbSerialNumbersInUse.Add(openSerialNumber)
    End SyncLock

    ' open port
    Open = False
    Open = usbDriver.Open(openSerialNumber, DEVICE_INFO.SERIAL_NUMBER)
    ' The steps are combined with And rather than AndAlso, so every setup call runs even after one
    ' fails; the result is True only if all of them succeeded.
    Open = Open And usbDriver.SetBaudRate(baud)
    Open = Open And usbDriver.SetDataCharacteristics(WORD_LENGTH.FT_BITS_8, STOP_BITS.FT_STOP_BITS_1, PARITY.FT_PARITY_NONE)
    Open = Open And usbDriver.SetUSBParameters(64, 64)
    Open = Open And usbDriver.SetTimeouts(3000, 3000)
    Open = Open And OpenPort()

  End Function

  ''' <summary>
  ''' Puts the device's loader into programming mode and announces the image size. It listens for
  ''' one of two loader byte sequences, then completes the matching handshake: a '+' prompt for the
  ''' first sequence, CTS for the second. It then sends a 15-byte header holding fileSize as eight
  ''' uppercase hex digits, and sets done from whether the reply up to '=' ends in ACK, 0, ACK, '='.
  ''' The sequence seen is stored in fwUpgradeSequenceUsed for ProgramBytes, and all waits share one
  ''' deadline.
  ''' </summary>
  Public Function EnterFWUpgradeMode(ByVal fileSize As Long, ByVal timeoutMS As Integer) As Boolean
    Dim buff(14) As Byte
    Dim fwBytes(499) As Byte
    Dim numBytes As UInt32 = 0
    Dim timeout As Date = System.DateTime.Now.AddMilliseconds(timeoutMS)
    Dim ok, done As Boolean
    Dim rx As String
    Dim filesize_LSW As Long = fileSize

    'Also sends only ACK , Enter Loader App Mode (for non loader, CMD ID increments version numbe)
    Dim fwUpgradeSequence1 As String = ChrW(DLE) & ChrW(DLE) & ChrW(ACK) & ChrW(DLE) & ChrW(DLE) & ChrW(NAK) & ChrW(DLE) & ChrW(DLE)
    Dim fwUpgradeSequence2 As String = ChrW(DLE) & ChrW(DLE) & ChrW(ACK) & ChrW(DLE) & ChrW(2) & ChrW(NAK) & ChrW(DLE) & ChrW(DLE)
    buff(0) = &H3A                    'start character
    buff(1) = ACK
    buff(2) = ACK
    buff(3) = DLE
    buff(4) = ACK
    buff(5) = DLE
    ' The size is written from its lowest nibble backwards into slots 13 down to 6, giving eight
    ' ASCII hex digits; fileSize &H1A2B becomes "00001A2B". Bits above the 32nd are not sent.
    buff(13) = AsHexChar(filesize_LSW)
    filesize_LSW >>= 4
    buff(12) = AsHexChar(filesize_LSW)
    filesize_LSW >>= 4
    buff(11) = AsHexChar(filesize_LSW)
    filesize_LSW >>= 4
    buff(10) = AsHexChar(filesize_LSW)
    filesize_LSW >>= 4
    buff(9) = AsHexChar(filesize_LSW)
    filesize_LSW >>= 4
    buff(8) = AsHexChar(filesize_LSW)
    filesize_LSW >>= 4
    buff(7) = AsHexChar(filesize_LSW)
    filesize_LSW >>= 4
    buff(6) = AsHexChar(filesize_LSW)
    filesize_LSW >>= 4

    buff(14) = 10                     ' terminator
    done = False
    ' Input is purged before listening, so only loader output sent after this call counts.
    usbDriver.PurgeIO(FTDI232Driver.PURGE.SendAndReceiveBuffers)

    rx = ""
    Dim reply As String
    Dim idx As Integer
    Dim replyEnd() As Char
    ' Bytes from every poll are appended to rx, so a sequence split across two reads still
    ' matches. rx is never cleared, so after a failed handshake the next pass re-enters it with
    ' whatever time remains.
    While Not done AndAlso System.DateTime.Now < timeout
      Threading.Thread.Sleep(10)
      numBytes = usbDriver.ReadBytes(fwBytes)
      For idx = 0 To CInt(numBytes) - 1
        rx &= ChrW(fwBytes(idx))
      Next
      ' Purging here drops anything received after the sequence, so the '+' wait below sees only
      ' fresh output.
      If rx.Contains(fwUpgradeSequence1) OrElse rx.Contains(fwUpgradeSequence2) Then
        usbDriver.PurgeIO(FTDI232Driver.PURGE.SendAndReceiveBuffers)
        ok = False
        reply = ""
        ' If both sequences are in rx, the first one wins because it is tested first.
        If rx.Contains(fwUpgradeSequence1) Then
          fwUpgradeSequenceUsed = 1
          While Not ok AndAlso System.DateTime.Now < timeout
            numBytes = usbDriver.ReadBytes(fwBytes)
            If numBytes > 0 Then
              'maybe this can be handled faster
              For idx = 0 To CInt(numBytes) - 1             ' must examine response char by char
                reply &= ChrW(fwBytes(idx))            'convert byte to char
                ' reply starts empty for each handshake, and the wait ends on the first '+'.
                If reply.Contains("+") Then              'have we received the + response from loader app
                  ok = True
                  Exit For
                End If
              Next
            End If
          End While
        ElseIf rx.Contains(fwUpgradeSequence2) Then
          fwUpgradeSequenceUsed = 2
          ' For the second sequence, CTS going high is the signal to continue; it is polled every
          ' 10 ms.
          While (usbDriver.GetCTS = False) AndAlso (System.DateTime.Now < timeout)
            Threading.Thread.Sleep(10)
          End While
        End If
        ' Only a completed handshake leads to sending the header; otherwise the outer loop keeps
        ' polling until the deadline.
        If (fwUpgradeSequenceUsed = 1 AndAlso ok) OrElse (fwUpgradeSequenceUsed = 2 AndAlso usbDriver.GetCTS) Then
          usbDriver.PurgeIO(FTDI232Driver.PURGE.SendAndReceiveBuffers)
          ' done takes the write result, so a failed write sends the loop round again.
          done = usbDriver.WriteBytes(buff, 15)        'and send the programming string
          If done Then
            ok = False
            reply = ""                                 'now see if we get a response
            While Not ok AndAlso System.DateTime.Now < timeout
              numBytes = usbDriver.ReadBytes(fwBytes)
              If numBytes > 0 Then
                For idx = 0 To CInt(numBytes) - 1
                  reply &= ChrW(fwBytes(idx))            'convert byte to char
                  ' 61 is '=' in ASCII.
                  If fwBytes(idx) = 61 Then              'have we received the = terminator from loader app
                    ok = True
                    Exit For
                  End If
                Next
              End If
            End While
            ' '+' and '_' are removed before the check, so such characters arriving ahead of or
            ' among the status bytes do not shift the four-character tail being compared.
            If ok Then
              reply = reply.Replace("+", "")
              reply = reply.Replace("_", "")
              idx = reply.Length
              replyEnd = reply.ToCharArray(idx - 4, 4)
              done = ((replyEnd(0) = ChrW(ACK)) AndAlso (replyEnd(1) = ChrW(0)) AndAlso (replyEnd(2) = ChrW(ACK)) AndAlso (replyEnd(3) = "="c))
              ' The loop ends here whether or not the tail matched; done carries the result of the
              ' match.
              Exit While
            End If
          End If
        End If
      End If
    End While
    Return done
  End Function

  ''' <summary>
  ''' Reads loader output until a '-' byte or the deadline, removes '+' and '_', and decodes the
  ''' last six characters. DLE DLE ACK ACK DLE '-' gives ERROR_OK. DLE DLE NAK d DLE '-', with digit
  ''' d from '0' to '5', gives the member whose value is d, so '1' gives ERROR_CHECKSUM. Any other
  ''' tail, or no '-' in time, gives ERROR_UNKNOWN.
  ''' </summary>
  Public Function CheckFWUpgradeResult(ByVal timeoutMS As Integer) As FW_LOAD_ERRORS
    Dim fwBytes(999) As Byte
    Dim numBytes As UInt32 = 0
    Dim startTime As Date = System.DateTime.Now
    Dim timeout As Date = System.DateTime.Now.AddMilliseconds(timeoutMS)
    Dim done As Boolean
    Dim errorCode As Integer
    Dim result As FW_LOAD_ERRORS = FW_LOAD_ERRORS.ERROR_UNKNOWN
    done = False
    Dim rx As String = ""
    Dim idx As Integer
    While Not done AndAlso System.DateTime.Now < timeout
      numBytes = usbDriver.ReadBytes(fwBytes)
      If numBytes > 0 Then
        For idx = 0 To CInt(numBytes) - 1
          rx &= ChrW(fwBytes(idx))            'convert byte to char
          ' 45 is '-' in ASCII and marks the end of the status.
          If fwBytes(idx) = 45 Then              'have we received the - terminator from loader app
            done = True
            Exit For
          End If
        Next
      End If
    End While
    Dim resultChars() As Char
    If done Then
      rx = rx.Replace("+", "")
      rx = rx.Replace("_", "")
      idx = rx.Length
      resultChars = rx.ToCharArray(idx - 6, 6)
      If resultChars(0) = ChrW(DLE) AndAlso resultChars(1) = ChrW(DLE) AndAlso resultChars(2) = ChrW(ACK) AndAlso resultChars(3) = ChrW(ACK) AndAlso resultChars(4) = ChrW(DLE) AndAlso resultChars(5) = "-"c Then
        result = FW_LOAD_ERRORS.ERROR_OK
      ElseIf resultChars(0) = ChrW(DLE) AndAlso resultChars(1) = ChrW(DLE) AndAlso resultChars(2) = ChrW(NAK) AndAlso resultChars(4) = ChrW(DLE) AndAlso resultChars(5) = "-"c Then
        ' Subtracting 48, the code of '0', turns the digit character into its value. A non-digit
        ' lands outside 0–5 and leaves ERROR_UNKNOWN.
        errorCode = AscW(resultChars(3)) - 48
        If errorCode >= 0 AndAlso errorCode <= 5 Then
          result = CType(errorCode, FW_LOAD_ERRORS)
        End If
      End If
      Return result
    End If
    Return FW_LOAD_ERRORS.ERROR_UNKNOWN
  End Function

  ''' <summary>
  ''' Turns the low 4 bits of num into an uppercase ASCII hex digit; higher bits are ignored. 11
  ''' gives 11 - 10 + 65 = 66, which is 'B'; 7 gives 7 + 48 = 55, which is '7'.
  ''' </summary>
  Private Function AsHexChar(ByVal num As Long) As Byte
    Dim rt As Byte = CByte(num And &HF)
    If rt > 9 Then
      rt -= 10
      rt += CByte(AscW("A"))
    Else
      rt += CByte(AscW("0"))
    End If
    Return rt
  End Function

  ''' <summary>
  ''' Sends one block of upgrade data after EnterFWUpgradeMode and checks the loader's echo. With
  ''' the first sequence it waits for a '+' prompt, with the second for CTS; it then writes numBytes
  ''' bytes and reads back up to a line feed. The call succeeds when the echo, with '+' and '_'
  ''' removed, equals the block as text. One deadline covers the whole exchange.
  ''' </summary>
  Public Function ProgramBytes(ByRef bytes() As Byte, ByVal numBytes As Integer, ByVal timeoutMS As Integer) As Boolean
    Dim ok As Boolean = True
    Dim fwBytes(499) As Byte
    Dim timeout As Date = System.DateTime.Now.AddMilliseconds(timeoutMS)
    Dim done As Boolean

    ' This is the expected echo: the first numBytes bytes decoded as UTF-8, with trailing NUL
    ' characters removed so that zero padding at the end of a buffer plays no part in the
    ' comparison.
    Dim programStr As String = Encoding.UTF8.GetString(bytes, 0, numBytes).TrimEnd(Chr(0))

    If usbDriver.IsOpen AndAlso bytes IsNot Nothing Then

      If fwUpgradeSequenceUsed = 1 Then
        If ok Then
          usbDriver.PurgeIO(FTDI232Driver.PURGE.SendAndReceiveBuffers)
          done = False
          Dim rx As String = ""
          ' Each read is appended to rx, and the wait ends on the loader's first '+' prompt.
          While Not done AndAlso System.DateTime.Now < timeout
            Dim numBytesReturned As UInt32 = usbDriver.ReadBytes(fwBytes)
            If numBytesReturned > 0 Then
              For idx As Integer = 0 To numBytesReturned - 1                 ' must examine response char by char
                rx &= ChrW(fwBytes(idx))            'convert byte to char
                If rx.Contains("+") Then              'have we received the + response from loader app
                  done = True
                  Exit For
                End If
              Next
            End If
          End While
          If done Then
            ' Purging after the prompt means the echo read below starts with bytes sent in reply
            ' to this block.
            usbDriver.PurgeIO(FTDI232Driver.PURGE.SendAndReceiveBuffers)
            ok = usbDriver.WriteBytes(bytes, numBytes)       'and send the programming string
            If ok Then
              done = False
              rx = ""                                 'now see if we get a response
              ' rx was reset just above, so it collects only the echo, up to and including the
              ' first line feed.
              While Not done AndAlso System.DateTime.Now < timeout
                Dim numBytesReturned As UInt32 = usbDriver.ReadBytes(fwBytes)
                If numBytesReturned > 0 Then
                  For idx As Integer = 0 To numBytesReturned - 1
                    rx &= ChrW(fwBytes(idx))            'convert byte to char
                    If fwBytes(idx) = &HA Then              'have we received the line feed from loader app
                      done = True
                      Exit For
                    End If
                  Next
                End If
              End While
              ' If no line feed arrives before the deadline, rx is compared exactly as received.
              If done Then
                rx = rx.Replace("+", "")
                rx = rx.Replace("_", "")
              End If
              ' rx ends with the line feed it stopped on, so a match requires the block, after
              ' trimming, to end with a line feed as well.
              If rx <> programStr Then
                ok = False
              End If

            End If
          Else
            ok = False
          End If

        End If
      ElseIf fwUpgradeSequenceUsed = 2 Then
        usbDriver.PurgeIO(FTDI232Driver.PURGE.SendAndReceiveBuffers)
        done = False
        Dim rx As String = ""

        ' Waits for CTS without pausing between checks. If CTS never rises by the deadline, the
        ' block is not sent and the call fails.
        While (usbDriver.GetCTS = False) AndAlso (System.DateTime.Now < timeout)
        End While
        If (usbDriver.GetCTS) Then
          ' A 10 ms pause after CTS rises comes before the purge and the write.
          Threading.Thread.Sleep(10)
          usbDriver.PurgeIO(FTDI232Driver.PURGE.SendAndReceiveBuffers)
          ok = usbDriver.WriteBytes(bytes, numBytes)       'and send the programming string
          If ok Then
            done = False
            rx = ""                                 'now see if we get a response

            While Not done AndAlso System.DateTime.Now < timeout
              ' Reads only when bytes are waiting and otherwise sleeps 10 ms, so this loop does
              ' not spin while the loader works.
              If usbDriver.NumInBytes > 0 Then
                Dim numBytesReturned As UInt32 = usbDriver.ReadBytes(fwBytes)
                If numBytesReturned > 0 Then
                  For idx As Integer = 0 To numBytesReturned - 1
                    rx &= ChrW(fwBytes(idx))            'convert byte to char
                    If fwBytes(idx) = &HA Then              'have we received the line feed from loader app
                      done = True
                      Exit For
                    End If
                  Next
                End If
              Else
                Threading.Thread.Sleep(10)
              End If
            End While
            If done Then
              rx = rx.Replace("+", "")
              rx = rx.Replace("_", "")
            End If
            If rx <> programStr Then
              ok = False
            End If

          End If
        Else
          ok = False
        End If
      Else
        ' With no recorded sequence, nothing is sent.
        Return False
      End If
    Else
      ok = False
    End If

    Return ok
  End Function


  ''' <summary>
  ''' Sends a command with no payload. As with the other setters that pass 2, 2, success means a
  ''' two-byte reply starting with ACK arrived within 1 s; the 4-byte array receives only those two
  ''' bytes.
  ''' </summary>
  Public Function SetPCControl() As Boolean
    Dim ts(3) As Byte   'timestamp byte
    SetPCControl = False
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_PC_CONTROL, ts, Nothing, 1000, NUM_RETRIES) Then
      SetPCControl = True
    End If
  End Function
  ''' <summary>
  ''' Same no-payload, acknowledge-only exchange as SetPCControl, with its own command code.
  ''' </summary>
  Public Function SetPCScreen() As Boolean
    Dim ts(3) As Byte   'timestamp byte
    SetPCScreen = False
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_PC_SCREEN, ts, Nothing, 1000, NUM_RETRIES) Then
      SetPCScreen = True
    End If
  End Function
  ''' <summary>
  ''' The payload is 47 bytes: font, the code character, x and y as big-endian 16-bit values, then
  ''' up to 40 characters of text, zero-padded; x = 300 is sent as 01 2C. Text beyond 40 characters
  ''' is dropped, and because only slots 6 to 45 can hold text, slot 46 is always zero. Characters
  ''' must be in the range 0–255, since CByte raises an overflow for higher codes.
  ''' </summary>
  Public Function SetPCText(ByVal font As Integer, ByVal code As Char, ByVal x As Integer, ByVal y As Integer, ByVal text As String) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim datarray(46) As Byte
    Dim i As Integer
    SetPCText = False
    For i = 0 To 46
      datarray(i) = 0
    Next
    datarray(0) = CByte(font)
    datarray(1) = CByte(AscW(code))    'convert to byte value- char range is 0-255, it must catch superscript +/-
    datarray(2) = CByte((x >> 8) And &HFF)
    datarray(3) = CByte(x And &HFF)
    datarray(4) = CByte((y >> 8) And &HFF)
    datarray(5) = CByte(y And &HFF)
    If text.Length > 40 Then
      text = text.Substring(0, 40)
    End If
    For i = 0 To text.Length - 1
      datarray(i + 6) = CByte(AscW(text.Chars(i)))
    Next
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_PC_TEXT, ts, datarray, 1000, NUM_RETRIES) Then
      SetPCText = True
    End If
  End Function
  ''' <summary>
  ''' Sends code as one byte; a value outside 0–255 makes CByte throw before anything is sent.
  ''' </summary>
  Public Function SendMacro(ByVal code As Integer) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim datarray(0) As Byte
    SendMacro = False
    datarray(0) = CByte(code)
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_PC_MACRO, ts, datarray, 1000, NUM_RETRIES) Then
      SendMacro = True
    End If
  End Function
  ''' <summary>
  ''' Sends 1 for on and 0 for off. SetCO2CalibrationFine and ResetCozirSensor use it to power-cycle
  ''' the sensors.
  ''' </summary>
  Public Function SetSensorsPower(ByVal [on] As Boolean) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim datarray(0) As Byte
    SetSensorsPower = False
    If [on] Then
      datarray(0) = 1
    Else
      datarray(0) = 0
    End If

    If Response(2, 2, F5E_CMD_IDS.CMD_SET_SENSOR_POWER, ts, datarray, 1000, NUM_RETRIES) Then
      SetSensorsPower = True
    End If

  End Function
  ''' <summary>
  ''' Reads one sensor packet of 24 bytes, or 27 when fwVer is above 124, and decodes it from byte 2
  ''' onward. Multi-byte values are big-endian and unsigned unless preceded by a '-' sign byte. On
  ''' failure every output except OnBattery is zeroed, OnBattery keeps its prior value, and on older
  ''' firmware RawDewpoint is not assigned even on success. The return value is the last value
  ''' decoded: ExtFlow on success, 0 on failure.
  ''' </summary>
  Public Function ReadSensorValues(ByRef OnBattery As Boolean, ByRef BatteryPercent As Integer,
                                  ByRef AirTemp As Integer, ByRef AmbTemp As Integer, ByRef Oxygen As Single,
                                  ByRef Pressure As Single, ByRef CO As Single, ByRef CO2 As Integer,
                                  ByRef Flow As Integer, ByRef Dewpoint As Single, ByRef Gas As Boolean,
                                  ByRef ExtOil As Integer, ByRef ExtFlow As Integer, ByRef RawDewpoint As Single) As Integer
    Dim val(29) As Byte
    Dim intVal As Integer = 0
    Dim datapacketsize As Integer = 24
    If fwVer > 124 Then
      datapacketsize = 27
    End If

    If Response(datapacketsize, datapacketsize, F5E_CMD_IDS.CMD_GET_SENSOR_READINGS, val, Nothing, 500, NUM_RETRIES) Then
      ' Byte 2 equal to the ASCII code of "M" sets OnBattery to False; any other value sets it to
      ' True.
      If val(2) = CByte(Asc("M")) Then
        OnBattery = False
      Else
        OnBattery = True
      End If
      BatteryPercent = val(3)
      AirTemp = val(4)
      AmbTemp = val(5)
      ' Oxygen is in tenths: bytes 00 D2 give 210, reported as 21.0.
      intVal = val(6) * 256 + val(7)
      Oxygen = intVal
      Oxygen = Oxygen / 10.0
      intVal = val(8) * 256 + val(9)
      Pressure = intVal
      ' Pressure is in hundredths: bytes 03 E8 give 1000, reported as 10.00.
      Pressure = Pressure / 100.0
      intVal = val(10) * 256 + val(11)
      CO = intVal
      CO = CO / 10.0
      intVal = val(12) * 256 + val(13)
      CO2 = intVal
      intVal = val(14) * 256 + val(15)
      Flow = intVal
      ' Byte 16 equal to 45 ('-') negates the magnitude in bytes 17–18. For example, 2D 01 F4
      ' gives -500, reported as -5.00 on newer firmware and -50.0 on older.
      intVal = val(17) * 256 + val(18)
      If val(16) = 45 Then
        intVal = -intVal
      End If
      Dewpoint = intVal
      If fwVer > 124 Then
        Dewpoint = Dewpoint / 100.0             'new int is 2 extra decimal places
      Else
        Dewpoint = Dewpoint / 10.0              'old one is 1 d.p.
      End If
      ' On newer firmware a 3-byte signed raw dewpoint sits at bytes 19–21 and shifts the gas flag
      ' and the two extra values along by 3, which accounts for the 27-byte versus 24-byte packet.
      Dim offset As Integer = 19
      If fwVer > 124 Then
        intVal = val(offset + 1) * 256 + val(offset + 2)
        If val(offset) = 45 Then
          intVal = -intVal
        End If
        RawDewpoint = intVal
        RawDewpoint = RawDewpoint / 10.0              'raw dewpoint is 1 d.p.
        offset += 3
      End If
      If val(offset) = 0 Then
        Gas = False
      Else
        Gas = True
      End If
      intVal = val(offset + 1) * 256 + val(offset + 2)
      ' Values at end for extra sensors.
      ' Initially Extended Oil (ExtOil) and Flow, Pressure, Temp (ExtFlow)

      intVal *= 160
      ' Each extra sensor value becomes raw * 160 \ 786 + 40, using integer division. Raw 786
      ' gives 160 + 40 = 200, and raw 0 gives 40. A 16-bit raw value times 160 still fits in an
      ' Integer.
      intVal \= 786
      intVal = intVal + 40

      ExtOil = intVal

      ' ExtFlow is taken from the next two bytes with the same scaling.
      intVal = val(offset + 3) * 256 + val(offset + 4)

      intVal *= 160
      intVal \= 786
      intVal += 40

      ExtFlow = intVal

    Else
      BatteryPercent = 0
      AirTemp = 0
      AmbTemp = 0
      Oxygen = 0.0
      Pressure = 0.0
      CO = 0.0
      CO2 = 0
      Flow = 0
      Dewpoint = 0.0
      Gas = False
      ExtOil = 0
      ExtFlow = 0
      RawDewpoint = 0.0
    End If
    Return intVal
  End Function

  ''' <summary>
  ''' The reply is 5 bytes: a sign byte at 2 ('-' is 45) and a big-endian magnitude at bytes 3–4,
  ''' returned unscaled. On failure the array stays zero, so the sign test finds no '-' and the
  ''' result is 0.
  ''' </summary>
  Public Function ReadDewpointAverage() As Integer
    Dim Val(4) As Byte
    Dim intVal As Integer
    If Response(5, 5, F5E_CMD_IDS.CMD_GET_DEWPOINT_AVERAGE, Val, Nothing, 500, NUM_RETRIES) Then
      intVal = Val(3) * 256 + Val(4)
    Else
      intVal = 0
    End If
    If Val(2) = 45 Then
      intVal = -intVal
    End If
    Return intVal
  End Function
  ''' <summary>
  ''' Sends slope and offset as 32-bit big-endian values, eight bytes in all. Negative numbers go
  ''' out as two's complement, so -1 becomes FF FF FF FF.
  ''' </summary>
  Public Function SetDewpointCalibration(ByVal slope As Integer, ByVal offset As Integer) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val(7) As Byte
    SetDewpointCalibration = False
    Val(0) = CByte((slope >> 24) And &HFF)
    Val(1) = CByte((slope >> 16) And &HFF)
    Val(2) = CByte((slope >> 8) And &HFF)
    Val(3) = CByte(slope And &HFF)
    Val(4) = CByte((offset >> 24) And &HFF)
    Val(5) = CByte((offset >> 16) And &HFF)
    Val(6) = CByte((offset >> 8) And &HFF)
    Val(7) = CByte(offset And &HFF)

    If Response(2, 2, F5E_CMD_IDS.CMD_SET_DEWPOINT_CAL, ts, Val, 1000, NUM_RETRIES) Then
      SetDewpointCalibration = True
    End If

  End Function
  ''' <summary>
  ''' Returns the unsigned 16-bit value from bytes 2–3, or 0 when no valid reply arrived, which a
  ''' caller cannot tell apart from a real zero.
  ''' </summary>
  Public Function ReadFlowPressureAverage() As Integer
    Dim Val(3) As Byte
    Dim intVal As Integer
    If Response(4, 4, F5E_CMD_IDS.CMD_GET_FLOW_AVERAGE, Val, Nothing, 500, NUM_RETRIES) Then
      intVal = Val(2) * 256 + Val(3)
    Else
      intVal = 0
    End If
    Return intVal
  End Function

  ''' <summary>
  ''' Slope is sent as 32 bits but offset only as its low 16 bits, so offset bits above 16 are lost.
  ''' ReadCalibrationInfo reads the offset back with the same width.
  ''' </summary>
  Public Function SetFlowCalibration(ByVal slope As Integer, ByVal offset As Integer) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val(5) As Byte
    SetFlowCalibration = False
    Val(0) = CByte((slope >> 24) And &HFF)
    Val(1) = CByte((slope >> 16) And &HFF)
    Val(2) = CByte((slope >> 8) And &HFF)
    Val(3) = CByte(slope And &HFF)
    Val(4) = CByte((offset >> 8) And &HFF)
    Val(5) = CByte(offset And &HFF)

    If Response(2, 2, F5E_CMD_IDS.CMD_SET_FLOW_CAL, ts, Val, 1000, NUM_RETRIES) Then
      SetFlowCalibration = True
    End If

  End Function

  ''' <summary>
  ''' Same 4-byte unsigned read as ReadFlowPressureAverage, for the CO average.
  ''' </summary>
  Public Function ReadCOAverage() As Integer
    Dim Val(3) As Byte
    Dim intVal As Integer
    If Response(4, 4, F5E_CMD_IDS.CMD_GET_CO_AVERAGE, Val, Nothing, 500, NUM_RETRIES) Then
      intVal = Val(2) * 256 + Val(3)
    Else
      intVal = 0
    End If
    Return intVal
  End Function

  ''' <summary>
  ''' Same 16-bit read, for the raw CO2 value, with a 1 s budget.
  ''' </summary>
  Public Function ReadCO2Raw() As Integer
    Dim Val(3) As Byte
    Dim intVal As Integer
    If Response(4, 4, F5E_CMD_IDS.CMD_GET_CO2_RAW, Val, Nothing, 1000, NUM_RETRIES) Then
      intVal = Val(2) * 256 + Val(3)
    Else
      intVal = 0
    End If
    Return intVal
  End Function

  ''' <summary>
  ''' Reads all stored calibration values from a 27-byte reply. The field widths match the setters:
  ''' flow slope 4 bytes, flow offset 2, CO slope 2, CO offset 1, each port rate 4, and dewpoint
  ''' slope and offset 4 each. Outputs are zeroed first, so a failed read leaves zeros.
  ''' </summary>
  Public Function ReadCalibrationInfo(<Runtime.InteropServices.Out()> ByRef flowSlope As Integer, <Runtime.InteropServices.Out()> ByRef flowOffset As Integer, <Runtime.InteropServices.Out()> ByRef coSlope As Integer, <Runtime.InteropServices.Out()> ByRef coOffset As Integer, <Runtime.InteropServices.Out()> ByRef port1FlowRate As Integer, <Runtime.InteropServices.Out()> ByRef port2FlowRate As Integer, <Runtime.InteropServices.Out()> ByRef dewpointSlope As Integer, <Runtime.InteropServices.Out()> ByRef dewpointOffset As Integer) As Boolean
    Dim Val(26) As Byte
    Dim OK As Boolean = False
    flowSlope = 0
    flowOffset = 0
    coSlope = 0
    coOffset = 0
    port1FlowRate = 0
    port2FlowRate = 0
    dewpointSlope = 0
    dewpointOffset = 0
    If Response(27, 27, F5E_CMD_IDS.CMD_GET_CALIBRATION_PARAMETERS, Val, Nothing, 1000, NUM_RETRIES) Then
      ' CInt before shifting avoids Byte arithmetic. A top byte of 80 hex or more yields a
      ' negative result, matching the two's complement that the 32-bit setters send.
      flowSlope = (CInt(Val(2)) << 24) + (CInt(Val(3)) << 16) + (CInt(Val(4)) << 8) + Val(5)
      flowOffset = (CInt(Val(6)) << 8) + Val(7)
      coSlope = (CInt(Val(8)) << 8) + Val(9)
      coOffset = Val(10)
      port1FlowRate = (CInt(Val(11)) << 24) + (CInt(Val(12)) << 16) + (CInt(Val(13)) << 8) + Val(14)
      port2FlowRate = (CInt(Val(15)) << 24) + (CInt(Val(16)) << 16) + (CInt(Val(17)) << 8) + Val(18)
      dewpointSlope = (CInt(Val(19)) << 24) + (CInt(Val(20)) << 16) + (CInt(Val(21)) << 8) + Val(22)
      dewpointOffset = (CInt(Val(23)) << 24) + (CInt(Val(24)) << 16) + (CInt(Val(25)) << 8) + Val(26)
      OK = True
    End If
    Return OK
  End Function

  ''' <summary>
  ''' Slope goes out as 16 bits and offset as 8, matching how ReadCalibrationInfo reads them back.
  ''' </summary>
  Public Function SetCOCalibration(ByVal slope As Integer, ByVal offset As Integer) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val(2) As Byte
    SetCOCalibration = False
    Val(0) = CByte((slope >> 8) And &HFF)
    Val(1) = CByte(slope And &HFF)
    Val(2) = CByte(offset And &HFF)

    If Response(2, 2, F5E_CMD_IDS.CMD_SET_CO_CAL, ts, Val, 1000, NUM_RETRIES) Then
      SetCOCalibration = True
    End If
  End Function
  '  ...end of co subroutines
  Public Function SetCO2Calibration(ByVal val As Integer) As Boolean
    ' Sends the value as four right-aligned ASCII characters with leading spaces, under
    ' CMD_SET_CO2_CAL_AIR: 450 becomes " 450" and 2000 becomes "2000". Zero or a negative value is
    ' sent as "   1". Only values up to 9999 produce a digit in every position.
    Dim ts(3) As Byte   'timestamp byte
    Dim Val2(3) As Byte
    SetCO2Calibration = False
    Dim digit As Byte
    ' Once a digit has been written, notFirst forces the later positions to be digits too, so
    ' inner zeros print as '0' rather than spaces.
    Dim notFirst As Boolean = False
    If val < 1000 Then
      Val2(0) = CByte(Asc(" "))
    Else
      digit = CByte(val \ 1000)
      Val2(0) = digit + CByte(Asc("0"))
      val -= digit * 1000
      notFirst = True
    End If
    If val < 100 AndAlso Not notFirst Then
      Val2(1) = CByte(Asc(" "))
    Else
      digit = CByte(val \ 100)
      Val2(1) = digit + CByte(Asc("0"))
      val -= digit * 100
      notFirst = True
    End If
    If val < 10 AndAlso Not notFirst Then
      Val2(2) = CByte(Asc(" "))
    Else
      digit = CByte(val \ 10)
      Val2(2) = digit + CByte(Asc("0"))
      val -= digit * 10
      notFirst = True
    End If
    If val < 1 AndAlso Not notFirst Then
      Val2(3) = CByte(Asc("1"))
    Else
      digit = CByte(val)
      Val2(3) = digit + CByte(Asc("0"))

    End If
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_CO2_CAL_AIR, ts, Val2, 1000, NUM_RETRIES) Then
      SetCO2Calibration = True
    End If
  End Function
  ''' <summary>
  ''' The payload is 10 bytes: the PC's current local day, month, year - 2000, hour, minute and
  ''' second, then reading and cal_val as big-endian 16-bit values. The year must be between 2000
  ''' and 2255 for CByte to accept it.
  ''' </summary>
  Public Function AddCO2CalRecord(ByVal reading As Integer, ByVal cal_val As Integer) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val(9) As Byte
    AddCO2CalRecord = False
    Dim D, M, Y, H, MIN, S As Integer
    Dim dt As Date = System.DateTime.Now
    D = dt.Day
    M = dt.Month
    Y = dt.Year - 2000
    H = dt.Hour
    MIN = dt.Minute
    S = dt.Second
    Val(0) = CByte(D)
    Val(1) = CByte(M)
    Val(2) = CByte(Y)
    Val(3) = CByte(H)
    Val(4) = CByte(MIN)
    Val(5) = CByte(S)
    Val(6) = CByte((reading >> 8) And &HFF)
    Val(7) = CByte(reading And &HFF)
    Val(8) = CByte((cal_val >> 8) And &HFF)
    Val(9) = CByte(cal_val And &HFF)
    If Response(2, 2, F5E_CMD_IDS.CMD_ADD_CO2_CAL_RECORD, ts, Val, 1000, NUM_RETRIES) Then
      AddCO2CalRecord = True
    End If
  End Function
  ''' <summary>
  ''' The reply is 103 bytes (3 + 10 × 10) on older firmware and 113 bytes (3 + 10 × 11) when fwVer
  ''' is above 126, so the buffer holds ten records. The record count is at byte 2 and records start
  ''' at byte 3. Each record is date and time, reading and calibration value, plus, on newer
  ''' firmware, a one-byte tests-since-calibration count (-1 otherwise). The caller must allocate
  ''' the four arrays with room for every record.
  ''' </summary>
  Public Function GetCO2CalRecords(ByRef numFound As Integer, ByRef DateTimes() As Date, ByRef Readings() As Integer, ByRef CalVals() As Integer, ByRef TestsSinceLastCal() As Integer) As Boolean
    Dim Val(112) As Byte
    Dim D, M, Y, H, MIN, S As Integer
    Dim v_offset As Integer = 3
    Dim DTime As Date
    Dim num As Integer = 0
    Dim i As Integer, readVal As Integer, calVal As Integer, sinceLastCal As Integer
    Dim retPacketLength As Integer = 103
    DTime = Nothing
    If fwVer > 126 Then
      retPacketLength = 113
    End If
    If Response(retPacketLength, retPacketLength, F5E_CMD_IDS.CMD_GET_CO2_CAL_RECORDS, Val, Nothing, 1500, NUM_RETRIES) Then
      num = Val(2)
      ' numFound is set before the records are decoded. If a later date is invalid, the call
      ' returns False with numFound and the entries filled so far left as they are.
      numFound = num
      For i = 0 To num - 1
        D = Val(v_offset) : v_offset += 1
        M = Val(v_offset) : v_offset += 1
        Y = Val(v_offset) : v_offset += 1
        Y += 2000
        H = Val(v_offset) : v_offset += 1
        MIN = Val(v_offset) : v_offset += 1
        S = Val(v_offset) : v_offset += 1
        Try
          ' The Date constructor throws for an impossible date, such as day 0, and that ends the
          ' call with False.
          DTime = New Date(Y, M, D, H, MIN, S)
        Catch
          Return False
        End Try
        readVal = Val(v_offset) * 256 + Val(v_offset + 1) : v_offset += 2
        calVal = Val(v_offset) * 256 + Val(v_offset + 1) : v_offset += 2
        If fwVer > 126 Then
          sinceLastCal = Val(v_offset)
          v_offset += 1
          TestsSinceLastCal(i) = sinceLastCal
        Else
          TestsSinceLastCal(i) = -1
        End If

        DateTimes(i) = DTime
        Readings(i) = readVal
        CalVals(i) = calVal
      Next
    Else
      Return False
    End If
    Return True
  End Function
  ''' <summary>
  ''' Formats measured and expected as two four-character fields, right-aligned in the same way as
  ''' SetCO2Calibration, and sends them. It then power-cycles the sensors with a 500 ms gap whatever
  ''' the outcome; the result reflects only the calibration command.
  ''' </summary>
  Public Function SetCO2CalibrationFine(ByVal measured As Integer, ByVal expected As Integer) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val2(7) As Byte
    SetCO2CalibrationFine = False
    Dim digit As Byte
    Dim notFirst As Boolean = False
    If measured < 1000 Then
      Val2(0) = CByte(Asc(" "))
    Else
      digit = CByte(measured \ 1000)
      Val2(0) = digit + CByte(Asc("0"))
      measured -= digit * 1000
      notFirst = True
    End If
    If measured < 100 AndAlso Not notFirst Then
      Val2(1) = CByte(Asc(" "))
    Else
      digit = CByte(measured \ 100)
      Val2(1) = digit + CByte(Asc("0"))
      measured -= digit * 100
      notFirst = True
    End If
    If measured < 10 AndAlso Not notFirst Then
      Val2(2) = CByte(Asc(" "))
    Else
      digit = CByte(measured \ 10)
      Val2(2) = digit + CByte(Asc("0"))
      measured -= digit * 10
      notFirst = True
    End If
    If measured < 1 AndAlso Not notFirst Then
      Val2(3) = CByte(Asc("1"))
    Else
      digit = CByte(measured)
      Val2(3) = digit + CByte(Asc("0"))

    End If
    ' notFirst must be cleared here so the second field gets its own leading spaces.
    notFirst = False
    If expected < 1000 Then
      Val2(4) = CByte(Asc(" "))
    Else
      digit = CByte(expected \ 1000)
      Val2(4) = digit + CByte(Asc("0"))
      expected -= digit * 1000
      notFirst = True
    End If
    If expected < 100 AndAlso Not notFirst Then
      Val2(5) = CByte(Asc(" "))
    Else
      digit = CByte(expected \ 100)
      Val2(5) = digit + CByte(Asc("0"))
      expected -= digit * 100
      notFirst = True
    End If
    If expected < 10 AndAlso Not notFirst Then
      Val2(6) = CByte(Asc(" "))
    Else
      digit = CByte(expected \ 10)
      Val2(6) = digit + CByte(Asc("0"))
      expected -= digit * 10
      notFirst = True
    End If
    If expected < 1 AndAlso Not notFirst Then
      Val2(7) = CByte(Asc("1"))
    Else
      digit = CByte(expected)
      Val2(7) = digit + CByte(Asc("0"))
    End If
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_CO2_CAL_FINE, ts, Val2, 1000, NUM_RETRIES) Then
      SetCO2CalibrationFine = True
    End If
    ' This runs even if the calibration command failed.
    SetSensorsPower(False)
    Threading.Thread.Sleep(500)
    SetSensorsPower(True)
  End Function
  ''' <summary>
  ''' Payload-free command, acknowledged like the other setters.
  ''' </summary>
  Public Function SetCalDefaults() As Boolean
    Dim ts(3) As Byte   'timestamp byte
    SetCalDefaults = False
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_CAL_DEFAULTS, ts, Nothing, 1000, NUM_RETRIES) Then
      SetCalDefaults = True
    End If
  End Function
  ''' <summary>
  ''' Sends both port values as 32-bit big-endian, matching the 4-byte port rates that
  ''' ReadCalibrationInfo returns.
  ''' </summary>
  Public Function SetPortCalibration(ByVal port1 As Integer, ByVal port2 As Integer) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val(7) As Byte
    SetPortCalibration = False

    Val(0) = CByte((port1 >> 24) And &HFF)
    Val(1) = CByte((port1 >> 16) And &HFF)
    Val(2) = CByte((port1 >> 8) And &HFF)
    Val(3) = CByte(port1 And &HFF)
    Val(4) = CByte((port2 >> 24) And &HFF)
    Val(5) = CByte((port2 >> 16) And &HFF)
    Val(6) = CByte((port2 >> 8) And &HFF)
    Val(7) = CByte(port2 And &HFF)

    If Response(2, 2, F5E_CMD_IDS.CMD_SET_PORT_CAL, ts, Val, 1000, NUM_RETRIES) Then
      SetPortCalibration = True
    End If

  End Function
  ''' <summary>
  ''' Uses a 100 ms budget, so the CTS wait, every resend and the reply must all fit within that
  ''' time.
  ''' </summary>
  Public Function SetFan(ByVal [on] As Boolean) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val(0) As Byte
    SetFan = False
    If [on] Then
      Val(0) = 1
    Else
      Val(0) = 0
    End If
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_FAN, ts, Val, 100, NUM_RETRIES) Then
      SetFan = True
    End If
  End Function
  ''' <summary>
  ''' The payload is the solenoid code byte, then 1 or 0; it shares SetFan's 100 ms budget.
  ''' </summary>
  Public Function SetSolenoids(ByVal solCode As SOLENOIDS, ByVal [on] As Boolean) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim val(1) As Byte
    SetSolenoids = False
    val(0) = CByte(solCode)
    If [on] Then
      val(1) = 1
    Else
      val(1) = 0
    End If
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_SOLENOIDS, ts, val, 100, NUM_RETRIES) Then
      SetSolenoids = True
    End If
  End Function
  ''' <summary>
  ''' standards goes out as a 16-bit big-endian value, the width ReadAllowedStandards reads back;
  ''' higher bits are dropped.
  ''' </summary>
  Public Function SetStandards(ByVal standards As Integer) As Boolean
    Dim ts(3) As Byte   ' timestamp byte, which is ignored in this case
    Dim val(1) As Byte
    SetStandards = False
    val(0) = CByte((standards >> 8) And &HFF)
    val(1) = CByte(standards And &HFF)
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_ALLOWED_STANDARDS, ts, val, 1000, NUM_RETRIES) Then
      SetStandards = True
    End If
  End Function

  ''' <summary>
  ''' One-byte on/off payload with a 100 ms budget.
  ''' </summary>
  Public Function SetRelay(ByVal [on] As Boolean) As Boolean
    Dim ts(3) As Byte   ' timestamp byte, which is ignored in this case
    Dim val(0) As Byte
    SetRelay = False
    If [on] Then
      val(0) = 1
    Else
      val(0) = 0
    End If
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_RELAY, ts, val, 100, NUM_RETRIES) Then
      SetRelay = True
    End If
  End Function
  ''' <summary>
  ''' No payload and a 100 ms budget; success means the reset command was acknowledged.
  ''' </summary>
  Public Function ResetF5E() As Boolean
    Dim ts(3) As Byte   ' timestamp byte, which is ignored in this case
    ResetF5E = False

    If Response(2, 2, F5E_CMD_IDS.CMD_RESET, ts, Nothing, 100, NUM_RETRIES) Then
      ResetF5E = True
    End If
  End Function
  ''' <summary>
  ''' Sends the PC's current local time as day, month, year - 2000, hour, minute and second, one
  ''' byte each. The year must lie between 2000 and 2255.
  ''' </summary>
  Public Function SetDateTime() As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val(5) As Byte
    Dim D, M, Y, H, MIN, S As Integer
    Dim dt As Date = System.DateTime.Now
    SetDateTime = False
    D = dt.Day
    M = dt.Month
    Y = dt.Year - 2000
    H = dt.Hour
    MIN = dt.Minute
    S = dt.Second
    Val(0) = CByte(D)
    Val(1) = CByte(M)
    Val(2) = CByte(Y)
    Val(3) = CByte(H)
    Val(4) = CByte(MIN)
    Val(5) = CByte(S)

    If Response(2, 2, F5E_CMD_IDS.CMD_SET_DATETIME, ts, Val, 1000, NUM_RETRIES) Then
      SetDateTime = True
    End If
  End Function

  ''' <summary>
  ''' Same 6-byte layout as the parameterless overload, built from datetime instead of the clock.
  ''' Years outside 2000–2255 make CByte throw before anything is sent.
  ''' </summary>
  Public Function SetDateTime(ByVal datetime As Date) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val(5) As Byte
    Dim D, M, Y, H, MIN, S As Integer
    Dim dt As Date = datetime
    SetDateTime = False
    D = dt.Day
    M = dt.Month
    Y = dt.Year - 2000
    H = dt.Hour
    MIN = dt.Minute
    S = dt.Second
    Val(0) = CByte(D)
    Val(1) = CByte(M)
    Val(2) = CByte(Y)
    Val(3) = CByte(H)
    Val(4) = CByte(MIN)
    Val(5) = CByte(S)

    If Response(2, 2, F5E_CMD_IDS.CMD_SET_DATETIME, ts, Val, 1000, NUM_RETRIES) Then
      SetDateTime = True
    End If
  End Function
  ''' <summary>
  ''' No payload is sent; success means the acknowledge arrived.
  ''' </summary>
  Public Function SetCalDate() As Boolean
    Dim ts(3) As Byte   'timestamp byte
    SetCalDate = False

    If Response(2, 2, F5E_CMD_IDS.CMD_SET_CALDATE, ts, Nothing, 1000, NUM_RETRIES) Then
      SetCalDate = True
    End If
  End Function
  ''' <summary>
  ''' On success hwVer becomes Maj * 100 + Min, the encoding ReadHWVersion uses, so SetHWVer(4, 1)
  ''' gives 401 and selects the high-speed LCD path. Each part must fit in a byte.
  ''' </summary>
  Public Function SetHWVer(ByVal Maj As Integer, ByVal Min As Integer) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val(1) As Byte
    SetHWVer = False
    Val(0) = CByte(Maj)
    Val(1) = CByte(Min)
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_HW_VERSION, ts, Val, 1000, NUM_RETRIES) Then
      hwVer = Maj * 100 + Min
      SetHWVer = True
    End If
  End Function

  ''' <summary>
  ''' serial goes out as 16-bit big-endian, so only values from 0 to 65535 survive a round trip
  ''' through GetSerial.
  ''' </summary>
  Public Function SetSerial(ByVal serial As Integer) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val(1) As Byte
    SetSerial = False
    Val(0) = CByte((serial >> 8) And &HFF)
    Val(1) = CByte(serial And &HFF)
    If Response(2, 2, F5E_CMD_IDS.CMD_SET_SERIAL, ts, Val, 1000, NUM_RETRIES) Then
      SetSerial = True
    End If
  End Function

  ''' <summary>
  ''' Returns the 16-bit serial from bytes 2–3, or 0 on failure, within the 50 ms budget.
  ''' </summary>
  Public Function GetSerial() As Integer
    Dim Val(3) As Byte
    Dim ret As Integer = 0
    If Response(4, 4, F5E_CMD_IDS.CMD_GET_SERIAL, Val, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ret = Val(2) * 256 + Val(3)
    End If
    GetSerial = ret
  End Function

  ''' <summary>
  ''' Sends filter as three right-aligned ASCII characters. Unlike the four-digit formats, the last
  ''' position is never blanked, so 5 becomes "  5", 32 becomes " 32" and 0 becomes "  0".
  ''' </summary>
  Public Function SetCO2Filter(ByVal filter As Integer) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val2(2) As Byte
    SetCO2Filter = False
    Dim digit As Byte
    Dim notFirst As Boolean = False
    If filter < 100 Then
      Val2(0) = CByte(Asc(" "))
    Else
      digit = CByte(filter \ 100)
      Val2(0) = digit + CByte(Asc("0"))
      filter -= digit * 100
      notFirst = True
    End If
    If filter < 10 AndAlso Not notFirst Then
      Val2(1) = CByte(Asc(" "))
    Else
      digit = CByte(filter \ 10)
      Val2(1) = digit + CByte(Asc("0"))
      filter -= digit * 10
      notFirst = True
    End If
    Val2(2) = CByte(filter + CInt(Asc("0")))

    If Response(2, 2, F5E_CMD_IDS.CMD_SET_CO2_FILTER, ts, Val2, 1000, NUM_RETRIES) Then
      SetCO2Filter = True
    End If
  End Function

  ''' <summary>
  ''' Sends five right-aligned ASCII characters with the same rules as SetCO2Filter: 1234 becomes "
  ''' 1234" and 0 becomes "    0".
  ''' </summary>
  Public Function SetCO2ManualZero(ByVal zero As Integer) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim Val2(4) As Byte
    SetCO2ManualZero = False
    Dim digit As Byte
    Dim notFirst As Boolean = False
    If zero < 10000 Then
      Val2(0) = CByte(Asc(" "))
    Else
      digit = CByte(zero \ 10000)
      Val2(0) = digit + CByte(Asc("0"))
      zero -= digit * 10000
      notFirst = True
    End If
    If zero < 1000 AndAlso Not notFirst Then
      Val2(1) = CByte(Asc(" "))
    Else
      digit = CByte(zero \ 1000)
      Val2(1) = digit + CByte(Asc("0"))
      zero -= digit * 1000
      notFirst = True
    End If
    If zero < 100 AndAlso Not notFirst Then
      Val2(2) = CByte(Asc(" "))
    Else
      digit = CByte(zero \ 100)
      Val2(2) = digit + CByte(Asc("0"))
      zero -= digit * 100
      notFirst = True
    End If
    If zero < 10 AndAlso Not notFirst Then
      Val2(3) = CByte(Asc(" "))
    Else
      digit = CByte(zero \ 10)
      Val2(3) = digit + CByte(Asc("0"))
      zero -= digit * 10
      notFirst = True
    End If
    Val2(4) = CByte(zero + CInt(Asc("0")))

    If Response(2, 2, F5E_CMD_IDS.CMD_SET_CO2_MANUAL_ZERO, ts, Val2, 1000, NUM_RETRIES) Then
      SetCO2ManualZero = True
    End If
  End Function

  ''' <summary>
  ''' Sends the code byte unchanged; GetH2OCode reads the stored value back.
  ''' </summary>
  Public Function SetH2OCode(ByVal code As Byte) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim val(0) As Byte
    SetH2OCode = False
    val(0) = code

    If Response(2, 2, F5E_CMD_IDS.CMD_SET_DEWPOINT_EXTENDED, ts, val, 1000, NUM_RETRIES) Then
      SetH2OCode = True
    End If
  End Function

  ''' <summary>
  ''' The code is the third byte of a 3-byte reply; failure returns 0.
  ''' </summary>
  Public Function GetH2OCode() As Byte
    Dim Val(2) As Byte
    Dim ret As Byte = 0
    If Response(3, 3, F5E_CMD_IDS.CMD_GET_DEWPOINT_EXTENDED, Val, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ret = Val(2)
    End If
    GetH2OCode = ret
  End Function

  ''' <summary>
  ''' Sends 1 or 0; GetDewpointIsAtPressure reports True only when the stored byte is exactly 1.
  ''' </summary>
  Public Function SetDewpointIsAtPressure(ByVal at_pressure As Boolean) As Boolean
    Dim ts(3) As Byte   'timestamp byte
    Dim val(0) As Byte
    SetDewpointIsAtPressure = False
    If at_pressure Then
      val(0) = 1
    Else
      val(0) = 0
    End If

    If Response(2, 2, F5E_CMD_IDS.CMD_SET_DEWPOINT_IS_AT_PRESSURE, ts, val, 1000, NUM_RETRIES) Then
      SetDewpointIsAtPressure = True
    End If
  End Function
  Public Function GetDewpointIsAtPressure() As Boolean
    Dim Val(2) As Byte
    Dim ret As Boolean = False

    If Response(3, 3, F5E_CMD_IDS.CMD_GET_DEWPOINT_IS_AT_PRESSURE, Val, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ' Any value other than 1, or a failed read, gives False.
      ret = (Val(2) = &H1)
    End If
    GetDewpointIsAtPressure = ret
  End Function
  ''' <summary>
  ''' Total test count as an unsigned 16-bit value from bytes 2–3, or 0 on failure.
  ''' </summary>
  Public Function GetTotalNumTests() As Integer
    Dim Val(3) As Byte
    Dim ret As Integer = 0
    If Response(4, 4, F5E_CMD_IDS.CMD_GET_TOTAL_TESTS, Val, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ret = Val(2) * 256 + Val(3)
    End If
    Return ret
  End Function
  ''' <summary>
  ''' Sends the same total-tests query as GetTotalNumTests and returns True if any valid 4-byte
  ''' reply arrives; the count itself is ignored.
  ''' </summary>
  Public Function GetIsPointTester() As Boolean
    Dim Val(3) As Byte
    Dim ret As Boolean = False
    If Response(4, 4, F5E_CMD_IDS.CMD_GET_TOTAL_TESTS, Val, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ret = True
    End If
    Return ret
  End Function

  ''' <summary>
  ''' The count is a single byte at position 2, so at most 255; 0 on failure.
  ''' </summary>
  Public Function GetNumTestsStored() As Integer
    Dim Val(2) As Byte
    Dim ret As Integer = 0
    If Response(3, 3, F5E_CMD_IDS.CMD_GET_NUM_TESTS_STORED, Val, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ret = Val(2)
    End If
    Return ret
  End Function
  ''' <summary>
  ''' Sends the test number as one byte and returns the 32-bit value in bytes 2–5 as uppercase hex
  ''' without leading zeros: 00 01 2A 3F gives "12A3F". Failure returns "0".
  ''' </summary>
  Public Function GetTestDateTimeCodedString(ByVal testNumber As Integer) As String
    Dim Val(5) As Byte
    Dim testCodedDate As Integer = 0
    Dim val2(0) As Byte
    val2(0) = CByte(testNumber)
    If Response(6, 6, F5E_CMD_IDS.CMD_GET_TEST_DATE_TIME, Val, val2, 500, NUM_RETRIES) Then
      testCodedDate = (CInt(Val(2)) << 24) + (CInt(Val(3)) << 16) + (CInt(Val(4)) << 8) + Val(5)
    End If
    GetTestDateTimeCodedString = testCodedDate.ToString("X")
  End Function
  ''' <summary>
  ''' The reply holds day, month and year - 2000 at bytes 2–4, and the time is set to midnight.
  ''' Failure returns the default Date value, and an impossible date in the reply makes the DateTime
  ''' constructor throw.
  ''' </summary>
  Public Function GetCalDate() As Date
    Dim Val(4) As Byte
    Dim D, M, Y As Integer
    Dim ret As Date = Nothing

    If Response(5, 5, F5E_CMD_IDS.CMD_GET_CALDATE, Val, Nothing, 500, NUM_RETRIES) Then

      D = Val(2)        'day
      M = Val(3)          'month
      Y = Val(4)        'year-2000
      Y += 2000
      ret = New System.DateTime(Y, M, D, 0, 0, 0)
    End If
    Return ret
  End Function
  ''' <summary>
  ''' Reads one stored test from a 65-byte reply on older firmware, or 57 bytes when fwVer is above
  ''' 124. The difference is four 16-bit spare fields at bytes 32–39 that only older firmware sends.
  ''' After byte 31 every position comes from dataOffset, so the tail fields follow the spares when
  ''' they are present. On newer firmware the Spare outputs are not assigned; on failure every
  ''' output is reset and Location is set to DEVICE_DESCRIPTION.
  ''' </summary>
  Public Function GetTestValues(ByVal testNumber As Integer,
                                ByRef TestDate As Date, ByRef TestType As Integer, ByRef AirTemp As Single,
                                ByRef AmbTemp As Single, ByRef Dewpoint As Single, ByRef Oxygen As Single,
                                ByRef Pressure As Single, ByRef SystemPressure As Single, ByRef UseSystemPressure As Boolean,
                                ByRef Flow As Single, ByRef OilTime As UInt16, ByRef UseOilImpactor As Boolean,
                                ByRef OilResult As Byte, ByRef WaterResult As UInt16, ByRef CO2Result As UInt16,
                                ByRef COResult As Single, ByRef TubeResult As Integer, ByRef Spare2Result As Integer,
                                ByRef Spare3Result As Integer, ByRef Spare4Result As Integer, ByRef Spare5Result As Integer,
                                ByRef AirSource As Byte, ByRef PassFail As Boolean, ByRef Standard As Integer,
                                ByRef Location As String) As Boolean
    Dim Val(64) As Byte
    Dim intVal As Integer = 0

    Dim val2(0) As Byte
    Dim D, M, Y As Integer
    Dim ok As Boolean
    Dim dataOffset As Integer
    Dim sizeToRead As Integer = 65
    ok = False

    ' CByte limits testNumber to 0–255.
    val2(0) = CByte(testNumber)
    If fwVer > 124 Then
      sizeToRead = 57
    End If
    If Response(sizeToRead, sizeToRead, F5E_CMD_IDS.CMD_GET_TEST_DETAILS, Val, val2, 500, NUM_RETRIES) Then
      D = Val(2)        'day
      M = Val(3)          'month
      Y = Val(4)        'year-2000
      Y += 2000
      ' An impossible date in bytes 2–4 makes the DateTime constructor throw out of this method.
      TestDate = New System.DateTime(Y, M, D, 0, 0, 0)

      TestType = Val(5)
      AirTemp = Val(6)
      AmbTemp = Val(7)
      ' The sign byte is at 8 ('-' is 45) and the magnitude at 9–10, in tenths, so 2D 00 7B gives
      ' -12.3.
      intVal = Val(9) * 256 + Val(10)
      If (Val(8) = 45) Then
        intVal = -intVal
      End If
      Dewpoint = intVal
      Dewpoint = Dewpoint / 10.0
      intVal = Val(11) * 256 + Val(12)
      Oxygen = intVal
      Oxygen = Oxygen / 10.0
      intVal = Val(13) * 256 + Val(14)
      Pressure = intVal
      Pressure = Pressure / 100.0
      ' System pressure uses the same hundredths scaling as pressure.
      intVal = Val(15) * 256 + Val(16)
      SystemPressure = intVal
      SystemPressure = SystemPressure / 100.0
      If Val(17) = 0 Then
        UseSystemPressure = False
      Else
        UseSystemPressure = True
      End If

      intVal = Val(18) * 256 + Val(19)
      Flow = intVal                    ' flow*100
      intVal = Val(20) * 256 + Val(21)
      OilTime = CUShort(intVal)     ' oil impactor time in seconds
      If Val(22) = 0 Then
        UseOilImpactor = False
      Else
        UseOilImpactor = True
      End If
      OilResult = Val(23)           ' oil result in units x 0.001mg
      intVal = Val(24) * 256 + Val(25)
      WaterResult = CUShort(intVal)     'moisture result in units 0.01 ppm
      intVal = Val(26) * 256 + Val(27)
      CO2Result = CUShort(intVal)
      intVal = Val(28) * 256 + Val(29)
      COResult = intVal
      COResult = COResult / 10.0             'CO  in units of 0.1ppm
      intVal = Val(30) * 256 + Val(31)
      TubeResult = intVal                ' tube result (loadable line)
      dataOffset = 32
      ' Older firmware (below 125) inserts four spare 16-bit values here, moving the rest of the
      ' packet 8 bytes later.
      If fwVer < 125 Then

        intVal = Val(dataOffset) * 256 + Val(dataOffset + 1)
        dataOffset += 2
        Spare2Result = intVal

        intVal = Val(dataOffset) * 256 + Val(dataOffset + 1)
        dataOffset += 2
        Spare3Result = intVal

        intVal = Val(dataOffset) * 256 + Val(dataOffset + 1)
        dataOffset += 2
        Spare4Result = intVal

        intVal = Val(dataOffset) * 256 + Val(dataOffset + 1)
        dataOffset += 2
        Spare5Result = intVal
      End If

      AirSource = Val(dataOffset)
      dataOffset += 1
      If Val(dataOffset) = 0 Then
        PassFail = False
      Else
        PassFail = True
      End If
      dataOffset += 1
      Standard = Val(dataOffset)           ' air quality standard 1= cga , cga5 =3
      dataOffset += 1
      Location = ""                           ' location string, start with length
      ' The location is a length byte followed by characters, clamped to 21 so the loop stays
      ' within the reply: 44 + 21 = 65 on older firmware and 36 + 21 = 57 on newer.
      Dim stringLength As Integer = Val(dataOffset)
      dataOffset += 1
      stringLength = Math.Min(stringLength, 21)       ' Should never happen  - so ignore for now
      For i As Integer = 0 To stringLength - 1
        Location &= ChrW(Val(dataOffset + i))
      Next

      ok = True
    Else
      TestDate = Nothing
      TestType = 0
      AirTemp = 0.0
      AmbTemp = 0.0
      Dewpoint = 0.0
      Oxygen = 0
      Pressure = 0
      SystemPressure = 0.0
      UseSystemPressure = False
      Flow = 0
      OilTime = 0
      UseOilImpactor = False
      OilResult = 0
      WaterResult = 0
      CO2Result = 0
      COResult = 0.0
      TubeResult = 0
      Spare2Result = 0
      Spare3Result = 0
      Spare4Result = 0
      Spare5Result = 0
      AirSource = 0
      PassFail = False
      Standard = 0
      Location = DEVICE_DESCRIPTION
      ok = False
    End If
    Return ok
  End Function
  ''' <summary>
  ''' Expects a 1354-byte reply and returns the 1352 bytes after the header in a new MemoryStream
  ''' positioned at its start, or Nothing when the read fails.
  ''' </summary>
  Public Function GetCertificateLogoAsStream() As IO.Stream
    ' This returns the logo bitmap in 2 byte per pixel format - it ignores the first 2 bytes in the buffer
    Dim Val(1353) As Byte
    Dim ValOut(1351) As Byte
    Dim ok As Boolean
    Dim ret As IO.Stream = Nothing

    ok = Response(1354, 1354, F5E_CMD_IDS.CMD_GET_TEST_LOGO, Val, Nothing, 1000, NUM_RETRIES)
    If ok Then

      For idx As Integer = 0 To 1351
        ValOut(idx) = Val(idx + 2)
      Next

      ret = New IO.MemoryStream(ValOut)
    End If
    Return ret
  End Function
  ''' <summary>
  ''' Acknowledge-only command with a 50 ms budget; the 4-byte array receives only the two reply
  ''' bytes.
  ''' </summary>
  Public Function ResetTotalNumTests() As Boolean
    Dim Val(3) As Byte
    Dim ok As Boolean = False
    If Response(2, 2, F5E_CMD_IDS.CMD_RESET_TOTAL_TESTS, Val, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ok = True
    End If
    Return ok
  End Function
  ''' <summary>
  ''' Same acknowledge-only pattern as ResetTotalNumTests, for the stored CO2 calibration records.
  ''' </summary>
  Public Function ResetCO2CalRecords() As Boolean
    Dim Val(3) As Byte
    Dim ok As Boolean = False
    If Response(2, 2, F5E_CMD_IDS.CMD_RESET_CO2_CAL_RECORDS, Val, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ok = True
    End If
    Return ok
  End Function
  ''' <summary>
  ''' The reply is 39 bytes and holds three five-digit ASCII decimal fields at bytes 4–8, 14–18 and
  ''' 24–28. Each field is parsed by subtracting the code of "0" from each character and multiplying
  ''' the running total by ten, so "01234" gives 1234. Outputs are left unchanged when the read
  ''' fails.
  ''' </summary>
  Public Function ReadCO2ExtendedValues(ByRef reference As Integer, ByRef actual As Integer, ByRef temperature As Integer) As Boolean
    Dim Val(38) As Byte
    Dim ok As Boolean = False
    Dim u As Integer
    If Response(39, 39, F5E_CMD_IDS.CMD_READ_CO2_EXTENDED_VALUES, Val, Nothing, 1000, NUM_RETRIES) Then
      ok = True
      u = Val(4) - CInt(Asc("0"))
      u *= 10
      u += Val(5) - CInt(Asc("0"))
      u *= 10
      u += Val(6) - CInt(Asc("0"))
      u *= 10
      u += Val(7) - CInt(Asc("0"))
      u *= 10
      u += Val(8) - CInt(Asc("0"))
      reference = u

      u = Val(14) - CInt(Asc("0"))
      u *= 10
      u += Val(15) - CInt(Asc("0"))
      u *= 10
      u += Val(16) - CInt(Asc("0"))
      u *= 10
      u += Val(17) - CInt(Asc("0"))
      u *= 10
      u += Val(18) - CInt(Asc("0"))
      actual = u


      u = Val(24) - CInt(Asc("0"))
      u *= 10
      u += Val(25) - CInt(Asc("0"))
      u *= 10
      u += Val(26) - CInt(Asc("0"))
      u *= 10
      u += Val(27) - CInt(Asc("0"))
      u *= 10
      u += Val(28) - CInt(Asc("0"))
      temperature = u
    End If
    Return ok
  End Function


  'Returns true if an acknowledged end of sending string
  Public Function LogoStartProgram() As Boolean
    ' Acknowledge-only exchange with a 1 s budget; LogoDoProgram sends the data that follows.
    Dim Val(3) As Byte
    Dim ok As Boolean = False
    If Response(2, 2, F5E_CMD_IDS.CMD_LOGO_START_WRITE, Val, Nothing, 1000, NUM_RETRIES) Then
      ok = True
    End If
    Return ok
  End Function

  ' All subsequent strings sent to the F5e are
  ' sent as a series of datagrams which start with
  ' a one byte count of the number of following data
  ' bytes (max = 100), followed by the data 
  ' buffer.
  ' A checksum is not required as no confirmation is
  ' given after logo programming
  Public Function LogoDoProgram(ByVal bytes() As Byte, ByVal numBytes As Integer) As Boolean
    Dim Val(3) As Byte
    Dim ok As Boolean = False
    Dim dBuff(100) As Byte
    Dim index As Integer

    ' There is no acknowledgement on the data in the logo program - you just send a string
    ' consisting of a byte of the number of bytes then the data.
    ' Repeat calls with more data will be necessary at the user program level for larger files

    For index = 0 To 100
      dBuff(index) = 0
    Next
    dBuff(0) = CByte(numBytes And &HFF)
    'Copy data to buffer
    For index = 0 To numBytes - 1
      dBuff(index + 1) = bytes(index)
    Next
    If Response(2, 2, F5E_CMD_IDS.CMD_LOGO_CONTINUE_WRITE, Val, dBuff, 1000, NUM_RETRIES) Then
      ' Not sure if there should be checks for the OK and returned byte count
      If Val(0) = ACK AndAlso Val(1) = F5E_CMD_IDS.CMD_LOGO_CONTINUE_WRITE Then
        ok = True
      End If

    End If
    Return ok
  End Function

  ''' <summary>
  ''' On hardware version 400 or above, the link switches to 230400 baud after the command and the
  ''' call waits 1 s. The switch is attempted even if the command failed, and the result needs both
  ''' steps to succeed. LCDEndProgram switches back to 115200, not to the rate given to Open.
  ''' </summary>
  Public Function LCDStartProgram() As Boolean
    Dim ts(3) As Byte   ' timestamp byte, which is ignored in this case
    LCDStartProgram = False
    If Response(2, 2, F5E_CMD_IDS.CMD_LCD_START_PROG, ts, Nothing, 1000, NUM_RETRIES) Then
      LCDStartProgram = True
    End If
    If hwVer >= 400 Then
      LCDStartProgram = LCDStartProgram And usbDriver.SetBaudRate(FTDI232Driver.BAUD_RATE.FT_BAUD_230400)
      System.Threading.Thread.Sleep(1000)
    End If
  End Function

  ''' <summary>
  ''' On hardware version 400 or above no command frame is sent. Instead the link is set back to
  ''' 115200 and 55 DLE bytes are written; if nothing has come back after 500 ms, they are written
  ''' again. The reply is read whole, and ok becomes True when it starts with ACK, DLE, ACK. Older
  ''' hardware uses an ordinary CMD_LCD_END_PROG exchange.
  ''' </summary>
  Public Function LCDEndProgram() As Boolean
    Dim ts(3) As Byte   ' timestamp byte
    Dim ok As Boolean = False
    Dim padBuff(54) As Byte
    If hwVer >= 400 Then
      System.Threading.Thread.Sleep(100)
      ok = usbDriver.SetBaudRate(FTDI232Driver.BAUD_RATE.FT_BAUD_115200)
      Dim numBytesReturned As Integer
      For index As Integer = 0 To 54
        padBuff(index) = DLE
      Next
      usbDriver.PurgeIO(FTDI232Driver.PURGE.SendAndReceiveBuffers)
      usbDriver.WriteBytes(padBuff, 55)
      System.Threading.Thread.Sleep(500)
      If usbDriver.NumInBytes = 0 Then
        usbDriver.PurgeIO(FTDI232Driver.PURGE.SendAndReceiveBuffers)
        usbDriver.WriteBytes(padBuff, 55)
        System.Threading.Thread.Sleep(500)
      End If
      If usbDriver.NumInBytes >= 1 Then
        Dim rxdata(usbDriver.NumInBytes - 1) As Byte
        numBytesReturned = CInt(usbDriver.ReadBytes(rxdata))
        If (numBytesReturned >= 3 AndAlso rxdata(0) = ACK AndAlso rxdata(1) = DLE AndAlso rxdata(2) = ACK) Then
          ' Writes to the process console as well as setting the result.
          System.Console.Write("ok" + ControlChars.CrLf)
          ok = True
        End If
      End If
    Else
      If Response(2, 2, F5E_CMD_IDS.CMD_LCD_END_PROG, ts, Nothing, 1000, NUM_RETRIES) Then
        ok = True
      End If
    End If
    Return ok
  End Function

  ''' <summary>
  ''' On hardware version 400 or above, the data goes out as raw blocks of up to 255 bytes, each
  ''' framed as 17, length, data, checksum. The call waits up to 1 s per block for any reply and
  ''' stops at the first block that gets none; numBytes 0 sends nothing and returns True. Older
  ''' hardware sends one CMD_LCD_DO_PROG frame carrying a 16-bit length and min(numBytes,
  ''' totalBytes) data bytes, zero-padded to totalBytes + 2.
  ''' </summary>
  Public Function LCDDoProgram(ByVal bytes() As Byte, ByVal numBytes As Integer, ByVal totalBytes As Integer) As Boolean
    ' Requires a checksum as the last byte. "Checksum" = LSB of sum of bytes.

    Dim ftBuff(257) As Byte
    Dim bytesInLine, byteCount, startByte As Integer
    Dim Chk, value As Byte

    Dim buf(499) As Byte
    Dim val(3) As Byte
    ' val2 has totalBytes + 2 slots, the fixed payload size for the older path; it is allocated on
    ' both paths.
    Dim val2(totalBytes + 1) As Byte
    Dim numBytesToSend As Integer = Math.Min(numBytes, totalBytes)
    LCDDoProgram = False
    If hwVer >= 400 Then
      startByte = 0
      LCDDoProgram = True
      ftBuff(0) = 17
      While startByte < numBytes AndAlso LCDDoProgram
        ' A single length byte limits each block to 255 data bytes, so a 600-byte image goes out
        ' as blocks of 255, 255 and 90.
        If startByte + 255 <= numBytes Then
          bytesInLine = 255
        Else
          bytesInLine = numBytes - startByte
        End If
        ' The checksum starts from the leading 17 and adds the length and each data byte, keeping
        ' the low 8 bits. Three bytes 01 02 03 give 17 + 3 + 6 = 26, so the block is 11 03 01 02
        ' 03 1A.
        Chk = 17
        ftBuff(1) = CByte(bytesInLine)
        Chk = CByte((Chk + bytesInLine) And &HFF)
        byteCount = 0
        While byteCount < bytesInLine
          value = bytes(startByte + byteCount)
          ftBuff(byteCount + 2) = value
          Chk = CByte((Chk + CInt(value)) And &HFF)
          byteCount += 1
        End While
        ftBuff(byteCount + 2) = Chk
        startByte += bytesInLine
        ' Input is read away before each block, so the wait below only sees the answer to this
        ' block. The answer's value is not checked; no answer within a second fails the call.
        usbDriver.ReadBytes(buf)      'clears the in buffer
        usbDriver.WriteBytes(ftBuff, bytesInLine + 3)
        Dim blockTimeout As Date = System.DateTime.Now.AddMilliseconds(1000)
        ' Spins without sleeping until a byte arrives or the second runs out.
        While usbDriver.NumInBytes < 1 AndAlso System.DateTime.Now < blockTimeout  ' wait for something
        End While
        If usbDriver.NumInBytes < 1 Then
          LCDDoProgram = False
        End If
      End While

    Else
      byteCount = 0
      While byteCount < totalBytes + 2
        val2(byteCount) = 0
        byteCount += 1
      End While
      ' The length goes first as 16-bit big-endian, so only the low 16 bits of the count are sent.
      val2(0) = CByte((numBytesToSend >> 8) And &HFF)
      val2(1) = CByte(numBytesToSend And &HFF)
      byteCount = 0
      While byteCount < numBytesToSend
        val2(byteCount + 2) = bytes(byteCount)
        byteCount += 1
      End While

      If Response(2, 2, F5E_CMD_IDS.CMD_LCD_DO_PROG, val, val2, 1000, NUM_RETRIES) Then
        ' Not sure if there should be checks for the OK and returned byte count
        If val(0) = ACK AndAlso val(1) = F5E_CMD_IDS.CMD_LCD_DO_PROG Then
          LCDDoProgram = True
        End If

      End If
    End If
    Return LCDDoProgram
  End Function

  ''' <summary>
  ''' Reply bytes 2 and 3 are the major and minor numbers, combined as major * 100 + minor; version
  ''' 1.25 becomes 125, which enables the layouts for firmware above 124. The result is cached in
  ''' fwVer even on failure, when it is 0.
  ''' </summary>
  Public Function ReadFWVersion() As Integer
    Dim Val(3) As Byte
    Dim ret As Integer = 0
    If Response(4, 4, F5E_CMD_IDS.CMD_GET_SW_VER, Val, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ret = Val(2) * 100 + Val(3)
    End If
    fwVer = ret
    Return ret
  End Function
  ''' <summary>
  ''' Same encoding for the hardware version: 4.0 gives 400, which enables the high-speed LCD path.
  ''' The result is cached in hwVer, and is 0 on failure.
  ''' </summary>
  Public Function ReadHWVersion() As Integer
    Dim Val(3) As Byte
    Dim ret As Integer = 0
    If Response(4, 4, F5E_CMD_IDS.CMD_GET_HW_VER, Val, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ret = Val(2) * 100 + Val(3)
    End If
    hwVer = ret
    Return ret
  End Function

  ''' <summary>
  ''' Returns the 16-bit value from bytes 2–3, the width SetStandards writes, or 0 on failure.
  ''' </summary>
  Public Function ReadAllowedStandards() As Integer
    Dim Val(3) As Byte
    Dim ret As Integer = 0
    If Response(4, 4, F5E_CMD_IDS.CMD_GET_ALLOWED_STANDARDS, Val, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ret = Val(2) * 256 + Val(3)
    End If
    Return ret
  End Function


  ' only for existing stuff now
  ' Routine to query the device and return all the as yet un-used options
  ' byte 1 - configured - first bit of flags
  ' byte 2 - standard code
  '
  ' New functions will need to create their own read/write fn and not amend these ones.
  Public Function ReadOnlineConfig(<Runtime.InteropServices.Out()> ByRef configured As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef standard As Integer,
                                   <Runtime.InteropServices.Out()> ByRef alarm_holdoff As Integer,
                                   <Runtime.InteropServices.Out()> ByRef show_dewpoint_at_pressure As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef warn_mains_fail As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef dim_after As Integer,
                                   <Runtime.InteropServices.Out()> ByRef seconds_commission_delay As Integer,
                                   <Runtime.InteropServices.Out()> ByRef minutes_per_reading As Integer,
                                   <Runtime.InteropServices.Out()> ByRef minutes_per_reminder As Integer,
                                   <Runtime.InteropServices.Out()> ByRef work_day_start As Integer,
                                   <Runtime.InteropServices.Out()> ByRef work_day_end As Integer,
                                   <Runtime.InteropServices.Out()> ByRef warn_anytime As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef remind_anytime As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef beep_on_error As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef alarm_on_error As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef show_dewpoint_not_h2o As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef skt1_used As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef skt1_name As String,
                                   <Runtime.InteropServices.Out()> ByRef skt1_units As String,
                                   <Runtime.InteropServices.Out()> ByRef skt1_max As Integer,
                                   <Runtime.InteropServices.Out()> ByRef skt1_min As Integer,
                                   <Runtime.InteropServices.Out()> ByRef skt1_num_decimals As Integer,
                                   <Runtime.InteropServices.Out()> ByRef skt1_test_upper As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef skt1_upper_limit As Integer,
                                   <Runtime.InteropServices.Out()> ByRef skt1_test_lower As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef skt1_lower_limit As Integer,
                                   <Runtime.InteropServices.Out()> ByRef skt1_beep_on_error As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef skt1_alarm_on_error As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef skt2_used As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef skt2_name As String,
                                   <Runtime.InteropServices.Out()> ByRef skt2_units As String,
                                   <Runtime.InteropServices.Out()> ByRef skt2_max As Integer,
                                   <Runtime.InteropServices.Out()> ByRef skt2_min As Integer,
                                   <Runtime.InteropServices.Out()> ByRef skt2_num_decimals As Integer,
                                   <Runtime.InteropServices.Out()> ByRef skt2_test_upper As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef skt2_upper_limit As Integer,
                                   <Runtime.InteropServices.Out()> ByRef skt2_test_lower As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef skt2_lower_limit As Integer,
                                   <Runtime.InteropServices.Out()> ByRef skt2_beep_on_error As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef skt2_alarm_on_error As Boolean,
                                   <Runtime.InteropServices.Out()> ByRef co_max As Integer,
                                   <Runtime.InteropServices.Out()> ByRef co2_max As Integer,
                                   <Runtime.InteropServices.Out()> ByRef o2_max As Integer,
                                   <Runtime.InteropServices.Out()> ByRef o2_min As Integer,
                                   <Runtime.InteropServices.Out()> ByRef h2o_max As Integer,
                                   <Runtime.InteropServices.Out()> ByRef dew_max As Integer,
                                   <Runtime.InteropServices.Out()> ByRef dew_min As Integer,
                                   <Runtime.InteropServices.Out()> ByRef flags As Byte,
                                   <Runtime.InteropServices.Out()> ByRef warn_pressure_low As Integer) As Boolean
    ' The reply is 103 bytes, or 105 when fwVer is 120 or above. It is decoded field by field from
    ' byte 2 with a running index, so fields must be read in packet order. Multi-byte values are
    ' big-endian, flags are true when non-zero, and each socket has an 11-byte name and a 6-byte
    ' units field. The layout matches WriteOnlineConfig's payload except for the extra configured
    ' byte here and the '-' sign bytes ahead of the two dewpoint limits.
    Dim retPacket() As Byte
    Dim datalen As Integer
    Dim gotString As Boolean
    Dim i As Integer
    Dim index As Integer
    Dim ch As Char
    Dim minustest As Byte
    ' Every output gets a default first, so a failed read returns these values together with
    ' False.
    configured = False
    standard = 0
    warn_mains_fail = False
    alarm_holdoff = 0
    show_dewpoint_at_pressure = False
    dim_after = 1                   ' defaults in case we are not minimal firmware version
    seconds_commission_delay = 0
    minutes_per_reading = 60
    minutes_per_reminder = 0
    work_day_start = 0
    work_day_end = 0
    warn_anytime = True
    remind_anytime = True
    beep_on_error = True
    alarm_on_error = True
    show_dewpoint_not_h2o = True
    skt1_used = False
    skt1_name = ""
    skt1_units = ""
    skt1_max = 0
    skt1_min = 0
    skt1_num_decimals = 0
    skt1_test_upper = False
    skt1_upper_limit = 0
    skt1_test_lower = False
    skt1_lower_limit = 0
    skt1_beep_on_error = False
    skt1_alarm_on_error = False
    skt2_used = False
    skt2_name = ""
    skt2_units = ""
    skt2_max = 0
    skt2_min = 0
    skt2_num_decimals = 0
    skt2_test_upper = False
    skt2_upper_limit = 0
    skt2_test_lower = False
    skt2_lower_limit = 0
    skt2_beep_on_error = False
    skt2_alarm_on_error = False
    co_max = 0
    co2_max = 0
    o2_max = 0
    o2_min = 0
    h2o_max = 0
    dew_max = 0
    dew_min = 0
    flags = 0
    warn_pressure_low = 0
    If fwVer < 120 Then
      datalen = 103
    Else
      datalen = 105
    End If
    ReDim retPacket(datalen - 1)

    index = 2
    ' should be ok as the command is checked / re-tried automatically
    If Response(datalen, datalen, F5E_CMD_IDS.CMD_ONLINE_OPTIONS_READ, retPacket, Nothing, 500, NUM_RETRIES) Then
      ' configured is the first field after the two header bytes and has no counterpart in
      ' WriteOnlineConfig.
      configured = retPacket(index) > 0 : index += 1
      standard = retPacket(index) : index += 1
      warn_mains_fail = retPacket(index) > 0 : index += 1
      alarm_holdoff = retPacket(index) : index += 1
      dim_after = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      seconds_commission_delay = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      minutes_per_reading = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      ' minutes_per_reminder is the only 4-byte field.
      minutes_per_reminder = (CInt(retPacket(index)) << 24) + (CInt(retPacket(index + 1)) << 16) + (CInt(retPacket(index + 2)) << 8) + retPacket(index + 3) : index += 4
      work_day_start = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      work_day_end = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      warn_anytime = retPacket(index) > 0 : index += 1
      remind_anytime = retPacket(index) > 0 : index += 1
      beep_on_error = retPacket(index) > 0 : index += 1
      alarm_on_error = retPacket(index) > 0 : index += 1
      show_dewpoint_not_h2o = retPacket(index) > 0 : index += 1
      show_dewpoint_at_pressure = retPacket(index) > 0 : index += 1

      skt1_used = retPacket(index) > 0 : index += 1
      gotString = False
      ' The name field is always 11 bytes. Characters before the first NUL are kept, and the loop
      ' still steps over the rest so that index stays aligned for the next field.
      For i = 0 To 10
        ch = ChrW(retPacket(index)) : index += 1
        If Not gotString Then
          If ch <> ChrW(0) Then
            skt1_name = skt1_name & ch
          Else
            gotString = True
          End If
        End If
      Next
      gotString = False
      ' Same handling for the 6-byte units field.
      For i = 0 To 5
        ch = ChrW(retPacket(index)) : index += 1
        If Not gotString Then
          If ch <> ChrW(0) Then
            skt1_units = skt1_units & ch
          Else
            gotString = True
          End If
        End If
      Next
      skt1_max = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      skt1_min = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      skt1_test_upper = retPacket(index) > 0 : index += 1
      skt1_upper_limit = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      skt1_test_lower = retPacket(index) > 0 : index += 1
      skt1_lower_limit = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      skt1_beep_on_error = retPacket(index) > 0 : index += 1
      skt1_alarm_on_error = retPacket(index) > 0 : index += 1
      skt1_num_decimals = retPacket(index) : index += 1

      ' The second socket repeats the first socket's 31-byte layout.
      skt2_used = retPacket(index) > 0 : index += 1
      gotString = False
      For i = 0 To 10
        ch = ChrW(retPacket(index)) : index += 1
        If Not gotString Then
          If ch <> ChrW(0) Then
            skt2_name = skt2_name & ch
          Else
            gotString = True
          End If
        End If
      Next
      gotString = False
      For i = 0 To 5
        ch = ChrW(retPacket(index)) : index += 1
        If Not gotString Then
          If ch <> ChrW(0) Then
            skt2_units = skt2_units & ch
          Else
            gotString = True
          End If
        End If
      Next
      skt2_max = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      skt2_min = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      skt2_test_upper = retPacket(index) > 0 : index += 1
      skt2_upper_limit = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      skt2_test_lower = retPacket(index) > 0 : index += 1
      skt2_lower_limit = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      skt2_beep_on_error = retPacket(index) > 0 : index += 1
      skt2_alarm_on_error = retPacket(index) > 0 : index += 1
      skt2_num_decimals = retPacket(index) : index += 1

      ' co_max is a single byte; the other limits are 16-bit.
      co_max = retPacket(index) : index += 1
      co2_max = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      o2_max = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      o2_min = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      h2o_max = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      ' A sign byte of 45 ('-') comes before each dewpoint limit and negates the magnitude that
      ' follows, so 2D 00 32 gives -50.
      minustest = retPacket(index) : index += 1
      dew_max = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      If minustest = 45 Then
        dew_max = -dew_max
      End If
      minustest = retPacket(index) : index += 1
      dew_min = (CInt(retPacket(index)) << 8) + retPacket(index + 1) : index += 2
      If minustest = 45 Then
        dew_min = -dew_min
      End If
      ' The last two bytes exist only on firmware 120 or above; on older firmware flags and
      ' warn_pressure_low keep their zero defaults.
      If fwVer >= 120 Then
        flags = retPacket(index)
        index += 1
        warn_pressure_low = retPacket(index)
        index += 1
      End If
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Packs the options into a payload of 98 bytes, or 100 when fwVer is 120 or above. The fields
  ''' follow the order ReadOnlineConfig decodes, but without the configured byte and without sign
  ''' bytes. Flags are sent as 1 or 0 and numbers as big-endian. Socket names must be at most 11
  ''' characters and units at most 6, since the padding loops assume those lengths; longer strings
  ''' push every later field along.
  ''' </summary>
  Public Function WriteOnlineConfig(ByVal standard As Integer, ByVal warn_mains_fail As Boolean, ByVal alarm_holdoff As Integer, ByVal show_dewpoint_at_pressure As Boolean,
                                    ByVal dim_after As Integer, ByVal seconds_commission_delay As Integer, ByVal minutes_per_reading As Integer,
                                    ByVal minutes_per_reminder As Integer, ByVal work_day_start As Integer, ByVal work_day_end As Integer,
                                    ByVal warn_anytime As Boolean, ByVal remind_anytime As Boolean, ByVal beep_on_error As Boolean,
                                    ByVal alarm_on_error As Boolean, ByVal show_dewpoint_not_h2o As Boolean,
                                    ByVal skt1_used As Boolean, ByVal skt1_name As String, ByVal skt1_units As String,
                                    ByVal skt1_max As Integer, ByVal skt1_min As Integer, ByVal skt1_num_decimals As Integer,
                                    ByVal skt1_test_upper As Boolean, ByVal skt1_upper_limit As Integer,
                                    ByVal skt1_test_lower As Boolean, ByVal skt1_lower_limit As Integer,
                                    ByVal skt1_beep_on_error As Boolean, ByVal skt1_alarm_on_error As Boolean,
                                    ByVal skt2_used As Boolean, ByVal skt2_name As String, ByVal skt2_units As String,
                                    ByVal skt2_max As Integer, ByVal skt2_min As Integer, ByVal skt2_num_decimals As Integer,
                                    ByVal skt2_test_upper As Boolean, ByVal skt2_upper_limit As Integer,
                                    ByVal skt2_test_lower As Boolean, ByVal skt2_lower_limit As Integer,
                                    ByVal skt2_beep_on_error As Boolean, ByVal skt2_alarm_on_error As Boolean,
                                    ByVal co_max As Integer, ByVal co2_max As Integer, ByVal o2_max As Integer, ByVal o2_min As Integer,
                                    ByVal h2o_max As Integer, ByVal dew_max As Integer, ByVal dew_min As Integer, ByVal flags As Byte,
                                    ByVal warn_pressure_secs As Integer) As Boolean
    Dim ts(3) As Byte
    Dim datalen As Integer
    Dim val(0) As Byte
    If fwVer < 120 Then
      datalen = 98
    Else
      datalen = 100
    End If
    ' The ReDim replaces the one-element placeholder with the full payload, all zeros.
    ReDim val(datalen - 1)
    Dim index As Integer = 0
    Dim index2 As Integer
    val(index) = CByte(standard) : index += 1
    If warn_mains_fail Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1

    ' Only the low byte of alarm_holdoff is sent, matching the single byte ReadOnlineConfig reads
    ' back.
    val(index) = CByte(alarm_holdoff And &HFF) : index += 1
    val(index) = CByte((dim_after >> 8) And &HFF) : index += 1
    val(index) = CByte(dim_after And &HFF) : index += 1
    val(index) = CByte((seconds_commission_delay >> 8) And &HFF) : index += 1
    val(index) = CByte(seconds_commission_delay And &HFF) : index += 1
    val(index) = CByte((minutes_per_reading >> 8) And &HFF) : index += 1
    val(index) = CByte(minutes_per_reading And &HFF) : index += 1
    val(index) = CByte((minutes_per_reminder >> 24) And &HFF) : index += 1
    val(index) = CByte((minutes_per_reminder >> 16) And &HFF) : index += 1
    val(index) = CByte((minutes_per_reminder >> 8) And &HFF) : index += 1
    val(index) = CByte(minutes_per_reminder And &HFF) : index += 1
    val(index) = CByte((work_day_start >> 8) And &HFF) : index += 1
    val(index) = CByte(work_day_start And &HFF) : index += 1
    val(index) = CByte((work_day_end >> 8) And &HFF) : index += 1
    val(index) = CByte(work_day_end And &HFF) : index += 1

    If warn_anytime Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    If remind_anytime Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    If beep_on_error Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    If alarm_on_error Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    If show_dewpoint_not_h2o Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    If show_dewpoint_at_pressure Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1

    If skt1_used Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1

    ' Copies the name one character per byte, so each character needs a code of 0–255 for CByte.
    index2 = 0
    While index2 < skt1_name.Length
      val(index) = CByte(AscW(skt1_name(index2)))
      index += 1
      index2 += 1
    End While
    ' index2 continues from the name length, so the NUL padding fills the field up to exactly 11
    ' bytes.
    While index2 < 11
      val(index) = CByte(0)
      index += 1
      index2 += 1
    End While
    index2 = 0
    While index2 < skt1_units.Length
      val(index) = CByte(AscW(skt1_units(index2)))
      index += 1
      index2 += 1
    End While
    ' Pads the units field the same way, to 6 bytes.
    While index2 < 6
      val(index) = CByte(0)
      index += 1
      index2 += 1
    End While

    val(index) = CByte((skt1_max >> 8) And &HFF) : index += 1
    val(index) = CByte(skt1_max And &HFF) : index += 1
    val(index) = CByte((skt1_min >> 8) And &HFF) : index += 1
    val(index) = CByte(skt1_min And &HFF) : index += 1

    If skt1_test_upper Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    val(index) = CByte((skt1_upper_limit >> 8) And &HFF) : index += 1
    val(index) = CByte(skt1_upper_limit And &HFF) : index += 1
    If skt1_test_lower Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    val(index) = CByte((skt1_lower_limit >> 8) And &HFF) : index += 1
    val(index) = CByte(skt1_lower_limit And &HFF) : index += 1
    If skt1_beep_on_error Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    If skt1_alarm_on_error Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    val(index) = CByte(skt1_num_decimals) : index += 1

    If skt2_used Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1

    index2 = 0
    While index2 < skt2_name.Length
      val(index) = CByte(AscW(skt2_name(index2)))
      index += 1
      index2 += 1
    End While
    While index2 < 11
      val(index) = CByte(0)
      index += 1
      index2 += 1
    End While
    index2 = 0
    While index2 < skt2_units.Length
      val(index) = CByte(AscW(skt2_units(index2)))
      index += 1
      index2 += 1
    End While
    While index2 < 6
      val(index) = CByte(0)
      index += 1
      index2 += 1
    End While

    val(index) = CByte((skt2_max >> 8) And &HFF) : index += 1
    val(index) = CByte(skt2_max And &HFF) : index += 1
    val(index) = CByte((skt2_min >> 8) And &HFF) : index += 1
    val(index) = CByte(skt2_min And &HFF) : index += 1

    If skt2_test_upper Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    val(index) = CByte((skt2_upper_limit >> 8) And &HFF) : index += 1
    val(index) = CByte(skt2_upper_limit And &HFF) : index += 1
    If skt2_test_lower Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    val(index) = CByte((skt2_lower_limit >> 8) And &HFF) : index += 1
    val(index) = CByte(skt2_lower_limit And &HFF) : index += 1
    If skt2_beep_on_error Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    If skt2_alarm_on_error Then
      val(index) = 1
    Else
      val(index) = 0
    End If : index += 1
    val(index) = CByte(skt2_num_decimals) : index += 1

    ' co_max has the same one-byte width it has on the read side.
    val(index) = CByte(co_max And &HFF) : index += 1
    val(index) = CByte((co2_max >> 8) And &HFF) : index += 1
    val(index) = CByte(co2_max And &HFF) : index += 1

    val(index) = CByte((o2_max >> 8) And &HFF) : index += 1
    val(index) = CByte(o2_max And &HFF) : index += 1
    val(index) = CByte((o2_min >> 8) And &HFF) : index += 1
    val(index) = CByte(o2_min And &HFF) : index += 1

    val(index) = CByte((h2o_max >> 8) And &HFF) : index += 1
    val(index) = CByte(h2o_max And &HFF) : index += 1

    ' Negative limits go out as 16-bit two's complement, so -5 is sent as FF FB.
    val(index) = CByte((dew_max >> 8) And &HFF) : index += 1
    val(index) = CByte(dew_max And &HFF) : index += 1
    val(index) = CByte((dew_min >> 8) And &HFF) : index += 1
    val(index) = CByte(dew_min And &HFF) : index += 1
    ' Older firmware expects two fewer bytes, so flags and the warning value are left out.
    If fwVer >= 120 Then
      val(index) = flags
      index += 1
      ' Only the low byte of warn_pressure_secs is sent.
      val(index) = CByte(warn_pressure_secs And &HFF)
      index += 1
    End If

    If Response(2, 2, F5E_CMD_IDS.CMD_ONLINE_OPTIONS_WRITE, ts, val, 1000, NUM_RETRIES) Then
      ' Besides the ACK, the second reply byte must echo the command.
      If ts(0) = ACK AndAlso ts(1) = F5E_CMD_IDS.CMD_ONLINE_OPTIONS_WRITE Then
        Return True
      Else
        Return False
      End If
    Else
      Return False
    End If

  End Function

  ''' <summary>
  ''' The reply is 3 bytes. Success requires ACK as the third byte as well as the first, and a
  ''' failed read gives False.
  ''' </summary>
  Public Function TestMMC() As Boolean
    Dim val(2) As Byte
    Dim ok As Boolean = False
    If Response(3, 3, F5E_CMD_IDS.CMD_TEST_MMC, val, Nothing, 1000, NUM_RETRIES) Then
      ok = (val(2) = ACK)
    End If
    Return ok
  End Function

  ''' <summary>
  ''' Expects a 3-byte reply with ACK in the third byte, allowing 2 s. It then power-cycles the
  ''' sensors with a 500 ms gap whether or not the reply was good; the result reflects only the
  ''' reply.
  ''' </summary>
  Public Function ResetCozirSensor() As Boolean
    Dim ts(3) As Byte   ' timestamp byte, which is ignored in this case
    Dim ok As Boolean = False

    Dim t0 As Date = System.DateTime.Now
    If Response(3, 3, F5E_CMD_IDS.CMD_RESET_CO2_SENSOR, ts, Nothing, 2000, NUM_RETRIES) Then
      ok = (ts(2) = ACK)
    End If
    Dim t1 As Date = System.DateTime.Now
    SetSensorsPower(False)
    Threading.Thread.Sleep(500)
    SetSensorsPower(True)

    Return ok
  End Function

  ''' <summary>
  ''' Makes up to three attempts, each after a 1.5 s pause, to read a 141-byte reply, and returns
  ''' bytes 2 to 138 decoded as UTF-8. If all three fail, str is "Failed" and the result is False.
  ''' With Response's own retries, the worst case takes about 10.5 s.
  ''' </summary>
  Public Function InspectCozirSensor(<Runtime.InteropServices.Out()> ByRef str As String) As Boolean
    Dim ts(152) As Byte   ' timestamp byte, which is ignored in this case
    Dim ok As Boolean = False
    str = ""
    For i As Integer = 0 To 2
      str = "Failed"
      System.Threading.Thread.Sleep(1500)
      If Response(141, 141, F5E_CMD_IDS.CMD_GET_COZIR_INFO, ts, Nothing, 2000, NUM_RETRIES) Then
        str = Encoding.UTF8.GetString(ts, 2, 137)
        ok = True
        Exit For
      End If
    Next
    Return ok
  End Function

  ' Gets the cozir Ax calibration parameter values.
  Public Function InspectCozirSensorValues(<Runtime.InteropServices.Out()> ByRef ver As Integer,
                                           <Runtime.InteropServices.Out()> ByRef zero As Double,
                                           <Runtime.InteropServices.Out()> ByRef span As Double,
                                           <Runtime.InteropServices.Out()> ByRef tcal As Double) As Boolean
    ' Fetches the same text as InspectCozirSensor, but an attempt counts only if the trimmed text
    ' starts with "*Ver="; the values are then parsed from fixed character positions. The outputs
    ' stay at zero when no attempt succeeds.
    Dim ts(152) As Byte   ' timestamp byte, which is ignored in this case
    Dim ok As Boolean = False
    Dim str As String = ""
    Dim vst As String
    ver = 0
    zero = 0.0
    span = 0.0
    tcal = 0.0

    For i As Integer = 0 To 2
      str = "Failed"
      System.Threading.Thread.Sleep(1500)
      If Response(141, 141, F5E_CMD_IDS.CMD_GET_COZIR_INFO, ts, Nothing, 2000, NUM_RETRIES) Then
        str = Encoding.UTF8.GetString(ts, 2, 137)
        str = str.TrimEnd(New Char() {" "c})

        If str.StartsWith("*Ver=") Then
          ok = True
          Exit For
        End If
      End If
    Next

    If ok Then
      ' Version Number
      vst = str.Substring(5, 3)
      ' The version is the three characters after "*Ver=", at positions 5–7; Integer.Parse throws
      ' if they are not a number.
      ver = Integer.Parse(vst)

      ' Zero point calibration
      vst = str.Substring(14, 7)
      ' Zero and span are seven- and six-character integers in millionths, so "0123456" becomes
      ' 0.123456.
      zero = Integer.Parse(vst)
      zero = zero / 1000000.0

      ' Span point calibration
      vst = str.Substring(27, 6)
      span = Integer.Parse(vst)
      span = span / 1000000.0

      '  Temperature calibration
      vst = str.Substring(39, 4)
      ' The temperature is a four-character value at positions 39–42, reduced by 2731 and divided
      ' by 10: "2981" gives (2981 - 2731) / 10 = 25.0.
      tcal = Integer.Parse(vst)
      tcal = tcal - 2731.0
      tcal = tcal / 10.0

    End If
    Return ok
  End Function

  ''' <summary>
  ''' Sends zero, span and temperature as three commands in that order, each only if the previous
  ''' one was acknowledged. Zero and span are 32-bit big-endian, temperature 16-bit. Pauses of 1.5 s
  ''' before the first command and 500 ms between and after them space out the exchanges. The 3-byte
  ''' ts array is large enough for the two-byte replies.
  ''' </summary>
  Public Function SetCo2SensorCalValues(ByVal co2Zero As Integer, ByVal co2Span As Integer, ByVal co2Temp As Integer) As Boolean
    Dim ts(2) As Byte   ' timestamp byte, which is ignored in this case
    Dim dataSet(3) As Byte
    Dim dataTemp(1) As Byte
    Dim ok As Boolean = True

    System.Threading.Thread.Sleep(1500)

    dataSet(0) = CByte((co2Zero >> 24) And &HFF)
    dataSet(1) = CByte((co2Zero >> 16) And &HFF)
    dataSet(2) = CByte((co2Zero >> 8) And &HFF)
    dataSet(3) = CByte(co2Zero And &HFF)
    If Not Response(2, 2, F5E_CMD_IDS.CMD_SET_CO2_ZERO, ts, dataSet, 1500, NUM_RETRIES) Then
      ok = False
    End If

    If ok Then
      System.Threading.Thread.Sleep(500)
      dataSet(0) = CByte((co2Span >> 24) And &HFF)
      dataSet(1) = CByte((co2Span >> 16) And &HFF)
      dataSet(2) = CByte((co2Span >> 8) And &HFF)
      dataSet(3) = CByte(co2Span And &HFF)
      If Not Response(2, 2, F5E_CMD_IDS.CMD_SET_CO2_SPAN, ts, dataSet, 1500, NUM_RETRIES) Then
        ok = False
      End If
    End If


    If ok Then
      System.Threading.Thread.Sleep(500)
      dataTemp(0) = CByte((co2Temp >> 8) And &HFF)
      dataTemp(1) = CByte(co2Temp And &HFF)
      If Not Response(2, 2, F5E_CMD_IDS.CMD_SET_CO2_TEMP, ts, dataTemp, 1500, NUM_RETRIES) Then
        ok = False
      End If
    End If

    System.Threading.Thread.Sleep(500)
    Return ok

  End Function

  ''' <summary>
  ''' Like TestMMC: a 3-byte reply whose third byte must be ACK.
  ''' </summary>
  Public Function CheckCO2AutoCalDisabled() As Boolean
    Dim val(2) As Byte
    Dim ok As Boolean = False
    If Response(3, 3, F5E_CMD_IDS.CMD_TEST_CO2_AUTO_CAL_DISABLED, val, Nothing, 1000, NUM_RETRIES) Then
      ok = (val(2) = ACK)
    End If
    Return ok
  End Function
  ''' <summary>
  ''' Activate 32 KHz calibration on the 32 KHz output
  ''' </summary>
  Public Function RTCCCalOn() As Boolean
    Dim ts(3) As Byte   ' timestamp byte, which is ignored in this case
    Dim ok As Boolean = False

    ' Uses the 50 ms budget, retries included, so a slow acknowledge counts as failure.
    If Response(2, 2, F5E_CMD_IDS.CMD_RTCC_CAL_ON, ts, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ok = True
    End If
    Return ok
  End Function

  ''' <summary>
  ''' Disable 32 KHz calibration on the 32 KHz output
  ''' </summary>
  Public Function RTCCCalOff() As Boolean
    Dim ts(3) As Byte   ' timestamp byte, which is ignored in this case
    Dim ok As Boolean = False

    If Response(2, 2, F5E_CMD_IDS.CMD_RTCC_CAL_OFF, ts, Nothing, LONG_TIMEOUT_MS, NUM_RETRIES) Then
      ok = True
    End If
    Return ok
  End Function

  ''' <summary>
  ''' Set calibration value - param is signed byte
  ''' </summary>
  Public Function RTCCCalSet(ByVal cal As Byte) As Boolean
    Dim ts(3) As Byte   ' timestamp byte, which is ignored in this case
    Dim val(0) As Byte
    Dim ok As Boolean = False
    ' The byte is sent as is, so a negative calibration must be passed as its two's complement: -3
    ' becomes 253.
    val(0) = cal

    If Response(2, 2, F5E_CMD_IDS.CMD_RTCC_CAL_SET, ts, val, 1000, NUM_RETRIES) Then
      ok = True
    End If
    Return ok
  End Function

  ''' <summary>
  ''' The serial number claimed by the last Open, kept even if that open failed; it is empty before
  ''' any Open and after Close.
  ''' </summary>
  Public ReadOnly Property UsbSerialNumber() As String
    Get
      Return openSerialNumber
    End Get
  End Property

End Class
