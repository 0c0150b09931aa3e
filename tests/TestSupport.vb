Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the widget in this process as the program does: its default instance frmMain on one UI
''' thread with a message loop, a form standing for Beldadex Doctor whose handle is InstanceID, and
''' the registry and desktop that run.sh gives the tests (MONO_REGISTRY_PATH, HOME).
''' </summary>
Public Module TestSupport

    Public Const KeyPath As String = "Software\Beldadex Products\Beldadex Doctor"

    Public ReadOnly RepoDir As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", ".."))

    Public Const Sensors As String =
        "DEVICE;1024;Board" & vbLf & "SENSOR;8192;Mainboard;36" & vbLf & "SENSOR;57344;System Memory;47" & vbLf &
        "DEVICE;4;Processor" & vbLf & "SENSOR;8192;Core #0;52" & vbLf & "SENSOR;8192;Core #1;54" & vbLf & "SENSOR;57344;Processor: Total;23" & vbLf &
        "DEVICE;32;Graphics" & vbLf & "SENSOR;8192;GPU;96" & vbLf & "SENSOR;57344;GPU;71" & vbLf &
        "DEVICE;16;Disk" & vbLf & "SENSOR;8192;Assembly;41" & vbLf & "SENSOR;57344;Activity;12"

    Public Declare Function PostMessage Lib "user32" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ''' <summary>The 0x6F messages that the widget posted to the host, by wParam.</summary>
    Public ReadOnly HostMessages As New ConcurrentQueue(Of Integer)

    Private Class TestHost
        Inherits Form
        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = &H6F Then HostMessages.Enqueue(m.WParam.ToInt32)
            MyBase.WndProc(m)
        End Sub
    End Class

    Private ctlInvoker As Control
    Public Host As Form

    ''' <summary>Runs the action on the widget's UI thread and hands on its failures.</summary>
    Public Sub OnUi(ByVal action As Action)
        If ctlInvoker Is Nothing Then
            Dim ready As New ManualResetEvent(False)
            Dim thread As New Thread(Sub()
                                         ctlInvoker = New Control()
                                         ctlInvoker.CreateControl()
                                         Host = New TestHost With {.Text = "Test Host", .StartPosition = FormStartPosition.Manual, .Location = New Point(0, 500), .Size = New Size(200, 100)}
                                         Host.Show()
                                         ready.Set()
                                         Application.Run()
                                     End Sub)
            thread.IsBackground = True
            thread.SetApartmentState(ApartmentState.STA)
            thread.Start()
            ready.WaitOne()
        End If
        ctlInvoker.Invoke(action)
    End Sub

    Public Function OnUi(Of T)(ByVal getter As Func(Of T)) As T
        Dim result As T
        OnUi(Sub() result = getter())
        Return result
    End Function

    ''' <summary>The running widget: the program's default instance.</summary>
    Public Function Widget() As frmMain
        Return Global.HardwareMonitor.My.MyProject.Forms.frmMain
    End Function

    Public Function SettingsHive() As RegistryHive
        Return RegistryHive.CurrentUser
    End Function

    Public Function Setting(ByVal sName As String) As Object
        Return RegistryGetValue(SettingsHive, KeyPath, sName, Nothing)
    End Function

    Public Sub WriteSensors(ByVal sText As String)
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "hm-sensors.txt")
        IO.File.WriteAllText(sFile, sText)
        Environment.SetEnvironmentVariable("CPUIDSDK_SENSORS", sFile)
    End Sub

    ''' <summary>
    ''' Starts the widget afresh on the given sensors and settings: the host's handle as InstanceID,
    ''' the host's default settings, the art from src/Resources.
    ''' </summary>
    Public Sub StartWidget(Optional ByVal sSensors As String = Sensors, Optional ByVal settings As Object() = Nothing)
        OnUi(Sub()
                 Dim running As frmMain = Global.HardwareMonitor.My.MyProject.Forms.m_frmMain
                 If running IsNot Nothing AndAlso Not running.IsDisposed Then running.Close()
             End Sub)
        RegistryDeleteKey()
        WriteSensors(sSensors)
        Dim defaults As Object() = {"DebugCPUIDInIDE", 1, "DebugMode", 0, "WidgetVisible", 1, "TempCelsius", 1,
            "WidgetCompact", 1, "WidgetTopMost", 0, "WidgetLockPosition", 0, "WidgetOpacity", 80, "WidgetSkin", "Dark",
            "WidgetX", 0, "WidgetY", 0,
            "TempMotherboardWarning", 50, "TempMotherboardCritical", 70, "TempCPUWarning", 70, "TempCPUCritical", 85,
            "TempGPUWarning", 80, "TempGPUCritical", 95, "TempDiskWarning", 45, "TempDiskCritical", 55,
            "WidgetLang_LockPosition", "Lock Position", "WidgetLang_AlwaysOnTop", "Always on Top",
            "WidgetLang_Opacity", "Opacity", "WidgetLang_Usage", "Usage", "WidgetLang_Temperature", "Temperature"}
        If settings IsNot Nothing Then defaults = defaults.Concat(settings).ToArray()
        For i As Integer = 0 To defaults.Length - 1 Step 2
            RegistrySetValue(SettingsHive, KeyPath, defaults(i), defaults(i + 1), If(TypeOf defaults(i + 1) Is Integer, RegistryValueKind.DWord, RegistryValueKind.String))
        Next
        OnUi(Sub()
                 RegistrySetValue(RegistryHive.LocalMachine, KeyPath, "InstanceID", Host.Handle.ToInt32, RegistryValueKind.DWord)
                 Widget.Show()
                 sKDSettingsDir = IO.Path.Combine(RepoDir, "src")
                 LoadSettings()
                 ApplySettings()
             End Sub)
        Dim ignored As Integer
        While HostMessages.TryDequeue(ignored)
        End While
    End Sub

    Private Sub RegistryDeleteKey()
        Registry.CurrentUser.DeleteSubKeyTree(KeyPath, False)
        Registry.LocalMachine.DeleteSubKeyTree(KeyPath, False)
    End Sub

    ''' <summary>Waits up to 5 s for the condition, checked on the UI thread.</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal lMilliseconds As Integer = 5000) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do
            If OnUi(condition) Then Return True
            Thread.Sleep(50)
        Loop While watch.ElapsedMilliseconds < lMilliseconds
        Return False
    End Function

    Public Function HostGot(ByVal wParam As Integer) As Boolean
        Return WaitFor(Function() HostMessages.Contains(wParam))
    End Function

    ''' <summary>Calls one of the program's private members, or a protected one of a form.</summary>
    Public Function CallPrivate(ByVal target As Object, ByVal type As Type, ByVal sName As String, ParamArray args As Object()) As Object
        Return type.GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance).Invoke(target, args)
    End Function

    Public Function ModuleType(ByVal sName As String) As Type
        Return GetType(frmMain).Assembly.GetType("HardwareMonitor." & sName)
    End Function

    ''' <summary>Runs xdotool with the given words and waits for it.</summary>
    Public Sub XDoTool(ByVal sArgs As String)
        Using p As Process = Process.Start(New ProcessStartInfo("xdotool", sArgs) With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub

End Module
