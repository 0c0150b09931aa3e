' Keeps the widget's settings in shared module fields and moves them between the registry, the
' main form and a debug log. LoadSettings fills the fields from the registry. It then reloads
' graphics and the skin, corrects the widget position, and saves again only if that correction
' moved the widget. ApplySettings pushes the fields onto frmMain, and SaveSettings writes the
' widget fields back, optionally posting a message to the KDInstance handle. Each routine times
' itself through the shared lTime and reports the elapsed milliseconds through WriteLog, which
' writes to disk only in debug mode.
Imports Microsoft.Win32
Imports HardwareMonitor.modInterface
Imports HardwareMonitor.modWindow

Module modKernel

    'BeldadexDoctor communication
    Public KDInstance As Integer

    'Beldadex HardMon SDK
    Public SDKInstance As clsCPUID

    'Functions configuration
    Public sDesktopDir As String                                                'Desktop directory
    Public bFirstCheck As Boolean                                               'First check
    Public bShowDesktop As Boolean                                              'Show desktop

    ''' <summary>
    ''' LoadSettings looks under this directory for Resources\Skins, and each subdirectory found
    ''' there becomes one entry of sWidgetSkins.
    ''' </summary>
    Public sKDSettingsDir As String                                             'Beldadex Doctor settings directory

#Region "Settings"

    'Load time (in miliseconds)
    Public lTime As Integer

    'Debug mode
    Public bDebugMode As Boolean
    ''' <summary>
    ''' When set, CheckKDProcess returns True without looking for any process.
    ''' </summary>
    Public bDebugCPUIDInIDE As Boolean

    'Widget
    Public bWidgetVisible As Boolean                                        'Show widget
    ''' <summary>
    ''' A stored 0 counts as unset: LoadSettings replaces it with a position 20 pixels plus the form
    ''' width in from the right edge of the primary screen.
    ''' </summary>
    Public lWidgetX As Integer                                              'X location
    ''' <summary>
    ''' A stored 0 counts as unset and becomes 20.
    ''' </summary>
    Public lWidgetY As Integer                                              'Y location
    Public bWidgetTopMost As Boolean                                        'Always on top
    Public bWidgetLockPosition As Boolean                                   'Lock position
    ''' <summary>
    ''' Percent. ApplySettings divides it by 100 for Form.Opacity, so 80 becomes 0.8, and a stored 0
    ''' is replaced by 80 on load.
    ''' </summary>
    Public lWidgetOpacity As Integer                                        'Opacity

    ''' <summary>
    ''' Falls back to Dark when the registry value is missing or empty.
    ''' </summary>
    Public sWidgetSkin As String                                            'Skin
    ''' <summary>
    ''' Defaults to True when no WidgetCompact value is stored.
    ''' </summary>
    Public bWidgetCompact As Boolean                                        'Compact size (no data)

    ''' <summary>
    ''' Holds full directory paths as returned by Directory.GetDirectories, not bare skin names.
    ''' When the skins folder is absent, it is a one-element array whose entry is Nothing.
    ''' </summary>
    Public sWidgetSkins() As String                                         'Skins list 

    'General thresholds
    Public lTempMotherboardCritical As Integer                              'Motherboard critical temperature
    ''' <summary>
    ''' LoadSettings reads these thresholds only when present, so absent ones keep their prior value
    ''' (0 at start). SaveSettings does not write any of them.
    ''' </summary>
    Public lTempMotherboardWarning As Integer                               'Motherboard warning temperature

    Public lTempCPUCritical As Integer                                      'CPU critical temperature
    Public lTempCPUWarning As Integer                                       'CPU warning temperature

    Public lTempGPUCritical As Integer                                      'GPU critical temperature
    Public lTempGPUWarning As Integer                                       'GPU warning temperature

    Public lTempDiskCritical As Integer                                     'Disk critical temperature
    Public lTempDiskWarning As Integer                                      'Disk warning temperature

    'Temperature symbol (true: celsius / false: fahrenheit)
    Public bTempCelsius As Boolean                                          'Temperature unit

