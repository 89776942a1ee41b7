' STAND-IN for the handheld serial driver's receive event: Mono's SerialPort never raises
' DataReceived. While Form_Menu exists, a background thread raises it for SerialPort1 whenever
' bytes are waiting, so RxData runs on a thread of its own as on the handheld.
Imports System.IO.Ports
Imports System.Reflection
Imports System.Threading

Partial Class Form_Menu

    Private Sub Serial_Events_Start(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Port As SerialPort = SerialPort1
        Dim Raise As MethodInfo = GetType(SerialPort).GetMethod("OnDataReceived", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {GetType(SerialDataReceivedEventArgs)}, Nothing)
        Dim Args As Object = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {SerialData.Chars}, Nothing)
        Dim Pump As New Thread(Sub()
                                   Do Until IsDisposed
                                       Try
                                           If Port.IsOpen AndAlso Port.BytesToRead > 0 Then
                                               Raise.Invoke(Port, New Object() {Args})
                                           Else
                                               Thread.Sleep(10)
                                           End If
                                       Catch ex As Exception
                                           Thread.Sleep(10)
                                       End Try
                                   Loop
                               End Sub)
        Pump.IsBackground = True
        Pump.Start()
    End Sub

End Class
