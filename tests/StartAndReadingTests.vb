''' <summary>J1 start, J2 readings and the rules GetHardwareInfo picks the readings by.</summary>
Public Class StartAndReadingTests

    <Fact>
    Public Sub J1_StartShowsTheWindowStoresItsHandleAndTakesTheFirstReading()
        StartWidget()
        OnUi(Sub()
                 Assert.True(Widget.Visible)
                 ' The handle is stored in HKLM, where the host reads it to post its requests.
                 Assert.Equal(Widget.Handle.ToInt32, RegistryGetValue(RegistryHive.LocalMachine, KeyPath, "HardMonHandle", 0))
                 ' Index 1 of each kind holds the first device of that kind in the sensors file.
                 Assert.Equal({"Board", "Processor", "Graphics", "Disk"}, {MotherboardDevice(1).Name, CPUDevice(1).Name, GPUDevice(1).Name, DiskDevice(1).Name})
                 ' 53 is the average of the two core readings, 52 and 54.
                 Assert.Equal(53, CPUDevice(1).Temperature)
                 ' The check timer runs once the widget is up.
                 Assert.True(Widget.tmrCheck.Enabled)
             End Sub)
    End Sub

    ''' <summary>Draws the widget as its Paint does and returns the picture.</summary>
    Private Function Draw() As Bitmap
        ' A 400 px square is larger than the 292 by 274 widget.
        Dim picture As New Bitmap(400, 400)
        Using g As Graphics = Graphics.FromImage(picture)
            ' Drawing also sets the widget's height for the current layout, which is why the
            ' height is checked after each draw.
            DrawInterface(g)
        End Using
        Return picture
    End Function

    Private Shared ReadOnly CpuIconColor As Color = Color.FromArgb(&H3C, &H64, &HB4)

    <Fact>
    Public Sub J2_RowsAndHeightFollowTheLayoutAndTheDevices()
        StartWidget()
        OnUi(Sub()
                 bWidgetCompact = False
                 Dim picture As Bitmap = Draw()
                 ' Each of the four devices takes a 27 px title row and two 20 px rows: 2 + 4 * 67
                 ' + 4 = 274.
                 Assert.Equal(2 + 4 * (27 + 20 + 20) + 4, Widget.Height)
                 ' Not scaled below its designed width, so the bars (Width - 56 less the labels) are wide.
                 Assert.Equal(292, Widget.Width)
                 ' The CPU's title row follows the motherboard's three rows.
                 Assert.Equal(CpuIconColor.ToArgb, picture.GetPixel(13, 3 + 67 + 4 + 5).ToArgb)

                 bWidgetCompact = True
                 picture = Draw()
                 Assert.Equal(2 + 4 * 20 + 4, Widget.Height)
                 ' In compact size the CPU block starts after the board's single 20 px row instead
                 ' of its 67 px.
                 Assert.Equal(CpuIconColor.ToArgb, picture.GetPixel(13, 3 + 20 + 4 + 5).ToArgb)
             End Sub)
    End Sub

    <Fact>
    Public Sub J2_NoDevicesShowsTheStrip()
        ' A device of class 64 belongs to none of the four kinds, so there are no rows and only
        ' the 24 px strip shows.
        StartWidget("DEVICE;64;Network adapter")
        OnUi(Sub()
                 Draw()
                 Assert.Equal(24, Widget.Height)
             End Sub)
    End Sub

    ''' <summary>Reads the given sensors through the SDK and GetHardwareInfo.</summary>
    Private Sub Read(ByVal sSensors As String)
        WriteSensors(sSensors)
        OnUi(Sub()
                 ' A fresh instance is made so that Init reads the newly written file.
                 SDKInstance = New clsCPUID
                 SDKInstance.Init(Nothing, "cpuidsdk.dll", Integer.MaxValue, 0, 0)
                 GetHardwareInfo()
             End Sub)
    End Sub

    <Fact>
    Public Sub CpuTemperatureTakesANamedSensorThenTheCoreAverageThenCores()
        Read("DEVICE;4;C" & vbLf & "SENSOR;8192;Cores;70" & vbLf & "SENSOR;8192;Core #0;41" & vbLf & "SENSOR;8192;Core #1;44" & vbLf & "SENSOR;8192;Package;60")
        ' Package is named, so it wins over the cores and over Cores.
        Assert.Equal(60, CPUDevice(1).Temperature)
        Read("DEVICE;4;C" & vbLf & "SENSOR;8192;Cores;70" & vbLf & "SENSOR;8192;Core #0;41" & vbLf & "SENSOR;8192;Core #1;44")
        ' Without Package, the average of cores 41 and 44 is 42.5, which is kept as 42.
        Assert.Equal(42, CPUDevice(1).Temperature)
        Read("DEVICE;4;C" & vbLf & "SENSOR;8192;Cores;70")
        ' With only the Cores sensor left, its 70 is used.
        Assert.Equal(70, CPUDevice(1).Temperature)
        Read("DEVICE;4;C" & vbLf & "SENSOR;4096;Vcore;1.2")
        ' Class 4096 holds no temperature, so -1 stands for no reading.
        Assert.Equal(-1, CPUDevice(1).Temperature)
    End Sub

    <Fact>
    Public Sub MotherboardTemperatureTakesMainboardThenThrmThenSysThenTheLowest()
        Dim sOthers As String = "DEVICE;1024;B" & vbLf & "SENSOR;8192;Aux;45" & vbLf & "SENSOR;8192;PCH;39" & vbLf
        Read(sOthers & "SENSOR;8192;SYSTIN;33" & vbLf & "SENSOR;8192;CPU THRM;35" & vbLf & "SENSOR;8192;Mainboard;36")
        ' Mainboard wins even though other sensors read lower.
        Assert.Equal(36, MotherboardDevice(1).Temperature)
        Read(sOthers & "SENSOR;8192;SYSTIN;33" & vbLf & "SENSOR;8192;CPU THRM;35")
        Assert.Equal(35, MotherboardDevice(1).Temperature)
        Read(sOthers & "SENSOR;8192;SYSTIN;33")
        Assert.Equal(33, MotherboardDevice(1).Temperature)
        Read(sOthers)
        ' With none of the named sensors, the lowest of the rest is taken: PCH 39, below Aux 45.
        Assert.Equal(39, MotherboardDevice(1).Temperature)
    End Sub

    <Fact>
    Public Sub DiskGpuAndUtilizationTakeTheirOwnSensors()
        Read("DEVICE;32;G" & vbLf & "SENSOR;8192;GPU;66" & vbLf & "SENSOR;8192;GPU Hot Spot;80" & vbLf & "SENSOR;57344;Memory Controller;30" & vbLf & "SENSOR;57344;GPU;71" & vbLf &
             "DEVICE;16;D" & vbLf & "SENSOR;8192;Assembly;41" & vbLf & "SENSOR;8192;Airflow;44" & vbLf & "SENSOR;57344;Used Space;90" & vbLf & "SENSOR;57344;Activity;12" & vbLf &
             "DEVICE;1024;B" & vbLf & "SENSOR;57344;Virtual Memory;20" & vbLf & "SENSOR;57344;System Memory;47" & vbLf &
             "DEVICE;4;C" & vbLf & "SENSOR;57344;Processor: Total;23" & vbLf & "SENSOR;57344;Core Load;99" & vbLf &
             "DEVICE;16;Silent disk")
        ' Temperatures come from class 8192 and utilization from class 57344. The GPU takes its
        ' GPU sensor, not the hot spot or the memory controller.
        Assert.Equal({66, 71}, {GPUDevice(1).Temperature, GPUDevice(1).Utilization})
        ' The disk takes Airflow over Assembly for temperature, and Activity rather than Used
        ' Space for utilization.
        Assert.Equal({44, 12}, {DiskDevice(1).Temperature, DiskDevice(1).Utilization})
        ' The board's utilization is System Memory, not Virtual Memory.
        Assert.Equal(47, MotherboardDevice(1).Utilization)
        ' The CPU's utilization is Processor: Total, not Core Load.
        Assert.Equal(23, CPUDevice(1).Utilization)
        ' A disk with no sensors gets -1 for both values.
        Assert.Equal({-1, -1}, {DiskDevice(2).Temperature, DiskDevice(2).Utilization})
    End Sub

End Class
