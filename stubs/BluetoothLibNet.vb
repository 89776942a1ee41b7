' STAND-IN for the handheld's Bluetooth library Calib.BluetoothLibNet, which cannot be had here.
' Its "devices in range" are the printer stand-ins (stubs/Printer) running on this machine: each
' announces itself with a file in the folder named by BT_STANDIN_DIR (default: the temp folder's
' bt-standin) holding three lines: name, address and its serial line. A device whose line is gone
' is no longer running. Connecting a device gives its line as the serial port.
Imports System.IO

Namespace Global.Calib.BluetoothLibNet

    Public Class BTDevice
        Public Name As String
        Public Address As String
        Friend Line As String
    End Class

    Public Class Api
        Private Shared Initialized As Boolean
        Private Shared Found As New List(Of BTDevice)

        ''' <summary>The folder where the running printer stand-ins announce themselves.</summary>
        Private Shared Function AnnounceFolder() As String
            Dim Dir As String = Environment.GetEnvironmentVariable("BT_STANDIN_DIR")
            If String.IsNullOrEmpty(Dir) Then
                Dir = Path.Combine(Path.GetTempPath(), "bt-standin")
            End If
            Return Dir
        End Function

        ''' <summary>0 on success.</summary>
        Public Shared Function BTInitialize() As Integer
            Initialized = True
            Return 0
        End Function

        Public Shared Function BTDeInitialize() As Integer
            Initialized = False
            Found.Clear()
            Return 0
        End Function

        ''' <summary>The devices in range; none before BTInitialize.</summary>
        Public Shared Function BTInquiry() As BTDevice()
            Dim Folder As String = AnnounceFolder()
            Found.Clear()
            If Initialized AndAlso Directory.Exists(Folder) Then
                For Each f As String In Directory.GetFiles(Folder, "*.txt")
                    Dim Lines() As String = File.ReadAllLines(f)
                    If Lines.Length >= 3 AndAlso File.Exists(Lines(2)) Then
                        Found.Add(New BTDevice With {.Name = Lines(0), .Address = Lines(1), .Line = Lines(2)})
                    End If
                Next
            End If
            Return Found.ToArray()
        End Function

        ''' <summary>Connects a device found by BTInquiry to a serial port; 0 on success.</summary>
        Public Shared Function BTConnectSerial(ByVal Address As String, ByRef PortName As String) As Integer
            Dim Device As BTDevice = Found.Find(Function(d) d.Address = Address)
            If Device Is Nothing OrElse Not File.Exists(Device.Line) Then
                Return -1
            End If
            PortName = Device.Line
            Return 0
        End Function
    End Class

End Namespace
