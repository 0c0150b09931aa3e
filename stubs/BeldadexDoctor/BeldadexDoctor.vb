''' <summary>
''' STAND-IN for the parent program Beldadex Doctor, which is not to be had here. It does the host's
''' part and no more: it shows a small window, publishes its handle, writes the widget's default
''' settings where absent, starts the widget (SelteDor SelteDor.exe from its own folder), asks it for a
''' reading every 5 s and prints each 0x6F message the widget posts.
''' Verbs: "post N" posts 0x6F/N to the running widget; "set NAME VALUE" writes a setting.
''' </summary>
Module modHost

    Public Const KeyPath As String = "Software\Beldadex Products\Beldadex Doctor"

    Public Declare Function PostMessage Lib "user32" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Sub Main(ByVal args() As String)
        If args.Length = 2 AndAlso args(0) = "post" Then
            PostMessage(ReadValue(Registry.LocalMachine, "HardMonHandle", 0), &H6F, CInt(args(1)), CInt(args(1)))
        ElseIf args.Length = 3 AndAlso args(0) = "set" Then
            Dim lValue As Integer
            If Integer.TryParse(args(2), lValue) Then WriteValue(SettingsHive, args(1), lValue) Else WriteValue(SettingsHive, args(1), args(2))
        Else
            Application.Run(New frmHost)
        End If
    End Sub

    ''' <summary>
    ''' The hive the widget reads its settings from: HKLM when GlobalSettings there is set.
    ''' </summary>
    Public Function SettingsHive() As RegistryKey
        If CInt(ReadValue(Registry.LocalMachine, "GlobalSettings", 0)) <> 0 Then Return Registry.LocalMachine
        Return Registry.CurrentUser
    End Function

    ' Every key is closed at once: Mono keeps a key's values cached while it is open, and writes
    ' them out on Close.
    Public Function ReadValue(ByVal hive As RegistryKey, ByVal sName As String, ByVal oDefault As Object) As Object
        Using key As RegistryKey = hive.OpenSubKey(KeyPath)
            If key Is Nothing Then Return oDefault
            Return key.GetValue(sName, oDefault)
        End Using
    End Function

    Public Sub WriteValue(ByVal hive As RegistryKey, ByVal sName As String, ByVal oValue As Object, Optional ByVal bOnlyWhereAbsent As Boolean = False)
        Using key As RegistryKey = hive.CreateSubKey(KeyPath)
            If bOnlyWhereAbsent AndAlso key.GetValue(sName) IsNot Nothing Then Return
            key.SetValue(sName, oValue, If(TypeOf oValue Is Integer, RegistryValueKind.DWord, RegistryValueKind.String))
        End Using
    End Sub

End Module

Public Class frmHost
    Inherits Form

    Private WithEvents tmrRefresh As New Timer With {.Interval = 5000}

    Public Sub New()
        Text = "Beldadex Doctor"
        ClientSize = New Drawing.Size(240, 60)
        Controls.Add(New Label With {.Text = "Beldadex Doctor (stand-in)", .Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter})
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        WriteValue(Registry.LocalMachine, "InstanceID", Handle.ToInt32)
        WriteValue(Registry.LocalMachine, "AppPath", Application.ExecutablePath)

        Dim hive As RegistryKey = SettingsHive()
        Dim defaults As Object() = {"WidgetVisible", 1, "TempCelsius", 1,
            "TempMotherboardWarning", 50, "TempMotherboardCritical", 70, "TempCPUWarning", 70, "TempCPUCritical", 85,
            "TempGPUWarning", 80, "TempGPUCritical", 95, "TempDiskWarning", 45, "TempDiskCritical", 55,
            "WidgetLang_OpenHardwareMonitor", "Open Hardware Monitor", "WidgetLang_HideWidget", "Hide Widget",
            "WidgetLang_LockPosition", "Lock Position", "WidgetLang_AlwaysOnTop", "Always on Top",
            "WidgetLang_ChangeSkin", "Change Skin", "WidgetLang_Opacity", "Opacity", "WidgetLang_Usage", "Usage",
            "WidgetLang_Temperature", "Temperature", "WidgetLang_WidgetSize", "Widget Size",
            "WidgetLang_ExtendedSize", "Extended", "WidgetLang_CompactSize", "Compact",
            "WidgetLang_NoDevicesInfo", "No devices to show"}
        For i As Integer = 0 To defaults.Length - 1 Step 2
            WriteValue(hive, defaults(i), defaults(i + 1), True)
        Next
        ' Under Mono a process's main module is the runtime, whose file names no company, so the
        ' widget's own check for a Beldadex Doctor process can never pass here: this switch skips it.
        WriteValue(hive, "DebugCPUIDInIDE", 1, True)

        ' SelteDor is run.sh's copy of the Mono runtime, so that the widget's process is named SelteDor.
        Process.Start(New ProcessStartInfo(IO.Path.Combine(Application.StartupPath, "SelteDor"), """" & IO.Path.Combine(Application.StartupPath, "SelteDor.exe") & """") With {.UseShellExecute = False})
        tmrRefresh.Start()
    End Sub

    Private Sub tmrRefresh_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrRefresh.Tick
        Dim hWidget As Integer = CInt(ReadValue(Registry.LocalMachine, "HardMonHandle", 0))
        If hWidget <> 0 Then PostMessage(hWidget, &H6F, 1, 1)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = &H6F Then
            Select Case m.WParam.ToInt32
                Case 1 : Console.WriteLine("hardware info: " & CStr(ReadValue(Registry.LocalMachine, "HardwareInfo", "")))
                Case 2 : Console.WriteLine("open hardware monitor")
                Case 3 : Console.WriteLine("widget failed, classic monitor")
                Case 4 : Console.WriteLine("settings changed")
            End Select
        End If
        MyBase.WndProc(m)
    End Sub

End Class
