' Stand-in for the FTDI FT232 USB chip and the F5E unit behind it; neither is on this machine.
' FTDI232Driver is the chip's port with only the members the Driver calls; F5EUnit, beside it,
' is the one attached unit that answers what is written to the port.
Public Class FTDI232Driver

  Public Enum FT_STATUS
    FT_OK
    FT_OTHER_ERROR
  End Enum

  Public Enum DEVICE_INFO
    SERIAL_NUMBER
    DESCRIPTION
  End Enum

  Public Enum PURGE
    SendAndReceiveBuffers = 3
  End Enum

  Public Enum BAUD_RATE
    FT_BAUD_115200 = 115200
    FT_BAUD_230400 = 230400
  End Enum

  Public Enum WORD_LENGTH
    FT_BITS_8 = 8
  End Enum

  Public Enum STOP_BITS
    FT_STOP_BITS_1 = 0
  End Enum

  Public Enum PARITY
    FT_PARITY_NONE = 0
  End Enum

  ''' <summary>The units attached to this machine's USB.</summary>
  Friend Shared ReadOnly Units As New List(Of F5EUnit) From {New F5EUnit("FT5E0001")}

  Private unit As F5EUnit

  Public Shared Function NumberOfDevices(ByRef count As UInt32) As FT_STATUS
    count = CUInt(Units.Count)
    Return FT_STATUS.FT_OK
  End Function

  Public Shared Function DeviceInfo(ByVal index As UInt32, ByRef value As String, ByVal info As DEVICE_INFO) As FT_STATUS
    If index >= Units.Count Then
      Return FT_STATUS.FT_OTHER_ERROR
    End If
    If info = DEVICE_INFO.SERIAL_NUMBER Then
      value = Units(CInt(index)).UsbSerial
    Else
      value = F5EUnit.DESCRIPTION
    End If
    Return FT_STATUS.FT_OK
  End Function

  ''' <summary>Opens the unit with this serial number; a unit another port holds open is refused.</summary>
  Public Function Open(ByVal serial As String, ByVal info As DEVICE_INFO) As Boolean
    SyncLock Units
      For Each u As F5EUnit In Units
        If u.UsbSerial = serial AndAlso Not u.InUse Then
          u.InUse = True
          unit = u
          Return True
        End If
      Next
    End SyncLock
    Return False
  End Function

  Public Sub Close()
    If unit IsNot Nothing Then
      unit.InUse = False
      unit = Nothing
    End If
  End Sub

  Public ReadOnly Property IsOpen As Boolean
    Get
      Return unit IsNot Nothing
    End Get
  End Property

  Public Function SetBaudRate(ByVal baud As BAUD_RATE) As Boolean
    Return IsOpen
  End Function

  Public Function SetDataCharacteristics(ByVal bits As WORD_LENGTH, ByVal stopBits As STOP_BITS, ByVal par As PARITY) As Boolean
    Return IsOpen
  End Function

  Public Function SetUSBParameters(ByVal inSize As Integer, ByVal outSize As Integer) As Boolean
    Return IsOpen
  End Function

  Public Function SetTimeouts(ByVal readMS As Integer, ByVal writeMS As Integer) As Boolean
    Return IsOpen
  End Function

  ''' <summary>The unit raises CTS whenever it is attached and open.</summary>
  Public Function GetCTS() As Boolean
    Return IsOpen
  End Function

  Public Function PurgeIO(ByVal mask As PURGE) As Boolean
    If IsOpen Then
      unit.Output.Clear()
    End If
    Return IsOpen
  End Function

  Public ReadOnly Property NumInBytes As UInt32
    Get
      If Not IsOpen Then
        Return 0
      End If
      Return CUInt(unit.Output.Count)
    End Get
  End Property

  ''' <summary>Moves what the unit has sent into buffer, as much as fits, and returns the count.</summary>
  Public Function ReadBytes(ByVal buffer() As Byte) As UInt32
    If Not IsOpen Then
      Return 0
    End If
    unit.Prompt()
    Dim n As Integer = 0
    While n < buffer.Length AndAlso unit.Output.Count > 0
      buffer(n) = unit.Output.Dequeue()
      n += 1
    End While
    Return CUInt(n)
  End Function

  Public Function WriteBytes(ByVal buffer() As Byte, ByVal count As Integer) As Boolean
    If Not IsOpen Then
      Return False
    End If
    Dim data(count - 1) As Byte
    Array.Copy(buffer, data, count)
    unit.Receive(data)
    Return True
  End Function

End Class
