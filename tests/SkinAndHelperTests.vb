''' <summary>J12 skins, J18 log, and the helpers the jobs rest on.</summary>
Public Class SkinAndHelperTests

    <Fact>
    Public Sub J12_ChangeSkinVisitsEverySkinAndLightThenComesBack()
        StartWidget()
        Dim visited As New List(Of String)
        OnUi(Sub()
                 ' #e6e6e6 is the title colour of the skin the widget starts with.
                 Assert.Equal("#e6e6e6", SkinValueTitleColor)
                 For i As Integer = 1 To 3
                     Widget.mnuWidgetChangeSkin.PerformClick()
                     visited.Add(sWidgetSkin)
                     Assert.Equal(sWidgetSkin, Setting("WidgetSkin"))
                     ' Each new skin's title colour comes from that skin's SkinSettings.ini,
                     ' except Light, which expects #333333.
                     Assert.Equal(If(sWidgetSkin = "Light", "#333333", New clsIni(IO.Path.Combine(RepoDir, "src", "Resources", "Skins", sWidgetSkin, "SkinSettings.ini")).GetString("Colors", "TitleColor", "")), SkinValueTitleColor)
                 Next
             End Sub)
        ' Three clicks give three different skins: Blue, Dark and Light in some order.
        Assert.Equal({"Blue", "Dark", "Light"}, visited.OrderBy(Function(s) s))
        ' The third skin is Dark, the starting skin, so the change cycles through the three and
        ' comes back.
        Assert.Equal("Dark", visited(2))
        Assert.True(HostGot(4))
    End Sub

    <Fact>
    Public Sub J18_DebugModeWritesEachLogLineToTheDesktop()
        sDesktopDir = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        Dim sLog As String = IO.Path.Combine(sDesktopDir, "BeldadexPCDoctor.log")
        ' The log is deleted first, so a file found later comes from this test.
        IO.File.Delete(sLog)
        bDebugMode = False
        ' With debug mode off nothing is written, and no file is created.
        WriteLog("not kept")
        Assert.False(IO.File.Exists(sLog))
        bDebugMode = True
        WriteLog("kept line")
        ' Debug mode is switched off before the check, so a failed assertion doesn't leave logging
        ' on.
        bDebugMode = False
        ' The text follows a bracketed prefix.
        Assert.EndsWith("] kept line", IO.File.ReadAllText(sLog).TrimEnd())
    End Sub

    <Fact>
    Public Sub ProgressBarFillFollowsTheBands()
        ' LoadGraphics reads its pictures from the source tree here.
        sKDSettingsDir = IO.Path.Combine(RepoDir, "src")
        sWidgetSkin = "Dark"
        LoadGraphics()
        ' The limits are warning 50 and critical 80. A value equal to a limit stays in the lower
        ' band, so 50 is green, 51 to 80 yellow and 81 red.
        Dim fills As New Dictionary(Of Integer, Color) From {{50, Color.FromArgb(&H2E, &HB8, &H2E)}, {51, Color.FromArgb(&HF0, &HD0, 0)}, {80, Color.FromArgb(&HF0, &HD0, 0)}, {81, Color.FromArgb(&HE0, &H20, &H20)}}
        For Each fill In fills
            Using picture As New Bitmap(120, 20), g As Graphics = Graphics.FromImage(picture)
                DrawProgressBar(g, 0, 0, 102, 12, fill.Key, True, 50, 80)
                ' Pixel (20, 6) lies in the filled part of the bar for each of these values.
                Assert.Equal(fill.Value.ToArgb, picture.GetPixel(20, 6).ToArgb)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub TrendArrowNeedsAMoveOfMoreThanFive()
        sKDSettingsDir = IO.Path.Combine(RepoDir, "src")
        LoadGraphics()
        Dim trend = Function(iNow As Integer, iBefore As Integer) CallPrivate(Nothing, ModuleType("modInterface"), "GetTrendPicture", iNow, iBefore)
        ' A rise of 6 (54 to 60) shows the increase arrow and a fall of 6 the decrease arrow. A
        ' move of exactly 5 shows the transparent arrow, as does a last reading of -1, which
        ' stands for no reading.
        Assert.Same(sPictureArrowIncreaseIcon, trend(60, 54))
        Assert.Same(sPictureArrowTransparentIcon, trend(60, 55))
        Assert.Same(sPictureArrowDecreaseIcon, trend(48, 54))
        Assert.Same(sPictureArrowTransparentIcon, trend(49, 54))
        Assert.Same(sPictureArrowTransparentIcon, trend(60, -1))
    End Sub

    <Fact>
    Public Sub IniGivesTheDefaultForAMissingFileSectionOrKey()
        Dim sIni As String = IO.Path.Combine(IO.Path.GetTempPath(), "hm-test.ini")
        ' The key and the value have spaces around them and the section name is lower case; the
        ' same key in [Other] must be ignored.
        IO.File.WriteAllText(sIni, "[Other]" & vbLf & "TitleColor=#111111" & vbLf & "[colors]" & vbLf & " TitleColor = #222222 " & vbLf)
        Dim ini As New clsIni(sIni)
        ' Section and key match in any letter case, and the value comes back trimmed.
        Assert.Equal("#222222", ini.GetString("Colors", "titlecolor", "#d"))
        Assert.Equal("#d", ini.GetString("Colors", "TextColor", "#d"))
        Assert.Equal("#d", ini.GetString("Missing", "TitleColor", "#d"))
        Assert.Equal("#d", New clsIni(sIni & ".missing").GetString("Colors", "TitleColor", "#d"))
    End Sub

    <Fact>
    Public Sub CheckKDProcessFailsWithoutAHost()
        ' On the UI thread, so that no tick of the running widget's host watch sees the switch off.
        OnUi(Sub()
                 Dim bSaved As Boolean = bDebugCPUIDInIDE
                 bDebugCPUIDInIDE = False
                 Dim bFound As Boolean = CheckKDProcess()
                 ' The switch is restored before the assertion, so a failure doesn't leave it off.
                 bDebugCPUIDInIDE = bSaved
                 Assert.False(bFound)
             End Sub)
    End Sub

    <Fact>
    Public Sub RegistryHelpersOnAMissingKeyOrValue()
        Const sMissingKey As String = "Software\Beldadex Products\No Such Key"
        ' A missing key gives the default and counts as absent, and a delete from it reports
        ' False.
        Assert.Equal(5, RegistryGetValue(RegistryHive.CurrentUser, sMissingKey, "Value", 5))
        Assert.False(RegistryExists(RegistryHive.CurrentUser, sMissingKey))
        Assert.False(RegistryDeleteValue(RegistryHive.CurrentUser, sMissingKey, "Value"))

        Assert.True(RegistrySetValue(RegistryHive.CurrentUser, KeyPath, "Present", 1, RegistryValueKind.DWord))
        Assert.Equal(5, RegistryGetValue(RegistryHive.CurrentUser, KeyPath, "Absent", 5))
        Assert.False(RegistryExists(RegistryHive.CurrentUser, KeyPath, "Absent"))
        Assert.True(RegistryExists(RegistryHive.CurrentUser, KeyPath))
        Assert.False(RegistryDeleteValue(RegistryHive.CurrentUser, KeyPath, "Absent"))
        ' An empty key path doesn't reach the value stored under KeyPath, so the default comes
        ' back.
        Assert.Equal(5, RegistryGetValue(RegistryHive.CurrentUser, "", "Present", 5))
        ' A delete reports on the value it deleted, whatever else the key holds.
        RegistrySetValue(RegistryHive.CurrentUser, KeyPath, "HardMonHandle", 1, RegistryValueKind.DWord)
        Assert.True(RegistryDeleteValue(RegistryHive.CurrentUser, KeyPath, "Present"))
    End Sub

End Class
