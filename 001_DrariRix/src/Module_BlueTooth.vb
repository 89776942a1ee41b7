''' <summary>
''' Bluetooth routines called by Print_Out, through the handheld's library Calib.BluetoothLibNet.
''' Device_Set connects the printer found by BlueTooth_Inquiry to a serial port and points
''' Form_Menu.SerialPort1 at it; DefaultDevice then makes later prints use that port as is.
''' </summary>
Module Module_BlueTooth
    Public DefaultDevice As Boolean
    Private Devices() As Calib.BluetoothLibNet.BTDevice

    ''' <summary>Starts the library; False on failure.</summary>
    Public Function BlueTooth_Init() As Boolean
        Return Calib.BluetoothLibNet.Api.BTInitialize() = 0
    End Function

    ''' <summary>Searches for devices in range; False when none is found.</summary>
    Public Function BlueTooth_Inquiry() As Boolean
        Devices = Calib.BluetoothLibNet.Api.BTInquiry()
        Return Devices.Length > 0
    End Function

    ''' <summary>Connects the first device found to a serial port and selects that port.</summary>
    Public Function Device_Set() As Boolean
        Dim PortName As String = ""
        If Calib.BluetoothLibNet.Api.BTConnectSerial(Devices(0).Address, PortName) <> 0 Then
            Return False
        End If
        Form_Menu.SerialPort1.PortName = PortName
        DefaultDevice = True
        Return True
    End Function

End Module
