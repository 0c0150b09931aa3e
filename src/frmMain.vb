' Runs a small desktop widget window that reports to another program's window, whose handle
' KDInstance is read from the registry when this form's handle is created. In return the form
' writes its own handle to the registry and answers message &H6F according to wParam: 1 publishes
' the GetHardwareInfo text under HardwareInfo and posts &H6F with 1 back, 2 stops and closes the
' form, and 3 reloads and applies settings. It clears both registry values when its handle is
' destroyed. Load runs LoadSettings, the process and file checks, InitializeCPUID, GetHardwareInfo
' and ApplySettings, then enables a check timer that exits the application once CheckKDProcess
' fails. Context-menu and mouse handlers change the shared widget settings, apply them to the form
' and persist them through SaveSettings.
Imports System.IO
Imports System.Drawing.Text
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Threading

Imports HardwareMonitor.modKernel
Imports HardwareMonitor.modInterface
Imports HardwareMonitor.modRegistry
Imports HardwareMonitor.modWindow


Public Class frmMain

#Region "Main Form Interface & Procedures"
    ''' <summary>
    ''' Double-clicking the widget posts &amp;H6F with wParam and lParam 2 to the KDInstance window,
    ''' the same request the menu's hardware-monitor item sends; nothing is posted while the handle
    ''' is still 0.
    ''' </summary>
    Private Sub frmMain_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick
        ' Every handler in this form starts with On Error Resume Next, so a failing step is
        ' skipped and the next line runs; no error reaches the user or stops the message loop.
        On Error Resume Next

        If KDInstance <> 0 Then
            Call PostMessage(KDInstance, &H6F, 2, 2)
        End If

    End Sub

    '- Unload everything when frmMain is unloading
    'Form Unload procedure, used to properly shut down the SDK
    Private Sub frmMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' With errors skipped, a failing Close still lets DestroyInstance run, and the order is
        ' always Close first, then DestroyInstance.
        On Error Resume Next

        ' Close and Destroy the SDKInstance object
        Call SDKInstance.Close()
        Call SDKInstance.DestroyInstance()

    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        ' FormClosing is raised before FormClosed, so this log line is written before the SDK
        ' object is shut down.
        Call WriteLog("Beldadex HardMon Utility: Shutting down...")

    End Sub

    Private Sub frmMain_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated

        On Error Resume Next

        ' Check if there is already an instance running, if yes, ignore
        If Diagnostics.Process.GetProcessesByName("SelteDor").Count > 1 Then
            ' A count above one means more than one process of that name is running;
            ' Application.Exit followed by End stops this copy before it reads or writes any
            ' registry value.
            Call Application.Exit()
            End
        End If

        ' Attempt to get the KD instance handle
        KDInstance = RegistryGetValue(RegistryHive.LocalMachine, _
                                      "Software\Beldadex Products\Beldadex Doctor", _
                                      "InstanceID", _
                                      0)
        ' InstanceID defaults to 0 when absent; without a window to post to, the widget quits
        ' before publishing its own handle.
        If KDInstance = 0 Or KDInstance = Nothing Then
            Call Application.Exit()
            End
        End If

        ' The handle is stored as an Int32 in a DWORD value, so the other side can post &H6F
        ' requests to this form.
        Call RegistrySetValue(RegistryHive.LocalMachine, _
                              "Software\Beldadex Products\Beldadex Doctor", _
                              "HardMonHandle", Me.Handle.ToInt32, RegistryValueKind.DWord)

    End Sub

    Private Sub frmMain_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed

        On Error Resume Next

        ' Both values belong to this window's lifetime: once the handle is gone, the stored handle
        ' and the hardware text it published are cleared together.
        Call RegistryDeleteValue(RegistryHive.LocalMachine, _
                                "Software\Beldadex Products\Beldadex Doctor", "HardMonHandle")

        Call RegistryDeleteValue(RegistryHive.LocalMachine, _
                                "Software\Beldadex Products\Beldadex Doctor", "HardwareInfo")

    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        On Error Resume Next

        Select Case m.Msg
            ' WM_SETCURSOR: after the hand cursor is set, the early return skips MyBase.WndProc,
            ' so default handling cannot put back the class cursor.
            Case &H20

                ' Always set to hand cursor
                Call SetCursor(HandCursor)

                m.Result = IntPtr.Zero
                Exit Sub

            ' &H6F is the request message shared with the KDInstance window; wParam values other
            ' than 1, 2 and 3 do nothing here and just go on to the base handler.
            Case &H6F

                Select Case CInt(m.WParam)

                    Case 1

                        Dim sHardwareInfo As String

                        ' Gather hardware info and write to registry
                        sHardwareInfo = GetHardwareInfo()

                        ' Check the size of the hardware info string
                        If Len(sHardwareInfo) > 0 Then

                            ' The old value is deleted before the new one is written, so if the
                            ' following write fails, no stale HardwareInfo is left behind.
                            If RegistryExists(RegistryHive.LocalMachine, _
                                                "Software\Beldadex Products\Beldadex Doctor", _
                                                "HardwareInfo") Then

                                ' If it already exists, delete it first
                                Call RegistryDeleteValue(RegistryHive.LocalMachine, _
                                                "Software\Beldadex Products\Beldadex Doctor", "HardwareInfo")

                            End If

                            If RegistrySetValue(RegistryHive.LocalMachine, _
                                                "Software\Beldadex Products\Beldadex Doctor", _
                                                "HardwareInfo", _
                                                sHardwareInfo, RegistryValueKind.String) Then
                                                ' The reply is posted only after a successful write,
                                                ' so it signals that the value is ready to read; an
                                                ' empty string skips both the write and the reply.
                                                Call PostMessage(KDInstance, &H6F, 1, 1)
                            End If

                        End If

                        ' The repaint happens for every wParam 1 request, even when no text was
                        ' gathered.
                        Call Me.Refresh()

                    Case 2

                        ' The check timer is stopped first so no tick runs while the form closes;
                        ' Close then raises FormClosing and FormClosed, which log and shut the SDK
                        ' object down.
                        tmrCheck.Enabled = False
                        Me.Hide()
                        Me.Close()

                    Case 3

                        ' Settings are loaded, applied and then repainted in that order, so
                        ' ApplySettings and the paint use the values just read.
                        Call LoadSettings()
                        Call ApplySettings()
                        Call Me.Refresh()

                End Select

        End Select

        ' Every message except WM_SETCURSOR still reaches the base handler, including &H6F
        ' messages already handled above.
        MyBase.WndProc(m)

    End Sub

    Private Sub tmrCheck_Tick(sender As Object, e As EventArgs) Handles tmrCheck.Tick

        On Error Resume Next

        ' The interval is forced to 10000 ms on each tick, so whatever the first interval is, all
        ' later checks run every 10 seconds.
        If tmrCheck.Interval <> 10000 Then
            tmrCheck.Interval = 10000
        End If

        ' A failed check logs, stops the timer, hides the form and exits the application; End then
        ' stops the process right away.
        If Not CheckKDProcess() Then
            Call WriteLog("Beldadex HardMon Utility: No BeldadexDoctor.exe process found")
            tmrCheck.Enabled = False
            Me.Hide()
            Call Application.Exit()
            End
        End If

    End Sub

    ' Form loading procedure
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        On Error Resume Next

        ' Reset the device info arrays to a single element
        ReDim MotherboardDevice(0)
        ' Each device array is cut back to a single element at index 0 before anything fills it.
        ReDim CPUDevice(0)
        ReDim GPUDevice(0)
        ReDim DiskDevice(0)

        ' Set the form double buffering to avoid most refresh issues
        Me.DoubleBuffered = True
        ' Both settings make Paint draw into an off-screen buffer that is copied to the screen at
        ' once, so the widget does not flicker on each Refresh.
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)

        ' Load the custom mouse cursor
        Call LoadHandCursor()

        ' Both folder paths are set here, ahead of LoadSettings and the first WriteLog;
        ' sKDSettingsDir sits under the all-users application data folder.
        sDesktopDir = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        sKDSettingsDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Beldadex Products\Beldadex Doctor"

        ' Load Settings stored in %KD%\System.ini
        Call LoadSettings()

        Call WriteLog("Beldadex HardMon Utility: Version " & Application.ProductVersion & " starting...")

        ' Start-up stops at the first failed check, in this order: the other process, its AppPath
        ' file (skipped when bDebugCPUIDInIDE is set), then InitializeCPUID. Each failure exits
        ' before the timer is enabled.
        If Not CheckKDProcess() Then

            Call WriteLog("Beldadex HardMon Utility: No BeldadexDoctor.exe process found!")

            Call Application.Exit()
            End

        End If

        If Not bDebugCPUIDInIDE Then

            If Not File.Exists(RegistryGetValue(RegistryHive.LocalMachine, _
                        "Software\Beldadex Products\Beldadex Doctor", _
                        "AppPath", "")) Then

                Call WriteLog("Beldadex HardMon Utility: No BeldadexDoctor.exe file found!")

                Call Application.Exit()
                End

            End If

        End If

        If Not InitializeCPUID() Then

            ' Only this failure is reported to KDInstance, as &H6F with wParam 3, before exiting;
            ' the other start-up failures are only logged.
            Call PostMessage(KDInstance, &H6F, 3, 3)

            Call Application.Exit()
            End

        End If

        ' Get the hardware info and write it to the registry
        Call GetHardwareInfo()

        '- Apply settings stored in the %KD%\System.ini
        Call ApplySettings()

        ' Enable the system check timer (This timer will be disabled when Beldadex Doctor shuts down or reboot)
        tmrCheck.Enabled = True

    End Sub

    Private Sub frmMain_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        On Error Resume Next

        ' If the widget position is not locked
        If Not bWidgetLockPosition Then

            ' Only the left button drags: without a button down, the caption drag would go on until
            ' the next click.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' Releasing capture and sending WM_NCLBUTTONDOWN with HTCAPTION (2) makes Windows
                ' move the window as if its title bar were dragged. SendMessage returns only when
                ' the move ends, so the check below sees the final position.
                Call modWindow.ReleaseCapture()
                Call modWindow.SendMessage(Me.Handle, &HA1, 2, 0)
            End If

            ' This runs on every mouse move, not only after a drag. Settings are written only when
            ' Left or Top differs from the stored lWidgetX and lWidgetY, and CheckWidgetPosition
            ' runs before SaveSettings.
            If lWidgetX <> Me.Left Or lWidgetY <> Me.Top Then
                lWidgetX = Me.Left
                lWidgetY = Me.Top
                Call CheckWidgetPosition()
                Call SaveSettings()
            End If

        End If

    End Sub

    Private Sub frmMain_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp

        On Error Resume Next

        ' If the user pressed the right mosue button
        If e.Button = Windows.Forms.MouseButtons.Right Then

            '- Set the mnuWidgetLockPosition checkbox appropriately
            mnuWidgetLockPosition.Checked = bWidgetLockPosition

            '- Set the mnuWidgeAlwaysOnTop checkbox appropriately
            mnuWidgeAlwaysOnTop.Checked = bWidgetTopMost

            '- Set the mnuWidgetOpacity <value> checkbox appropriately
            mnuWidgetOpacity10.Checked = False
            mnuWidgetOpacity20.Checked = False
            mnuWidgetOpacity30.Checked = False
            mnuWidgetOpacity40.Checked = False
            mnuWidgetOpacity50.Checked = False
            mnuWidgetOpacity60.Checked = False
            mnuWidgetOpacity70.Checked = False
            mnuWidgetOpacity80.Checked = False
            mnuWidgetOpacity90.Checked = False
            mnuWidgetOpacity100.Checked = False

            '- Check the current widget opacity
            Select Case lWidgetOpacity

                ' Only the exact values 10, 20 and so on up to 100 match; a stored value such as
                ' 55 leaves all ten opacity items unchecked.
                Case 10
                    mnuWidgetOpacity10.Checked = True
                Case 20
                    mnuWidgetOpacity20.Checked = True
                Case 30
                    mnuWidgetOpacity30.Checked = True
                Case 40
                    mnuWidgetOpacity40.Checked = True

                Case 50
                    mnuWidgetOpacity50.Checked = True

                Case 60

                    mnuWidgetOpacity60.Checked = True

                Case 70

                    mnuWidgetOpacity70.Checked = True

                Case 80

                    mnuWidgetOpacity80.Checked = True

                Case 90

                    mnuWidgetOpacity90.Checked = True
                Case 100

                    mnuWidgetOpacity100.Checked = True

            End Select

            '- Set the mnuWidgetSize checkbox appropriately
            mnuWidgetSizeExtended.Checked = False
            mnuWidgetSizeCompact.Checked = False

            ' Exactly one of the two size items ends up checked, following bWidgetCompact.
            If bWidgetCompact Then
                mnuWidgetSizeCompact.Checked = True
            Else
                mnuWidgetSizeExtended.Checked = True
            End If

            ' e.X and e.Y are relative to the form, so adding its top-left gives a screen point: a
            ' click at (12, 30) on a form at (800, 100) opens the menu at (812, 130).
            mnuWidget.Show(e.X + Me.Location.X, e.Y + Me.Location.Y)

        End If

    End Sub

    '- The code when the user clicks the "Hide Widget" menu item
    Private Sub mnuWidgetHide_Click(sender As Object, e As EventArgs) Handles mnuWidgetHide.Click

        On Error Resume Next

        '- Hide the widget permanently
        bWidgetVisible = False

        ' ApplySettings acts on the cleared flag, and SaveSettings(True) stores it so the widget
        ' stays hidden on later starts.
        Call ApplySettings()
        Call SaveSettings(True)

    End Sub

    '- The code when the user clicks the "Lock Position" menu item
    Private Sub mnuWidgetLockPosition_Click(sender As Object, e As EventArgs) Handles mnuWidgetLockPosition.Click

        On Error Resume Next

        ' Checked was set from bWidgetLockPosition when the menu opened, so Not Checked flips the
        ' stored flag.
        bWidgetLockPosition = Not mnuWidgetLockPosition.Checked

        Call SaveSettings(True)

    End Sub

    '- This timer looks for the desktop worker window. When its state changes, the widget is put back
    'into the normal "always stay on bottom" mode.
    Private Sub tmrShowDesktop_Tick(sender As Object, e As EventArgs) Handles tmrShowDesktop.Tick

        On Error Resume Next

        Dim lDesktop As Integer
        Dim lTop As Integer
        Dim bDesktopIconsExist As Boolean

        ' The timer turns itself off once the widget is hidden.
        If Not bWidgetVisible Then
            tmrShowDesktop.Enabled = False
            Exit Sub
        End If

        lDesktop = GetDesktopWorkerWindow()

        ' An Integer compared with Nothing is compared with 0, so when no worker window is found,
        ' the search is skipped.
        If lDesktop <> Nothing Then
            ' Searches top-level windows after lDesktop in Z-order for one whose caption equals
            ' this form's text, so a match means the widget lies below the worker window.
            lTop = FindWindowEx(Nothing, lDesktop, Nothing, Me.Text)
            bDesktopIconsExist = (lTop <> Nothing)
        Else
            bDesktopIconsExist = False
        End If

        '- If the state changed
        If bShowDesktop <> bDesktopIconsExist Then

            '- Set the new state
            bShowDesktop = bDesktopIconsExist

            '- If the desktop worker was found
            If bShowDesktop Then

                Debug.Print(TimeOfDay & " - Desktop worker detected!")

                ' Acts only on the change into the True state, not on every tick; both calls pass
                ' the same flag value 1040.
                Call SetWindowTopMost(Me.Handle, 1040)
                Call SetWindowNoTopMost(Me.Handle, 1040)

            Else

                Debug.Print(TimeOfDay & " - Desktop worker done.")

            End If

        End If

    End Sub

    '- The code when the user clicks the "Always on top" menu item
    Private Sub mnuWidgeAlwaysOnTop_Click(sender As Object, e As EventArgs) Handles mnuWidgeAlwaysOnTop.Click

        On Error Resume Next

        ' As with the lock item, Checked was set when the menu opened, so Not Checked is the new
        ' value.
        bWidgetTopMost = Not mnuWidgeAlwaysOnTop.Checked

        ' Top-most mode turns the desktop watch timer off because it is only needed while the
        ' widget sits at the bottom; leaving top-most turns it back on. Both calls pass the flag
        ' value 528.
        If bWidgetTopMost Then
            Call SetWindowTopMost(Me.Handle, 528)
            If tmrShowDesktop.Enabled Then tmrShowDesktop.Enabled = False
        Else
            Call SetWindowBottom(Me.Handle, 528)
            If Not tmrShowDesktop.Enabled Then tmrShowDesktop.Enabled = True
        End If

        Call SaveSettings(True)

    End Sub

    Private Sub frmMain_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint

        On Error Resume Next

        ' Every Refresh in this form ends up here; all drawing goes through DrawInterface with the
        ' form's Graphics.
        Call DrawInterface(e.Graphics)

    End Sub

    Private Sub mnuWidgetChangeSkin_Click(sender As Object, e As EventArgs) Handles mnuWidgetChangeSkin.Click

        On Error Resume Next

        ' The repaint and the save both happen after the skin change.
        Call ChangeSkin()
        Call Me.Refresh()
        Call SaveSettings(True)

    End Sub

    Private Sub mnuWidgetOpacity10_Click(sender As Object, e As EventArgs) Handles mnuWidgetOpacity10.Click

        On Error Resume Next

        lWidgetOpacity = 10
        ' Form.Opacity takes 0.0 to 1.0, so the stored percentage is divided by 100: 10 gives 0.1.
        ' The other opacity handlers differ only in the number.
        Me.Opacity = lWidgetOpacity / 100
        Call SaveSettings(True)

    End Sub

    Private Sub mnuWidgetOpacity20_Click(sender As Object, e As EventArgs) Handles mnuWidgetOpacity20.Click

        On Error Resume Next

        lWidgetOpacity = 20
        Me.Opacity = lWidgetOpacity / 100
        Call SaveSettings(True)

    End Sub

    Private Sub mnuWidgetOpacity30_Click(sender As Object, e As EventArgs) Handles mnuWidgetOpacity30.Click

        On Error Resume Next

        lWidgetOpacity = 30
        Me.Opacity = lWidgetOpacity / 100
        Call SaveSettings(True)

    End Sub

    Private Sub mnuWidgetOpacity40_Click(sender As Object, e As EventArgs) Handles mnuWidgetOpacity40.Click

        On Error Resume Next

        lWidgetOpacity = 40
        Me.Opacity = lWidgetOpacity / 100
        Call SaveSettings(True)

    End Sub

    Private Sub mnuWidgetOpacity50_Click(sender As Object, e As EventArgs) Handles mnuWidgetOpacity50.Click

        On Error Resume Next

        lWidgetOpacity = 50
        Me.Opacity = lWidgetOpacity / 100
        Call SaveSettings(True)

    End Sub

    Private Sub mnuWidgetOpacity60_Click(sender As Object, e As EventArgs) Handles mnuWidgetOpacity60.Click

        On Error Resume Next

        lWidgetOpacity = 60
        Me.Opacity = lWidgetOpacity / 100
        Call SaveSettings(True)

    End Sub

    Private Sub mnuWidgetOpacity70_Click(sender As Object, e As EventArgs) Handles mnuWidgetOpacity70.Click

        On Error Resume Next

        lWidgetOpacity = 70
        Me.Opacity = lWidgetOpacity / 100
        Call SaveSettings(True)

    End Sub

    Private Sub mnuWidgetOpacity80_Click(sender As Object, e As EventArgs) Handles mnuWidgetOpacity80.Click

        On Error Resume Next

        lWidgetOpacity = 80
        Me.Opacity = lWidgetOpacity / 100
        Call SaveSettings(True)

    End Sub

    Private Sub mnuWidgetOpacity90_Click(sender As Object, e As EventArgs) Handles mnuWidgetOpacity90.Click

        On Error Resume Next

        lWidgetOpacity = 90
        Me.Opacity = lWidgetOpacity / 100
        Call SaveSettings(True)

    End Sub

    Private Sub mnuWidgetOpacity100_Click(sender As Object, e As EventArgs) Handles mnuWidgetOpacity100.Click

        On Error Resume Next

        lWidgetOpacity = 100
        ' 100 gives 1.0, which is fully opaque.
        Me.Opacity = lWidgetOpacity / 100
        Call SaveSettings(True)

    End Sub

    '- Popping this form generating cascading rarely seen crash in .NET so that's why hiding is preferred
    Private Sub frmMain_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

        ' Any path that shows the form again while bWidgetVisible is False hides it straight away.
        On Error Resume Next

        '- Hide the widget permanently
        If Not bWidgetVisible Then Me.Hide()

    End Sub

    Private Sub mnuWidgetSizeCompact_Click(sender As Object, e As EventArgs) Handles mnuWidgetSizeCompact.Click

        On Error Resume Next

        ' Only the flag changes here; the form is then saved and repainted with the new value.
        bWidgetCompact = True
        SaveSettings(True)
        Me.Refresh()

    End Sub

    Private Sub mnuWidgetSizeExtended_Click(sender As Object, e As EventArgs) Handles mnuWidgetSizeExtended.Click

        On Error Resume Next

        ' Same as the compact handler, with the flag cleared.
        bWidgetCompact = False
        SaveSettings(True)
        Me.Refresh()

    End Sub

    Private Sub mnuWidgetOpenHarwareMonitor_Click(sender As Object, e As EventArgs) Handles mnuWidgetOpenHarwareMonitor.Click

        On Error Resume Next

        ' Sends the same request as a double-click, and only when the KDInstance handle is known.
        If KDInstance <> 0 Then
            Call PostMessage(KDInstance, &H6F, 2, 2)
        End If

    End Sub

#End Region

End Class
