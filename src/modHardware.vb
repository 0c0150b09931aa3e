''' <summary>
''' Polls a hardware-sensor SDK and turns every device's readings into one delimited text record,
''' while also keeping per-class summary arrays of name, temperature and utilization.
''' InitializeCPUID creates SDKInstance, loads the SDK library and sets bFirstCheck, so the next
''' GetHardwareInfo call writes a detailed log of every device and sensor and then clears the flag.
''' Each GetHardwareInfo call moves the current arrays into the Last* arrays and rebuilds the
''' current ones from scratch. It then walks each device through nine sensor classes, appending
''' every reading to the record, and afterwards picks one temperature per CPU and motherboard from
''' the collected readings. It also keeps a ten-sample rolling record of how long each poll took,
''' and shuts the application down when the average exceeds 3000 ms.
''' </summary>
Module modHardware
    ''' <summary>
    ''' GetHardwareInfo sets Temperature and Utilization to -1 for each device it adds, so -1 means
    ''' no matching sensor was found; both fields hold whole numbers, so sensor readings lose their
    ''' decimals when stored here.
    ''' </summary>
    Public Structure DeviceInfo
        Dim Temperature As Integer
        Dim Utilization As Integer
        Dim Name As String
    End Structure
    ''' <summary>
    ''' These arrays are rebuilt on every poll. Element 0 is an empty placeholder left by ReDim(0),
    ''' and devices start at index 1, so UBound always points at the most recently added device.
    ''' Example: two CPUs give indices 0 to 2, with data in 1 and 2.
    ''' </summary>
    Public MotherboardDevice() As DeviceInfo
    Public CPUDevice() As DeviceInfo
    Public GPUDevice() As DeviceInfo
    Public DiskDevice() As DeviceInfo

    ''' <summary>
    ''' These hold the previous poll's arrays. At the end of each poll they are resized to the
    ''' current upper bounds, so both sets line up index for index.
    ''' </summary>
    Public LastMotherboardDevice() As DeviceInfo
    Public LastCPUDevice() As DeviceInfo
    Public LastGPUDevice() As DeviceInfo
    Public LastDiskDevice() As DeviceInfo

    ''' <summary>
    ''' Durations of the last ten polls in milliseconds, with the oldest in slot 0 and the newest in
    ''' slot 9; the slots start at zero.
    ''' </summary>
    Public HWInfoObtainTime(9) As Integer

    ''' <summary>
    ''' Returns the sections of every device, joined with no separator between devices, and
    ''' refreshes the summary arrays as a side effect. It needs SDKInstance from InitializeCPUID.
    ''' </summary>
    Function GetHardwareInfo() As String
        ' A runtime error in any statement continues at the next statement, so a failed SDK call
        ' leaves its out variables holding whatever the previous call put there.
        On Error Resume Next
        Dim K As Byte
        ' lTime is read again at the end of the function, both for the duration sample and for the
        ' first-check log line.
        lTime = Environment.TickCount
        ' Plain assignment makes Last* refer to the previous arrays. The ReDim lines below then
        ' give the current names new one-element arrays, so the previous poll's data survives in
        ' Last*.
        LastMotherboardDevice = MotherboardDevice
        LastCPUDevice = CPUDevice
        LastGPUDevice = GPUDevice
        LastDiskDevice = DiskDevice
        ReDim MotherboardDevice(0)
        ReDim CPUDevice(0)
        ReDim GPUDevice(0)
        ReDim DiskDevice(0)

        Dim bAns As Boolean
        Dim nDeviceClass As Integer
        Dim nNumberOfSensors As Integer
        Dim nSensorID As Integer
        Dim sName As String
        Dim nAverage As Single
        Dim nMin As Single
        Dim currentValue As Single
        Dim nObtainTime As Integer

        Dim nNumberOfDevices As Integer
        Dim nDevice As Integer
        Dim nSensor As Integer
        Dim nCoreCount As Integer
        Dim nCoresTemp As Integer
        Dim nCoresSensorTemp As Integer
        Dim nCPUTemp As Integer

        Dim nMBLowestTemp As Integer
        Dim nMBTemp As Integer
        Dim nMBSysTemp As Integer
        Dim nMBThrmTemp As Integer

        Dim sSensorName As String = ""
        Dim sConcatStr As String = ""

        ' The device count and every sensor value read below come from this refresh.
        Call SDKInstance.RefreshInformation() 'VERY IMPORTANT!!!!
        nNumberOfDevices = SDKInstance.GetNumberOfDevices()
        ' bFirstCheck is cleared at the end of this call, so the verbose log is written once per
        ' InitializeCPUID.
        If bFirstCheck Then
            WriteLog("Beldadex HardMon Utility: -------------------------------------------")
            WriteLog("Beldadex HardMon Utility: Starting GetHardwareInfo...")
            WriteLog("Beldadex HardMon Utility: -------------------------------------------")
            WriteLog("Beldadex HardMon Utility: Devices detected " & nNumberOfDevices)
        End If
        K = 0
        For nDevice = 0 To nNumberOfDevices - 1
            If K < 255 Then
                K += 1
            Else
                K = 0
                Exit For
            End If
            sName = SDKInstance.GetDeviceName(nDevice)
            nDeviceClass = SDKInstance.GetDeviceClass(nDevice)
            '####<CPU NAME>###<CPU CLASS>;CLASS-SENSOR_NAME=SENSOR_VALUE...
            'content example: ####Intel Core i5-4460 CPU @ 3.20GHz###4
            '             ;VOLTAGE-Vcore=0.85;TEMP-CPU=39;TEMP-Motherboard=38;FAN-Fan1=1500;CLOCKSPEED-CPU=3200
            'If the device has more than one temperature sensor, The first is major.
            'If it does not listed in "main" sensor list, return the minimum value listed.

            nCoreCount = 0
            ' These per-device candidates are reset so one device's readings never carry into the
            ' next; later, only values above zero count as found.
            nCoresTemp = 0
            nCPUTemp = 0
            nCoresSensorTemp = 0
            nMBLowestTemp = 0
            nMBTemp = 0
            nMBSysTemp = 0
            nMBThrmTemp = 0

            '### Untuk information
            sConcatStr += "####" & sName & "###" & nDeviceClass
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: #" & nDevice + 1 & ". Device """ & sName & """ (Class = " & nDeviceClass & ")")
            ' The class value decides which summary array gets a new slot: 4 goes to CPUDevice, 16
            ' to DiskDevice, 32 to GPUDevice and 1024 to MotherboardDevice. Any other class gets
            ' only its text section.
            Select Case nDeviceClass
                Case 4
                    ' ReDim Preserve grows the array by one and keeps the earlier devices. Every
                    ' later write in this iteration goes to UBound, which is this new slot.
                    ReDim Preserve CPUDevice(UBound(CPUDevice) + 1)
                    With CPUDevice(UBound(CPUDevice))
                        .Name = sName
                        .Temperature = -1
                        .Utilization = -1
                    End With

                    nCoreCount = 0
                    nCoresTemp = 0
                Case 16
                    ReDim Preserve DiskDevice(UBound(DiskDevice) + 1)
                    With DiskDevice(UBound(DiskDevice))
                        .Name = sName
                        .Temperature = -1
                        .Utilization = -1
                    End With
                Case 32
                    ReDim Preserve GPUDevice(UBound(GPUDevice) + 1)
                    With GPUDevice(UBound(GPUDevice))
                        .Name = sName
                        .Temperature = -1
                        .Utilization = -1
                    End With
                Case 1024
                    ReDim Preserve MotherboardDevice(UBound(MotherboardDevice) + 1)
                    With MotherboardDevice(UBound(MotherboardDevice))
                        .Name = sName
                        .Temperature = -1
                        .Utilization = -1
                    End With
            End Select
            ' --- CLASS_VOLTAGE
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Device """ & sName & """ get sensors of CLASS_VOLTAGE...")
            ' Each sensor loop passes the same class value to GetNumberOfSensors and
            ' GetSensorInfos. It appends ";PREFIX-name=value" only when GetSensorInfos returns
            ' True; voltages are rounded to two decimals.
            nNumberOfSensors = SDKInstance.GetNumberOfSensors(nDevice, 4096)
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensors detected " & nNumberOfSensors)
            ' K counts iterations of this loop. It reaches 255 after the 255th sensor, and the
            ' 256th iteration exits, so at most 255 sensors of one class are read. The same guard
            ' repeats in every sensor loop below.
            K = 0
            For nSensor = 0 To nNumberOfSensors - 1
                If K < 255 Then
                    K += 1
                Else
                    K = 0
                    Exit For
                End If
                ' Only sSensorName and currentValue from the out arguments are used; nObtainTime
                ' is reused later as a sum of poll durations.
                bAns = SDKInstance.GetSensorInfos(nDevice, nSensor, 4096, nSensorID, sSensorName, nObtainTime, currentValue, nAverage, nMin)
                If bAns Then
                    ' The & operator turns the rounded number into text using the current
                    ' culture's number format.
                    sConcatStr += ";VOLTAGE-" & sSensorName & "=" & Math.Round(currentValue, 2)
                    If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensor " & nSensor + 1 & " """ & sSensorName & """ Value = " & Math.Round(currentValue, 2))
                End If
            Next
            'CLASS_TEMPERATURE

            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Device """ & sName & """ get sensors of CLASS_TEMPERATURE...")
            ' Every temperature reading is appended to the record to one decimal place. For the
            ' four known classes, the reading is also kept as a candidate for the summary
            ' temperature chosen after all sensors have been read.
            nNumberOfSensors = SDKInstance.GetNumberOfSensors(nDevice, 8192)
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensors detected " & nNumberOfSensors)
            K = 0
            For nSensor = 0 To nNumberOfSensors - 1
                If K < 255 Then
                    K += 1
                Else
                    K = 0
                    Exit For
                End If
                bAns = SDKInstance.GetSensorInfos(nDevice, nSensor, 8192, nSensorID, sSensorName, nObtainTime, currentValue, nAverage, nMin)
                If bAns Then
                    '--- CPU Temperatures: CORE COUNT, AVERAGE
                    '--- Motherboard Temperatures: SYS, THRM, MAINBOARD, FIRST
                    sConcatStr += ";TEMP-" & sSensorName & "=" & Math.Round(currentValue, 1)
                    Select Case nDeviceClass
                        Case 4
                            ' Names containing "Core #" are summed and counted so they can be
                            ' averaged. A name containing "Cores" is kept as a single value. Any
                            ' other name overwrites nCPUTemp, so the last such sensor wins.
                            ' Example: "Core #0"=40 and "Core #1"=42 give nCoreCount 2 and
                            ' nCoresTemp 82.
                            If InStr(sSensorName, "Core #") <> 0 Then
                                nCoreCount += 1
                                ' nCoresTemp is an Integer, so each core reading is rounded to a
                                ' whole number as it is added.
                                nCoresTemp += Math.Round(currentValue, 1)
                            Else
                                If InStr(sSensorName, "Cores") <> 0 Then
                                    nCoresSensorTemp = Math.Round(currentValue, 1)
                                Else
                                    nCPUTemp = Math.Round(currentValue, 1)
                                End If

                            End If
                        Case 16
                            ' Each disk temperature sensor overwrites this field, so the last
                            ' successful one remains.
                            DiskDevice(UBound(DiskDevice)).Temperature = Math.Round(currentValue, 1)

                        Case 32
                            ' Only a sensor for which GetFirstPart of the name with "=" equals
                            ' "GPU" sets the GPU temperature; the others appear only in the
                            ' record.
                            If GetFirstPart(sSensorName, "=") = "GPU" Then
                                GPUDevice(UBound(GPUDevice)).Temperature = Math.Round(currentValue, 1)
                            End If

                        Case 1024
                            ' Names are tested in the order MAINBOARD, THRM, SYS after
                            ' upper-casing, so letter case does not matter. A name containing more
                            ' than one keyword goes to the first match, and any remaining sensors
                            ' feed the lowest-value tracker.
                            If InStr(UCase(sSensorName), "MAINBOARD") <> 0 Then
                                nMBTemp = Math.Round(currentValue, 1)
                            Else

                                If InStr(UCase(sSensorName), "THRM") <> 0 Then
                                    nMBThrmTemp = Math.Round(currentValue, 1)
                                Else

                                    If InStr(UCase(sSensorName), "SYS") <> 0 Then
                                        nMBSysTemp = Math.Round(currentValue, 1)
                                    Else
                                        ' A current minimum of zero or less is replaced outright
                                        ' by the next reading. Example: readings 45 then 40 leave
                                        ' 40, and readings 0 then 38 leave 38.
                                        If nMBLowestTemp <= 0 Then
                                            nMBLowestTemp = Math.Round(currentValue, 1)
                                        Else

                                            If Math.Round(currentValue, 1) < nMBLowestTemp Then nMBLowestTemp = Math.Round(currentValue, 1)
                                        End If
                                    End If
                                End If
                            End If

                    End Select
                    If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensor " & nSensor + 1 & " """ & sSensorName & """ Value = " & Math.Round(currentValue, 1))
                End If
            Next
            'CLASS_FAN
            '--- Untuk CPU atau board : "CPU Fan", "")
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Device """ & sName & """ get sensors of CLASS_FAN...")
            ' Fan values are appended without rounding, so the text carries the full Single value.
            nNumberOfSensors = SDKInstance.GetNumberOfSensors(nDevice, 12288)
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensors detected " & nNumberOfSensors)
            K = 0
            For nSensor = 0 To nNumberOfSensors - 1
                If K < 255 Then
                    K += 1
                Else
                    K = 0
                    Exit For
                End If
                bAns = SDKInstance.GetSensorInfos(nDevice, nSensor, 12288, nSensorID, sSensorName, nObtainTime, currentValue, nAverage, nMin)
                If bAns Then
                    sConcatStr += ";FAN-" & sSensorName & "=" & currentValue
                    If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensor " & nSensor + 1 & " """ & sSensorName & """ Value = " & currentValue)
                End If
            Next
            'CLASS_CLOCK_SPEED

            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Device """ & sName & """ get sensors of CLASS_CLOCK_SPEED...")
            ' Clock speeds are appended to one decimal place.
            nNumberOfSensors = SDKInstance.GetNumberOfSensors(nDevice, 61440)
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensors detected " & nNumberOfSensors)
            K = 0
            For nSensor = 0 To nNumberOfSensors - 1
                If K < 255 Then
                    K += 1
                Else
                    K = 0
                    Exit For
                End If
                bAns = SDKInstance.GetSensorInfos(nDevice, nSensor, 61440, nSensorID, sSensorName, nObtainTime, currentValue, nAverage, nMin)
                If bAns Then
                    '--- CPU/L2 CACHE
                    sConcatStr += ";CLOCKSPEED-" & sSensorName & "=" & Math.Round(currentValue, 1)
                    If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensor " & nSensor + 1 & " """ & sSensorName & """ Value = " & Math.Round(currentValue, 1))
                End If
            Next

            'CLASS_UTILIZATION
            'CPU ( udah aman and bener)
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Device """ & sName & """ get sensors of CLASS_UTILIZATION...")
            ' Besides being appended to the record, a utilization sensor whose name matches its
            ' class sets that device's Utilization, and the last match wins. For a CPU, any name
            ' containing "Processor" matches; for a motherboard, "System Memory" is used.
            nNumberOfSensors = SDKInstance.GetNumberOfSensors(nDevice, 57344)
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensors detected " & nNumberOfSensors)
            K = 0
            For nSensor = 0 To nNumberOfSensors - 1
                If K < 255 Then
                    K += 1
                Else
                    K = 0
                    Exit For
                End If
                bAns = SDKInstance.GetSensorInfos(nDevice, nSensor, 57344, nSensorID, sSensorName, nObtainTime, currentValue, nAverage, nMin)
                If bAns Then
                    sConcatStr += ";" & "UTILIZATION-" & sSensorName & "=" & Math.Round(currentValue, 1)
                    Select Case nDeviceClass
                        Case 4
                            '--- CPU Utilization: "Processor: Total"
                            If InStr(sSensorName, "Processor") <> 0 Then
                                CPUDevice(UBound(CPUDevice)).Utilization = Math.Round(currentValue, 1)
                            End If
                        Case 16
                            If InStr(sSensorName, "Activity") <> 0 Then
                                '--- Usage
                                DiskDevice(UBound(DiskDevice)).Utilization = Math.Round(currentValue, 1)
                            End If
                        Case 32
                            If InStr(sSensorName, "GPU") <> 0 Then
                                GPUDevice(UBound(GPUDevice)).Utilization = Math.Round(currentValue, 1)
                            End If

                        Case 1024
                            If InStr(sSensorName, "System Memory") <> 0 Then
                                MotherboardDevice(UBound(MotherboardDevice)).Utilization = Math.Round(currentValue, 1)
                            End If

                    End Select
                    If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensor " & nSensor + 1 & " """ & sSensorName & """ Value = " & Math.Round(currentValue, 1))
                End If
            Next
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Device """ & sName & """ get sensors of CLASS_CURRENT...")
            ' Current readings are appended only when above zero, so zero or negative values never
            ' reach the record.
            nNumberOfSensors = SDKInstance.GetNumberOfSensors(nDevice, 16384)
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensors detected " & nNumberOfSensors)
            K = 0

            For nSensor = 0 To nNumberOfSensors - 1
                If K < 255 Then
                    K += 1
                Else
                    K = 0
                    Exit For
                End If
                bAns = SDKInstance.GetSensorInfos(nDevice, nSensor, 16384, nSensorID, sSensorName, nObtainTime, currentValue, nAverage, nMin)
                If bAns And currentValue > 0 Then
                    sConcatStr += ";CURRENT" & "-" & sSensorName & "=" & Convert.ToString(Math.Round(currentValue, 1))
                    If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensor " & nSensor + 1 & " """ & sSensorName & """ Value = " & Convert.ToString(Math.Round(currentValue, 1)))
                End If
            Next

            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Device """ & sName & """ get sensors of CLASS_POWER...")
            ' Every power reading is appended, rounded to one decimal place.
            nNumberOfSensors = SDKInstance.GetNumberOfSensors(nDevice, 20480)
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensors detected " & nNumberOfSensors)
            K = 0

            For nSensor = 0 To nNumberOfSensors - 1
                If K < 255 Then
                    K += 1
                Else
                    K = 0
                    Exit For
                End If

                bAns = SDKInstance.GetSensorInfos(nDevice, nSensor, 20480, nSensorID, sSensorName, nObtainTime, currentValue, nAverage, nMin)
                If bAns Then
                    sConcatStr += ";" & "POWER-" & sSensorName & "=" & Convert.ToString(Math.Round(currentValue, 1))
                    If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensor " & nSensor + 1 & " """ & sSensorName & """ Value = " & Convert.ToString(Math.Round(currentValue, 1)))
                End If
            Next

            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Device """ & sName & """ get sensors of CLASS_FAN_PWM...")
            ' Fan PWM values are rounded to whole numbers.
            nNumberOfSensors = SDKInstance.GetNumberOfSensors(nDevice, 24576)
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensors detected " & nNumberOfSensors)
            K = 0

            For nSensor = 0 To nNumberOfSensors - 1
                If K < 255 Then
                    K += 1
                Else
                    K = 0
                    Exit For
                End If
                bAns = SDKInstance.GetSensorInfos(nDevice, nSensor, 24576, nSensorID, sSensorName, nObtainTime, currentValue, nAverage, nMin)
                If bAns Then
                    sConcatStr += ";" & "FAN_PWM-" & sSensorName & "=" & Convert.ToString(Math.Round(currentValue, 0))
                    If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensor " & nSensor + 1 & " """ & sSensorName & """ Value = " & Convert.ToString(Math.Round(currentValue, 0)))
                End If
            Next

            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Device """ & sName & """ get sensors of CLASS_LEVEL...")
            ' As with current, only positive level readings are appended, rounded to whole
            ' numbers.
            nNumberOfSensors = SDKInstance.GetNumberOfSensors(nDevice, 49152)
            If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensors detected " & nNumberOfSensors)
            K = 0

            For nSensor = 0 To nNumberOfSensors - 1
                If K < 255 Then
                    K += 1
                Else
                    K = 0
                    Exit For
                End If
                bAns = SDKInstance.GetSensorInfos(nDevice, nSensor, 49152, nSensorID, sSensorName, nObtainTime, currentValue, nAverage, nMin)
                If bAns And currentValue > 0 Then
                    sConcatStr += ";" & "LEVEL-" & sSensorName & "=" & Convert.ToString(Math.Round(currentValue, 0))
                    If bFirstCheck Then WriteLog("Beldadex HardMon Utility: Sensor " & nSensor + 1 & " """ & sSensorName & """ Value = " & Convert.ToString(Math.Round(currentValue, 0)))
                End If
            Next


            ' This step runs after all sensor classes of the device, so every candidate collected
            ' above is known.
            Select Case nDeviceClass
                Case 4

                    ' The CPU temperature is chosen in this order: nCPUTemp, then the average of
                    ' the core sensors, then the "Cores" value; if none is found it stays -1.
                    ' nCoresTemp > 0 implies at least one core sensor was counted, so the divisor
                    ' is at least 1. Example: 82 / 2 = 41.
                    If nCPUTemp > 0 Then
                        CPUDevice(UBound(CPUDevice)).Temperature = nCPUTemp
                    Else
                        If nCoresTemp > 0 Then
                            CPUDevice(UBound(CPUDevice)).Temperature = nCoresTemp / nCoreCount
                        Else

                            If nCoresSensorTemp > 0 Then CPUDevice(UBound(CPUDevice)).Temperature = nCoresSensorTemp
                        End If

                    End If
                Case 1024

                    ' The motherboard temperature is chosen in this order: MAINBOARD, THRM, SYS,
                    ' then the lowest other sensor; if none is above zero it stays -1.
                    If nMBTemp > 0 Then
                        MotherboardDevice(UBound(MotherboardDevice)).Temperature = nMBTemp
                    Else

                        If nMBThrmTemp > 0 Then
                            MotherboardDevice(UBound(MotherboardDevice)).Temperature = nMBThrmTemp
                        Else

                            If nMBSysTemp > 0 Then
                                MotherboardDevice(UBound(MotherboardDevice)).Temperature = nMBSysTemp
                            Else

                                If nMBLowestTemp > 0 Then
                                    MotherboardDevice(UBound(MotherboardDevice)).Temperature = nMBLowestTemp
                                End If
                            End If
                        End If
                    End If
            End Select

        Next

        ' Preserve keeps the existing elements up to the new size, and any extra slots get default
        ' values (Temperature 0, Name Nothing). Example: a previous UBound of 3 and a current
        ' UBound of 1 leave Last* with indices 0 and 1.
        ReDim Preserve LastMotherboardDevice(UBound(MotherboardDevice))
        ReDim Preserve LastCPUDevice(UBound(CPUDevice))
        ReDim Preserve LastGPUDevice(UBound(GPUDevice))
        ReDim Preserve LastDiskDevice(UBound(DiskDevice))

        ' nObtainTime now becomes the sum of the last ten durations.
        nObtainTime = 0
        ' Each slot takes the value of the next one, which drops the oldest. Slots 1 to 9 are
        ' summed as they move, and the new duration then goes into slot 9. The sum is divided by
        ' 10 even before ten polls have run, so zero slots lower the average. Example: a first
        ' poll of 4000 ms averages 400.
        For K = 0 To 8
            HWInfoObtainTime(K) = HWInfoObtainTime(K + 1)
            nObtainTime += HWInfoObtainTime(K + 1)
        Next
        HWInfoObtainTime(9) = Environment.TickCount - lTime
        nObtainTime += HWInfoObtainTime(9)
        ' Example: ten polls of 3100 ms each average 3100 ms, which logs the message, posts
        ' message 111 to the window in KDInstance and exits the application.
        If (nObtainTime / 10) > 3000 Then
            WriteLog("Beldadex HardMon Utility: Too long average time (" & nObtainTime / 10 & " ms) to get hardware info every time. Switching to classic Hardware Monitor...")
            PostMessage(KDInstance, 111, 3, 3)
            Application.Exit()
            End
            Return sConcatStr
        End If

        ' The closing log lines are written only on the verbose first poll.
        If bFirstCheck Then WriteLog("Beldadex HardMon Utility: -------------------------------------------")
        If bFirstCheck Then WriteLog("Beldadex HardMon Utility: End of GetHardwareInfo (" & Environment.TickCount - lTime & " ms)")
        If bFirstCheck Then WriteLog("Beldadex HardMon Utility: -------------------------------------------")

        ' Clearing the flag keeps later polls silent in the log.
        If bFirstCheck Then bFirstCheck = False
        Return sConcatStr
    End Function



    ''' <summary>
    ''' Must run before GetHardwareInfo, because it creates SDKInstance and sets the first-check
    ''' flag. It returns the result of Init itself.
    ''' </summary>
    Function InitializeCPUID() As Boolean
        On Error Resume Next
        WriteLog("Beldadex HardMon Utility: Hardware Monitor Initializtion...")
        ' lTime is shared with GetHardwareInfo, which restarts it on every poll.
        lTime = Environment.TickCount

        ' Setting bFirstCheck makes the next GetHardwareInfo call log every device and sensor.
        bFirstCheck = True
        SDKInstance = New clsCPUID
        Call SDKInstance.CreateInstance() 'GUI opo console sing pake sdk

        Dim nError As Integer
        Dim nWhy As Integer
        Dim bAns As Boolean
        Dim msg As String
        Dim sDir As String

        ' The relative path is resolved against the process's current working directory.
        sDir = "..\..\..\..\..\bin\"
        ' Init runs whether or not the directory change worked.
        SetCurrentDirectory(sDir)

        ' Initialize SDK
        bAns = SDKInstance.Init(Nothing, "cpuidsdk.dll", Integer.MaxValue, nError, nWhy)
        ' A nonzero nError is turned into a log message; nWhy adds detail only for codes 1 and 2.
        ' Either way the function still returns bAns.
        If nError <> 0 Then
            Select Case nError
                Case 1
                    ' CPUID CRT Evaluation or Standard
                    Select Case nWhy
                        Case 1
                            msg = "You are running a trial version of the SDK."
                        Case 2
                            msg = "Evaluation version has expired."
                        Case Else
                            msg = "Eval version error " & nWhy
                    End Select

                Case 2
                    msg = "Driver error " & nWhy

                Case 4
                    msg = "Virtual machine detected."

                Case 8
                    msg = "Mutex locked."
                Case Else
                    msg = "Error code " & nError
            End Select
            WriteLog("Beldadex HardMon Utility: Hardware Initializtion Failed: " & msg)

        Else
            WriteLog("Beldadex HardMon Utility: Hardware Initializtion Success: " & Environment.TickCount - lTime & " ms")
        End If
        ' The caller gets Init's own Boolean result; nError only affects what is logged.
        Return bAns

    End Function

End Module