#End Region

    ''' <summary>
    ''' Load the settings
    ''' </summary>
    Public Sub LoadSettings()

        ' Under On Error Resume Next a failing read, conversion or form access is skipped, the
        ' rest of the routine still runs, and the affected field keeps its previous value.
        On Error Resume Next
        lTime = Environment.TickCount
        ' SaveSettings below resets the shared lTime, so the load keeps its own start.
        Dim lLoadTime As Integer = lTime

        ' A true GlobalSettings value under the machine hive sends every read to that hive. A
        ' missing value counts as False through the default, which selects the per-user hive.
        Dim lrHive As RegistryHive

        'Registry Hive
        If RegistryGetValue(RegistryHive.LocalMachine, "Software\Beldadex Products\Beldadex Doctor", "GlobalSettings", False) Then
            lrHive = RegistryHive.LocalMachine
        Else
            lrHive = RegistryHive.CurrentUser
        End If

        'Debug mode
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "DebugMode") Then bDebugMode = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "DebugMode", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "DebugCPUIDInIDE") Then bDebugCPUIDInIDE = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "DebugCPUIDInIDE", False)

        'Widget
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetVisible") Then bWidgetVisible = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetVisible", False)
        ' Unlike most flags, compact mode is on when nothing is stored.
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetCompact") Then
            bWidgetCompact = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetCompact", False)
        Else
            bWidgetCompact = True
        End If
        ' RegistryGetValue returns an Object, which is converted to Integer on assignment.
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetX") Then lWidgetX = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetX", 0)
        ' Example: a 1920-pixel-wide screen and a 300-pixel form give 1920 - (300 + 20) = 1600,
        ' leaving the widget 20 pixels from the right edge.
        If lWidgetX = 0 Then lWidgetX = Screen.PrimaryScreen.Bounds.Width - (frmMain.Width + 20)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetY") Then lWidgetY = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetY", 0)
        If lWidgetY = 0 Then lWidgetY = 20
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetTopMost") Then bWidgetTopMost = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetTopMost", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLockPosition") Then bWidgetLockPosition = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLockPosition", False)
        ' A stored 0 cannot be told apart from a missing value, so the next line turns either into
        ' 80.
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetOpacity") Then lWidgetOpacity = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetOpacity", False)
        If lWidgetOpacity = 0 Then lWidgetOpacity = 80

        'Thresholds
        If Not RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempMotherboardCritical") Then
            bTempCelsius = True
        Else
            bTempCelsius = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempCelsius", False)
        End If
        ' Each threshold is read on its own, so a partly filled key leaves the missing thresholds
        ' at their previous values.
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempMotherboardCritical") Then lTempMotherboardCritical = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempMotherboardCritical", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempMotherboardWarning") Then lTempMotherboardWarning = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempMotherboardWarning", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempCPUCritical") Then lTempCPUCritical = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempCPUCritical", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempCPUWarning") Then lTempCPUWarning = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempCPUWarning", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempGPUCritical") Then lTempGPUCritical = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempGPUCritical", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempGPUWarning") Then lTempGPUWarning = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempGPUWarning", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempDiskCritical") Then lTempDiskCritical = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempDiskCritical", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempDiskWarning") Then lTempDiskWarning = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "TempDiskWarning", False)

        'Language
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_OpenHardwareMonitor") Then lng_OpenHardwareMonitor = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_OpenHardwareMonitor", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_HideWidget") Then lng_HideWidget = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_HideWidget", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_LockPosition") Then lng_LockPosition = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_LockPosition", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_AlwaysOnTop") Then lng_AlwaysOnTop = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_AlwaysOnTop", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_ChangeSkin") Then lng_ChangeSkin = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_ChangeSkin", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_Opacity") Then lng_Opacity = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_Opacity", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_Usage") Then lng_Usage = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_Usage", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_Temperature") Then lng_Temperature = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_Temperature", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_WidgetSize") Then lng_WidgetSize = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_WidgetSize", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_ExtendedSize") Then lng_SizeExtended = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_ExtendedSize", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_CompactSize") Then lng_SizeCompact = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_CompactSize", False)
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_NoDevicesInfo") Then lng_NoDevicesInfo = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLang_NoDevicesInfo", False)

        'Skin
        If RegistryExists(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetSkin") Then sWidgetSkin = RegistryGetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetSkin", False) Else sWidgetSkin = "Dark"
        ' Covers a WidgetSkin value that exists but is empty.
        If sWidgetSkin = "" Then sWidgetSkin = "Dark"

        'Skins list
        ReDim sWidgetSkins(0)
        ' The ReDim above resets the list on every load, so a skins folder removed since the last
        ' load leaves no stale entries.
        If IO.Directory.Exists(sKDSettingsDir & "\Resources\Skins") Then sWidgetSkins = IO.Directory.GetDirectories(sKDSettingsDir & "\Resources\Skins")

        'Force reload graphics
        LoadGraphics()

        'Get skin settings and reload widget icons
        GetSkinSettings(sWidgetSkin)

        'Check and correct widget location
        Dim lWidgetXOld As Integer = lWidgetX
        ' The position is captured before CheckWidgetPosition so the comparison below can tell
        ' whether that call moved the widget.
        Dim lWidgetYOld As Integer = lWidgetY
        CheckWidgetPosition()

        'Save settings
        If lWidgetX <> lWidgetXOld Or lWidgetY <> lWidgetYOld Then
            ' This writes every widget field, not just X and Y, and sends no message because the
            ' optional flag defaults to False.
            SaveSettings()
        End If

        ' lLoadTime is used instead of lTime, so the figure covers the whole load, including any
        ' nested save.
        WriteLog("Beldadex HardMon Utility: Load Settings: " & Environment.TickCount - lLoadTime & " ms")

    End Sub

    ''' <summary>
    ''' Save the settings
    ''' </summary>
    ''' <param name="bSendCommandToKD">Send order to Beldadex Doctor to reload settings</param>
    Public Sub SaveSettings(Optional bSendCommandToKD As Boolean = False)

        ' A failed write is skipped and the remaining values are still written. The Boolean
        ' results of RegistrySetValue are not checked.
        On Error Resume Next
        lTime = Environment.TickCount

        Dim lrHive As RegistryHive

        'Registry Hive
        If RegistryGetValue(RegistryHive.LocalMachine, "Software\Beldadex Products\Beldadex Doctor", "GlobalSettings", False) Then
            lrHive = RegistryHive.LocalMachine
        Else
            lrHive = RegistryHive.CurrentUser
        End If

        'Widget
        RegistrySetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetVisible", BooleanToDWORD(bWidgetVisible), RegistryValueKind.DWord)
        RegistrySetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetCompact", BooleanToDWORD(bWidgetCompact), RegistryValueKind.DWord)
        RegistrySetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetX", lWidgetX, RegistryValueKind.DWord)
        RegistrySetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetY", lWidgetY, RegistryValueKind.DWord)
        RegistrySetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetTopMost", BooleanToDWORD(bWidgetTopMost), RegistryValueKind.DWord)
        RegistrySetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetLockPosition", BooleanToDWORD(bWidgetLockPosition), RegistryValueKind.DWord)
        RegistrySetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetOpacity", lWidgetOpacity, RegistryValueKind.DWord)

        'Skin
        RegistrySetValue(lrHive, "Software\Beldadex Products\Beldadex Doctor", "WidgetSkin", sWidgetSkin, RegistryValueKind.String)

        ' Measured from lTime, which this routine set at its start.
        WriteLog("Beldadex HardMon Utility: Save Settings: " & Environment.TickCount - lTime & " ms")

        ' The message is sent only on request, with the fixed message number and parameters shown,
        ' to whatever handle KDInstance holds.
        If bSendCommandToKD Then PostMessage(KDInstance, 111, 4, 4)

    End Sub

    ''' <summary>
    ''' Apply settings
    ''' </summary>
    Public Sub ApplySettings()

        On Error Resume Next
        lTime = Environment.TickCount

        'Change location
        frmMain.Location = New Point(lWidgetX, lWidgetY)
        ' Visibility sets tmrShowDesktop first. For a visible widget the block below then applies
        ' opacity and either topmost mode, which turns the timer off again, or bottom placement,
        ' which turns it on.
        If bWidgetVisible Then
            If Not frmMain.Visible Then frmMain.Show()
            If Not frmMain.tmrShowDesktop.Enabled Then frmMain.tmrShowDesktop.Enabled = True
        Else
            ' A hidden widget keeps its previous opacity and z-order; only the timer is stopped.
            If frmMain.Visible Then frmMain.Hide()
            If frmMain.tmrShowDesktop.Enabled Then frmMain.tmrShowDesktop.Enabled = False
        End If

        'Always on top
        If frmMain.Visible Then
            'Opacity
            frmMain.Opacity = lWidgetOpacity / 100

            'Apply topmost mode
            If bWidgetTopMost Then
                'Disable tmrShowDesktop
                If frmMain.tmrShowDesktop.Enabled Then frmMain.tmrShowDesktop.Enabled = False

                'Set Window TopMost
                SetWindowTopMost(frmMain.Handle, 528)
            Else
                'Enable tmrShowDesktop
                If Not frmMain.tmrShowDesktop.Enabled Then frmMain.tmrShowDesktop.Enabled = True

                'Set Window Bottom
                SetWindowBottom(frmMain.Handle, 528)
            End If
        End If

        'Change language
        frmMain.mnuWidgetOpenHarwareMonitor.Text = lng_OpenHardwareMonitor
        ' Captions are set even while the widget is hidden, so the menu reads correctly when it is
        ' shown again.
        frmMain.mnuWidgetHide.Text = lng_HideWidget
        frmMain.mnuWidgetLockPosition.Text = lng_LockPosition
        frmMain.mnuWidgeAlwaysOnTop.Text = lng_AlwaysOnTop
        frmMain.mnuWidgetChangeSkin.Text = lng_ChangeSkin
        frmMain.mnuWidgetOpacity.Text = lng_Opacity
        frmMain.mnuWidgetSize.Text = lng_WidgetSize
        frmMain.mnuWidgetSizeExtended.Text = lng_SizeExtended
        frmMain.mnuWidgetSizeCompact.Text = lng_SizeCompact

        ' Measured from lTime, which this routine set at its start.
        WriteLog("Beldadex HardMon Utility: Apply Settings: " & Environment.TickCount - lTime & " ms")

    End Sub

    ''' <summary>
    ''' Write the logs
    ''' </summary>
    ''' <param name="sString">Text to log</param>
    Public Sub WriteLog(sString As String)

        On Error Resume Next
        Debug.Print(sString)

        ' Debug.Print runs every time, but the log file is appended only in debug mode and only
        ' once sDesktopDir is known.
        If bDebugMode Then

            ' With no desktop directory there is nowhere to write, so the message is dropped.
            If Len(sDesktopDir) = 0 Then
                Exit Sub
            End If

            Dim sFinalText As String
            Dim lLogLen As Long
            Dim bCounter As Byte
            Dim sLogFile As String

