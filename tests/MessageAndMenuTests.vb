''' <summary>
''' The jobs the host asks for by message (J3, J4, J5) and those of the mouse and the context menu
''' (J8 to J16), each through the running widget.
''' </summary>
Public Class MessageAndMenuTests

    ''' <summary>
    ''' Read on the UI thread, which owns the form; the handle comes back as the Integer that
    ''' PostMessage takes.
    ''' </summary>
    Private Function HandleOfWidget() As Integer
        Return OnUi(Function() Widget.Handle.ToInt32)
    End Function

    <Fact>
    Public Sub J3_RefreshWritesTheSummaryAnswersTheHostAndShowsTheRise()
        StartWidget()
        ' Message 0x6F with 1 asks for a reading. The widget answers the host with 1 and writes
        ' the summary into HKLM, where the processor part lists each core's temperature.
        PostMessage(HandleOfWidget, &H6F, 1, 1)
        Assert.True(HostGot(1))
        Assert.Contains("####Processor###4;TEMP-Core #0=52;TEMP-Core #1=54", CStr(RegistryGetValue(RegistryHive.LocalMachine, KeyPath, "HardwareInfo", "")))

        ' Both cores go up by 20, so the core average goes from 53 to 73.
        WriteSensors(Sensors.Replace("Core #0;52", "Core #0;72").Replace("Core #1;54", "Core #1;74"))
        PostMessage(HandleOfWidget, &H6F, 1, 1)
        ' PostMessage returns before the widget handles the message, so the test waits for the new
        ' summary instead of reading it at once.
        Assert.True(WaitFor(Function() CStr(RegistryGetValue(RegistryHive.LocalMachine, KeyPath, "HardwareInfo", "")).Contains("TEMP-Core #0=72")))
        ' With CPUDevice at 73 and LastCPUDevice at 53, the rise of 20 is more than the five the
        ' trend arrow needs, so the increase arrow is chosen.
        OnUi(Sub() Assert.Same(sPictureArrowIncreaseIcon, CallPrivate(Nothing, ModuleType("modInterface"), "GetTrendPicture", CPUDevice(1).Temperature, LastCPUDevice(1).Temperature)))
    End Sub

    <Fact>
    Public Sub J4_CloseRequestClosesTheWidgetAndClearsItsValues()
        StartWidget()
        ' A reading comes first so that HardwareInfo exists; its absence after the close then
        ' shows that the widget deleted it.
        PostMessage(HandleOfWidget, &H6F, 1, 1)
        Assert.True(HostGot(1))
        ' The form is kept so its timer and its disposal can be checked after the close.
        Dim running As frmMain = OnUi(Function() Widget())
        PostMessage(HandleOfWidget, &H6F, 2, 2)
        Assert.True(WaitFor(Function() running.IsDisposed))
        Assert.False(running.tmrCheck.Enabled)
        Assert.False(RegistryExists(RegistryHive.LocalMachine, KeyPath, "HardMonHandle"))
        Assert.False(RegistryExists(RegistryHive.LocalMachine, KeyPath, "HardwareInfo"))
    End Sub

    <Fact>
    Public Sub J5_ReloadRequestAppliesTheSettingsAgain()
        StartWidget()
        ' The value is written straight into the hive the widget reads, without the menu; message
        ' 3 makes the widget read its settings again.
        RegistrySetValue(SettingsHive, KeyPath, "WidgetOpacity", 40, RegistryValueKind.DWord)
        PostMessage(HandleOfWidget, &H6F, 3, 3)
        ' Opacity is the setting in percent divided by 100, so 40 gives 0.4.
        Assert.True(WaitFor(Function() Widget.Opacity = 0.4))
        Assert.Equal(40, Setting("WidgetOpacity"))
    End Sub

    ''' <summary>Drags the widget by 100 px left and down with the mouse.</summary>
    Private Sub Drag()
        ' The drag grabs the widget 20 px inside its top-left corner.
        Dim start As Point = OnUi(Function() Widget.Location + New Size(20, 20))
        ' The 2 px move after the press starts the drag. The next move takes the cursor 100 px
        ' left and 100 px down from that step. The last move comes after the release, so it must
        ' not move the widget.
        XDoTool(String.Format("mousemove {0} {1} sleep 0.3 mousedown 1 mousemove {2} {3} sleep 0.5 mousemove {4} {5} sleep 0.5 mouseup 1 sleep 0.3 mousemove {6} {5} sleep 0.5",
                              start.X, start.Y, start.X + 2, start.Y + 2, start.X - 98, start.Y + 102, start.X - 96))
    End Sub

    <Fact>
    Public Sub J8_DraggingMovesAndSavesTheWidgetUnlessLocked()
        StartWidget()
        Dim before As Point = OnUi(Function() Widget.Location)
        Drag()
        ' Half the drag distance is enough to show the move without depending on the exact pixel
        ' count.
        Assert.True(WaitFor(Function() Widget.Left < before.X - 50 And Widget.Top > before.Y + 50))
        OnUi(Sub()
                 Assert.Equal(Widget.Left, Setting("WidgetX"))
                 Assert.Equal(Widget.Top, Setting("WidgetY"))
                 ' Locking goes straight through the flag here, without the menu.
                 bWidgetLockPosition = True
             End Sub)
        before = OnUi(Function() Widget.Location)
        Drag()
        ' The location is read right after the second drag, because a locked widget must not move
        ' at all.
        Assert.Equal(before, OnUi(Function() Widget.Location))
    End Sub

    ''' <summary>Right-clicks the widget, as frmMain_MouseUp gets it.</summary>
    Private Sub RightClick()
        ' Reflection calls Control.OnMouseUp, so the form gets a right-button release at (5, 5) as
        ' if from the mouse. This opens the menu with its checks set from the current settings.
        CallPrivate(Widget, GetType(Control), "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        ' The menu is closed at once so it doesn't stay open during later steps.
        Widget.mnuWidget.Close()
    End Sub

    <Fact>
    Public Sub J9_TheMenuShowsTheSettingsAndTheirTexts()
        ' Settings are given as name/value pairs before the start. WidgetCompact 0 is the extended
        ' size, and the language value replaces the item's text.
        StartWidget(, {"WidgetLockPosition", 1, "WidgetOpacity", 30, "WidgetCompact", 0, "WidgetLang_LockPosition", "Position sperren"})
        OnUi(Sub()
                 RightClick()
                 Assert.True(Widget.mnuWidgetLockPosition.Checked)
                 Assert.False(Widget.mnuWidgeAlwaysOnTop.Checked)
                 Assert.True(Widget.mnuWidgetOpacity30.Checked)
                 Assert.False(Widget.mnuWidgetOpacity80.Checked)
                 Assert.True(Widget.mnuWidgetSizeExtended.Checked)
                 Assert.False(Widget.mnuWidgetSizeCompact.Checked)
                 Assert.Equal("Position sperren", Widget.mnuWidgetLockPosition.Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub J10_DoubleClickAndTheMenuItemOpenTheHardwareMonitor()
        StartWidget()
        ' The double click, raised through OnDoubleClick, sends message 2 to the host.
        OnUi(Sub() CallPrivate(Widget, GetType(Control), "OnDoubleClick", EventArgs.Empty))
        Assert.True(HostGot(2))
        Dim ignored As Integer
        ' The double click's 2 is taken off the host queue, so the next check needs a new 2 from
        ' the menu item.
        HostMessages.TryDequeue(ignored)
        OnUi(Sub() Widget.mnuWidgetOpenHarwareMonitor.PerformClick())
        Assert.True(HostGot(2))
    End Sub

    <Fact>
    Public Sub J11_HideWidgetHidesItForGood()
        StartWidget()
        OnUi(Sub() Widget.mnuWidgetHide.PerformClick())
        ' Hiding saves WidgetVisible as 0 and tells the host with message 4, the settings-changed
        ' message.
        Assert.True(HostGot(4))
        OnUi(Sub()
                 Assert.False(Widget.Visible)
                 Assert.Equal(0, Setting("WidgetVisible"))
             End Sub)
    End Sub

    <Fact>
    Public Sub J13_WidgetSizeIsSavedAndTold()
        StartWidget()
        OnUi(Sub() Widget.mnuWidgetSizeExtended.PerformClick())
        Assert.True(HostGot(4))
        ' The extended height comes from CalculateInterfaceHeight; with the four devices it is 2 +
        ' 4 * (27 + 20 + 20) + 4 = 274.
        Assert.True(WaitFor(Function() Widget.Height = CalculateInterfaceHeight() And Not bWidgetCompact))
        Assert.Equal(0, Setting("WidgetCompact"))
        OnUi(Sub() Widget.mnuWidgetSizeCompact.PerformClick())
        ' Compact gives each of the four devices one 20 px row: 2 + 80 + 4 = 86.
        Assert.True(WaitFor(Function() Widget.Height = 2 + 4 * 20 + 4))
        Assert.Equal(1, Setting("WidgetCompact"))
    End Sub

    <Fact>
    Public Sub J14_OpacityIsAppliedSavedAndTold()
        StartWidget()
        OnUi(Sub() Widget.mnuWidgetOpacity60.PerformClick())
        Assert.True(HostGot(4))
        ' The 60 item gives an opacity of 0.6 and saves 60.
        OnUi(Sub() Assert.Equal(0.6, Widget.Opacity))
        Assert.Equal(60, Setting("WidgetOpacity"))
    End Sub

    <Fact>
    Public Sub J15_LockPositionTogglesIsSavedAndTold()
        StartWidget()
        OnUi(Sub()
                 ' Each click follows a right-click, so the item starts from the state the menu
                 ' shows for the saved setting; the two clicks go to 1 and then back to 0.
                 RightClick()
                 Widget.mnuWidgetLockPosition.PerformClick()
             End Sub)
        Assert.True(HostGot(4))
        Assert.Equal(1, Setting("WidgetLockPosition"))
        OnUi(Sub()
                 RightClick()
                 Widget.mnuWidgetLockPosition.PerformClick()
             End Sub)
        Assert.Equal(0, Setting("WidgetLockPosition"))
    End Sub

    ''' <summary>The top-level windows' titles, top first, as the X server stacks them.</summary>
    Private Function Stacking() As List(Of String)
        ' xwininfo lists the root window's children, each with its id and quoted title; the regex
        ' keeps the titles in that order.
        Dim info As New ProcessStartInfo("xwininfo", "-root -children") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            Dim sOutput As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return Text.RegularExpressions.Regex.Matches(sOutput, "0x[0-9a-f]+ ""([^""]*)""").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value).ToList()
        End Using
    End Function

    <Fact>
    Public Sub J16_AlwaysOnTopRaisesTheWidgetAndTurningItOffLowersIt()
        StartWidget()
        OnUi(Sub()
                 RightClick()
                 Widget.mnuWidgeAlwaysOnTop.PerformClick()
             End Sub)
        Assert.True(HostGot(4))
        Assert.Equal(1, Setting("WidgetTopMost"))
        Dim order As List(Of String) = Stacking()
        ' An earlier index means higher in the stack, so the widget must be above the test's own
        ' host window.
        Assert.True(order.IndexOf("Beldadex Hardware Monitor") < order.IndexOf("Test Host"))
        ' While the widget is topmost its show-desktop timer is stopped; turning the option off
        ' starts the timer again.
        Assert.False(OnUi(Function() Widget.tmrShowDesktop.Enabled))

        OnUi(Sub()
                 RightClick()
                 Widget.mnuWidgeAlwaysOnTop.PerformClick()
             End Sub)
        order = Stacking()
        Assert.True(order.IndexOf("Beldadex Hardware Monitor") > order.IndexOf("Test Host"))
        Assert.True(OnUi(Function() Widget.tmrShowDesktop.Enabled))
        Assert.Equal(0, Setting("WidgetTopMost"))
    End Sub

    ''' <summary>
    ''' These Xlib calls make a plain window that the test controls.
    ''' </summary>
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal sName As IntPtr) As IntPtr
    Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (ByVal hDisplay As IntPtr) As IntPtr
    Private Declare Function XCreateSimpleWindow Lib "libX11.so.6" (ByVal hDisplay As IntPtr, ByVal hParent As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal BorderWidth As Integer, ByVal Border As IntPtr, ByVal Background As IntPtr) As IntPtr
    Private Declare Function XSetClassHint Lib "libX11.so.6" (ByVal hDisplay As IntPtr, ByVal hWindow As IntPtr, ByVal Hint As IntPtr()) As Integer
    Private Declare Function XStoreName Lib "libX11.so.6" (ByVal hDisplay As IntPtr, ByVal hWindow As IntPtr, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal sName As String) As Integer
    Private Declare Function XMapRaised Lib "libX11.so.6" (ByVal hDisplay As IntPtr, ByVal hWindow As IntPtr) As Integer
    Private Declare Function XFlush Lib "libX11.so.6" (ByVal hDisplay As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal hDisplay As IntPtr) As Integer

    <Fact>
    Public Sub J17_TheWidgetComesUpAboveTheDesktopWorker()
        StartWidget()
        ' IntPtr.Zero opens the display named by the DISPLAY variable.
        Dim hDisplay As IntPtr = XOpenDisplay(IntPtr.Zero)
        Try
            ' A screen-sized child of the root window stands for the desktop's worker window.
            Dim hWorker As IntPtr = XCreateSimpleWindow(hDisplay, XDefaultRootWindow(hDisplay), 0, 0, 1280, 800, 0, IntPtr.Zero, IntPtr.Zero)
            Dim sWorkerW As IntPtr = Runtime.InteropServices.Marshal.StringToHGlobalAnsi("WorkerW")
            ' The class hint is two string pointers, name then class. Both are set to WorkerW, the
            ' class that GetDesktopWorkerWindow looks for.
            XSetClassHint(hDisplay, hWorker, {sWorkerW, sWorkerW})
            XStoreName(hDisplay, hWorker, "Desktop worker")
            ' The window is mapped raised, so it starts above the widget, which must then come
            ' back above it.
            XMapRaised(hDisplay, hWorker)
            XFlush(hDisplay)
            Assert.True(WaitFor(Function() Stacking().IndexOf("Beldadex Hardware Monitor") < Stacking().IndexOf("Desktop worker")))
        Finally
            ' Closing the connection also takes the worker window away.
            XCloseDisplay(hDisplay)
        End Try
    End Sub

End Class
