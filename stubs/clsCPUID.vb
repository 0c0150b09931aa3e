''' <summary>
''' STAND-IN for the hardware-monitoring SDK and its device: the SDK's native DLL and its driver are
''' not to be had here. It reads the devices and sensors from the text file named by the environment
''' variable CPUIDSDK_SENSORS, one item a line, a line starting with '#' a comment:
'''   DEVICE;&lt;device class&gt;;&lt;name&gt;
'''   SENSOR;&lt;sensor class&gt;;&lt;name&gt;;&lt;value with a '.' decimal&gt;
''' each SENSOR belonging to the last DEVICE above it. RefreshInformation reads the file again. It
''' holds no licence: once it can read the file it reports the SDK's trial state.
''' </summary>
Public Class clsCPUID

    Private Class SensorItem
        Public SensorClass As Integer
        Public Name As String
        Public Value As Single
    End Class

    Private Class DeviceItem
        Public DeviceClass As Integer
        Public Name As String
        Public Sensors As New List(Of SensorItem)
    End Class

    Private Devices As New List(Of DeviceItem)

    Public Sub CreateInstance()
        Devices.Clear()
    End Sub

    Public Sub DestroyInstance()
        Devices.Clear()
    End Sub

    Public Function Init(ByVal szDllPath As String, ByVal szDllFilename As String, ByVal nConfigFlags As Integer, ByRef nErrorCode As Integer, ByRef nExtendedErrorCode As Integer) As Boolean
        If Not ReadSensorsFile() Then
            nErrorCode = 2
            nExtendedErrorCode = 0
            Return False
        End If
        ' Trial state of the SDK: error 1, reason 1.
        nErrorCode = 1
        nExtendedErrorCode = 1
        Return True
    End Function

    Public Sub Close()
        Devices.Clear()
    End Sub

    Public Sub RefreshInformation()
        ReadSensorsFile()
    End Sub

    Public Function GetNumberOfDevices() As Integer
        Return Devices.Count
    End Function

    Public Function GetDeviceName(ByVal nDevice As Integer) As String
        Return Devices(nDevice).Name
    End Function

    Public Function GetDeviceClass(ByVal nDevice As Integer) As Integer
        Return Devices(nDevice).DeviceClass
    End Function

    Public Function GetNumberOfSensors(ByVal nDevice As Integer, ByVal nSensorClass As Integer) As Integer
        Return SensorsOfClass(nDevice, nSensorClass).Count
    End Function

    Public Function GetSensorInfos(ByVal nDevice As Integer, ByVal nSensor As Integer, ByVal nSensorClass As Integer, ByRef nSensorID As Integer, ByRef sName As String, ByRef nRawValue As Integer, ByRef nValue As Single, ByRef nAverage As Single, ByRef nMin As Single) As Boolean
        Dim lSensors As List(Of SensorItem) = SensorsOfClass(nDevice, nSensorClass)
        If nSensor < 0 Or nSensor >= lSensors.Count Then Return False
        nSensorID = nSensor
        sName = lSensors(nSensor).Name
        nValue = lSensors(nSensor).Value
        nAverage = nValue
        nMin = nValue
        Return True
    End Function

    Private Function SensorsOfClass(ByVal nDevice As Integer, ByVal nSensorClass As Integer) As List(Of SensorItem)
        If nDevice < 0 Or nDevice >= Devices.Count Then Return New List(Of SensorItem)
        Return Devices(nDevice).Sensors.FindAll(Function(s) s.SensorClass = nSensorClass)
    End Function

    ''' <summary>
    ''' Reads the file named by CPUIDSDK_SENSORS; False, with the last list kept, when it can't.
    ''' </summary>
    Private Function ReadSensorsFile() As Boolean
        Dim sLines() As String
        Try
            sLines = IO.File.ReadAllLines(Environment.GetEnvironmentVariable("CPUIDSDK_SENSORS"))
        Catch
            Return False
        End Try

        Dim lDevices As New List(Of DeviceItem)
        For Each sLine As String In sLines
            Dim sParts() As String = Split(Trim(sLine), ";")
            If sParts(0) = "DEVICE" And UBound(sParts) >= 2 Then
                lDevices.Add(New DeviceItem With {.DeviceClass = CInt(sParts(1)), .Name = sParts(2)})
            ElseIf sParts(0) = "SENSOR" And UBound(sParts) >= 3 And lDevices.Count > 0 Then
                lDevices(lDevices.Count - 1).Sensors.Add(New SensorItem With {.SensorClass = CInt(sParts(1)), .Name = sParts(2), .Value = Single.Parse(sParts(3), Globalization.CultureInfo.InvariantCulture)})
            End If
        Next
        Devices = lDevices
        Return True
    End Function

End Class