again:
            ' Collapses doubled separators, so a directory ending in a backslash, such as
            ' D:\Logs\, still gives D:\Logs\BeldadexPCDoctor.log.
            sLogFile = Replace(sDesktopDir & "\BeldadexPCDoctor.log", "\\", "\")
            ' The length before appending is the baseline for the check below. If the file does
            ' not exist yet, FileLen raises, the assignment is skipped, and lLogLen keeps its
            ' earlier value, 0 on the first pass.
            lLogLen = FileLen(sLogFile)
            ' Now is formatted with the current culture's date and time format.
            sFinalText = "[" & Now & "] " & sString & vbNewLine
            ' Appends rather than overwrites, writing UTF-8 with no byte order mark.
            My.Computer.FileSystem.WriteAllText(sLogFile, sFinalText, True, New System.Text.UTF8Encoding(False))

            ' FileLen counts bytes, so the line is counted in the UTF-8 bytes it was written in
            ' (with no byte order mark).
            If FileLen(sLogFile) <> lLogLen + System.Text.Encoding.UTF8.GetByteCount(sFinalText) Then
                ' While bCounter is below 5, a length mismatch waits one second and goes back to
                ' again. Each retry re-reads the baseline and appends the line once more with a
                ' new timestamp, so there are at most six writes and about five seconds of delay.
                If bCounter < 5 Then
                    System.Threading.Thread.Sleep(1000)
                    bCounter = bCounter + 1
                    GoTo again
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Check if Beldadex Doctor is running
    ''' </summary>
    ''' <returns>Beldadex Doctor is running</returns>
    Public Function CheckKDProcess() As Boolean

        ' Any failure, such as reading the main module of a process this one may not inspect, is
        ' skipped rather than raised.
        On Error Resume Next

        'Debug
        If bDebugCPUIDInIDE Then Return True

        ' The debug flag above skips this check. Only the first process with this name is
        ' examined, and it counts only if its file's company name contains beldadex products, in
        ' any letter case.
        Dim pProcesses() As Process
        pProcesses = Process.GetProcessesByName("BeldadexDoctor")
        ' Count here is the LINQ count over the returned array, and an empty array means no
        ' process by that name.
        If pProcesses.Count > 0 Then
            Dim sCompanyName As String
            sCompanyName = FileVersionInfo.GetVersionInfo(pProcesses(0).MainModule.FileName).CompanyName
            ' InStr returns a 1-based position, or 0 when the text is absent, and any nonzero
            ' position passes this If as True.
            If InStr(LCase(sCompanyName), "beldadex products") Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

End Module
