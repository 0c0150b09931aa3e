''' <summary>
''' Draws a hardware-monitor widget onto a supplied Graphics surface, and keeps skin bitmaps, label
''' strings and skin colors as module-wide state that the small GDI+ and TextRenderer helpers read.
''' LoadGraphics and GetSkinSettings fill that state from the current skin folder, falling back to
''' the shared Resources folder. ChangeSkin moves to the next skin and reruns both. DrawInterface
''' first asks CalculateInterfaceHeight for the height and resizes frmMain to match. It then walks
''' the motherboard, CPU, GPU and disk arrays from index 1 and draws either a full layout with
''' progress bars or a compact one-line-per-device layout, with trend arrows that compare each
''' reading to the previous one. Every routine runs under On Error Resume Next, so a failing
''' statement is skipped and the rest still runs.
''' </summary>
Module modInterface
    ''' <summary>
    ''' Passed to LoadCursor with a zero instance handle, which asks Windows for a predefined system
    ''' cursor rather than one from a module's own resources.
    ''' </summary>
    Private Const IDC_HAND As Long = 32649
    ''' <summary>
    ''' Handles are declared as Integer here. LoadHandCursor is the only caller in this module.
    ''' </summary>
    Private Declare Function LoadCursor Lib "user32" Alias "LoadCursorA" (ByVal hInstance As Integer, ByVal lpCursorName As Integer) As Integer
    ''' <summary>
    ''' Takes a cursor handle such as the one LoadHandCursor stores in HandCursor.
    ''' </summary>
    Public Declare Function SetCursor Lib "user32" (ByVal hCursor As Integer) As Integer

    ''' <summary>
    ''' Stretched over the whole form by DrawInterface, one pixel taller than the form, before
    ''' anything else is drawn.
    ''' </summary>
    Public sPictureBackground As Bitmap
    ''' <summary>
    ''' Holds the handle from LoadHandCursor and stays 0 until that routine has run.
    ''' </summary>
    Public HandCursor As Integer
    ''' <summary>
    ''' Device icons. Each is drawn at 12 by 12 pixels at x 8, beside the device name, in both
    ''' layouts.
    ''' </summary>
    Public sPictureMotherboard As Bitmap
    Public sPictureCPU As Bitmap
    Public sPictureGPU As Bitmap
    Public sPictureDisk As Bitmap
    ''' <summary>
    ''' The empty image is the progress track. DrawProgressBar picks one of the three fills from the
    ''' band the value falls in.
    ''' </summary>
    Public sPictureProgressEmpty As Bitmap
    Public sPictureProgressGreen As Bitmap
    Public sPictureProgressYellow As Bitmap
    Public sPictureProgressRed As Bitmap
    ''' <summary>
    ''' Chosen by GetTrendPicture. The transparent arrow is drawn when there is no marked change, so
    ''' the arrow slot keeps its space and the columns stay aligned.
    ''' </summary>
    Public sPictureArrowIncreaseIcon As Bitmap
    Public sPictureArrowDecreaseIcon As Bitmap
    Public sPictureArrowTransparentIcon As Bitmap

    ''' <summary>
    ''' Label text. In this module lng_Usage and lng_Temperature label the full-layout rows and also
    ''' set where the bars start, and lng_NoDevicesInfo fills the widget when no device has a
    ''' reading.
    ''' </summary>
    Public lng_HideWidget As String
    Public lng_LockPosition As String
    Public lng_AlwaysOnTop As String
    Public lng_ChangeSkin As String
    Public lng_Opacity As String
    Public lng_Usage As String
    Public lng_Temperature As String
    Public lng_WidgetSize As String
    Public lng_SizeExtended As String
    Public lng_SizeCompact As String
    Public lng_OpenHardwareMonitor As String
    Public lng_NoDevicesInfo As String

    ''' <summary>
    ''' HTML-style color strings that DrawLine and DrawText parse with ColorTranslator.FromHtml.
    ''' GetSkinSettings sets all seven on every call.
    ''' </summary>
    Public SkinValueBorderColorLight As String
    Public SkinValueBorderColorDark As String
    Public SkinValueTitleColor As String
    Public SkinValueTextColor As String
    Public SkinValueTrustedTextColor As String
    Public SkinValueWarningTextColor As String
    Public SkinValueCriticalTextColor As String

    ''' <summary>
    ''' Reloads every skin bitmap through LoadPicture, so sWidgetSkin must already name the wanted
    ''' skin. An image found in neither folder becomes Nothing. Drawing it then raises an error that
    ''' the drawing helpers swallow, so that element is simply left out.
    ''' </summary>
    Public Sub LoadGraphics()
        On Error Resume Next

        sPictureBackground = LoadPicture("Notify_Standard.png")
        sPictureMotherboard = LoadPicture("HW_Motherboard.png")
        sPictureCPU = LoadPicture("HW_CPU.png")
        sPictureGPU = LoadPicture("HW_Video.png")
        sPictureDisk = LoadPicture("HW_HDD.png")
        sPictureProgressEmpty = LoadPicture("ProgressBarEmpty.png")
        sPictureProgressGreen = LoadPicture("ProgressBarFillGreen.png")
        sPictureProgressYellow = LoadPicture("ProgressBarFillYellow.png")
        sPictureProgressRed = LoadPicture("ProgressBarFillRed.png")
        sPictureArrowIncreaseIcon = LoadPicture("ArrowIconIncrease.png")
        sPictureArrowDecreaseIcon = LoadPicture("ArrowIconDecrease.png")
        sPictureArrowTransparentIcon = LoadPicture("ArrowIconTransparent.png")

    End Sub

    ''' <summary>
    ''' The argument order is X1, X2, Y1, Y2, with both X values before both Y values.
    ''' Graphics.DrawLine wants X1, Y1, X2, Y2, so the call below reorders them. The line is one
    ''' pixel wide, and its pen is disposed on every call.
    ''' </summary>
    Public Sub DrawLine(ByVal myGraphics As Graphics, ByVal X1 As Integer, ByVal X2 As Integer, ByVal Y1 As Integer, ByVal Y2 As Integer, ByVal HTMLColor As String)
        On Error Resume Next

        ' If the color string can't be parsed, no pen is made, the next two statements fail
        ' quietly and nothing is drawn.
        Dim myPen As New Pen(ColorTranslator.FromHtml(HTMLColor), 1)
        myGraphics.DrawLine(myPen, X1, Y1, X2, Y2)
        myPen.Dispose()

    End Sub

    ''' <summary>
    ''' Measures with TextRenderer in regular Arial at the given point size, which is the font
    ''' DrawText uses when it is not bold, so the width matches what DrawText renders. If measuring
    ''' fails, the size stays empty and 0 is returned.
    ''' </summary>
    Public Function TextWidth(ByVal sText As String, ByVal FontSize As Integer) As Integer
        On Error Resume Next

        Dim myFont As New Font("Arial", FontSize, FontStyle.Regular, GraphicsUnit.Point)
        Dim myTextSize As Size

        myTextSize = TextRenderer.MeasureText(sText, myFont)
        myFont.Dispose()

        Return myTextSize.Width

    End Function

    ''' <summary>
    ''' Height counterpart of TextWidth, using the same font. DrawText uses it to size boxes, and
    ''' DrawInterface uses it for the height of device-name boxes.
    ''' </summary>
    Public Function TextHeight(ByVal sText As String, ByVal FontSize As Integer) As Integer
        On Error Resume Next

        Dim myFont As New Font("Arial", FontSize, FontStyle.Regular, GraphicsUnit.Point)
        Dim myTextSize As Size
        myTextSize = TextRenderer.MeasureText(sText, myFont)
        myFont.Dispose()
        Return myTextSize.Height

    End Function

    ''' <summary>
    ''' Draws text inside a rectangle whose top-left corner is X, Y. A Width or Height of 0 means
    ''' the text is measured instead, so the optional parameters can't ask for a zero-size box. The
    ''' default WordEllipsis flag cuts overflowing text with an ellipsis. Auto-sizing always
    ''' measures the regular weight, even when FontBold is set.
    ''' </summary>
    Public Sub DrawText(ByVal myGraphics As Graphics, ByVal sText As String, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Width As Integer = 0, Optional ByVal Height As Integer = 0, Optional ByVal HTMLColor As String = "#333333", Optional ByVal FontSize As Integer = 8, Optional ByVal Flags As TextFormatFlags = TextFormatFlags.WordEllipsis, Optional ByVal FontBold As Boolean = False)
        On Error Resume Next

        Dim myFont As Font, myFontStyle As FontStyle
        Dim myRectangle As Rectangle
        Dim lTextHeight As Integer, lTextWidth As Integer

        If FontBold = True Then
            myFontStyle = FontStyle.Bold
        Else
            myFontStyle = FontStyle.Regular
        End If

        myFont = New Font("Arial", FontSize, myFontStyle, GraphicsUnit.Point)

        ' For example, DrawText(g, lng_Usage, 6, y) passes neither Width nor Height, so both come
        ' from measuring the label at 8 points.
        If Width = 0 Then
            lTextWidth = TextWidth(sText, FontSize)
        Else
            lTextWidth = Width
        End If

        If Height = 0 Then
            lTextHeight = TextHeight(sText, FontSize)
        Else
            lTextHeight = Height
        End If

        myRectangle = New Rectangle(X, Y, lTextWidth, lTextHeight)
        ' A Color.Transparent background leaves the pixels behind the text as they are, so the
        ' skin background shows through.
        TextRenderer.DrawText(myGraphics, sText, myFont, myRectangle, ColorTranslator.FromHtml(HTMLColor), Color.Transparent, Flags)
        myFont.Dispose()

    End Sub

    ''' <summary>
    ''' Stretches the whole bitmap into the given rectangle without keeping its aspect ratio, which
    ''' is how a fill image becomes a bar of any length.
    ''' </summary>
    Public Sub DrawPicture(ByVal myGraphics As Graphics, ByVal Picture As Bitmap, ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer)
        On Error Resume Next

        Dim myRectangle As Rectangle

        myRectangle = New Rectangle(X, Y, Width, Height)
        myGraphics.DrawImage(Picture, myRectangle)

    End Sub

    ''' <summary>
    ''' Value is a percentage from 0 to 100 that is mapped onto the bar's width. LowEdge and
    ''' HighEdge split that range into three color bands.
    ''' </summary>
    Public Sub DrawProgressBar(ByVal myGraphics As Graphics, ByVal X As Integer, ByVal Y As Integer, _
                               ByVal Width As Integer, ByVal Height As Integer, ByVal Value As Integer, _
                               Optional ByVal ReverseColor As Boolean = False, _
                               Optional ByVal LowEdge As Integer = 33, Optional ByVal HighEdge As Integer = 66)
        On Error Resume Next

        Dim myProgressBar As Bitmap

        ' A value at or below LowEdge is low and a value above HighEdge is high, with yellow in
        ' between. Normally low is red and high is green. ReverseColor swaps them, and
        ' DrawInterface always passes True. For example, with edges 65 and 85 a usage of 70 is
        ' yellow, 90 is red and 40 is green.
        If Value > LowEdge Then
            If Value > HighEdge Then
                If ReverseColor = False Then
                    myProgressBar = sPictureProgressGreen
                Else
                    myProgressBar = sPictureProgressRed
                End If
            Else
                myProgressBar = sPictureProgressYellow
            End If
        Else
            If ReverseColor = False Then
                myProgressBar = sPictureProgressRed
            Else
                myProgressBar = sPictureProgressGreen
            End If
        End If

        ' The empty track is drawn first so that the fill drawn next covers its left part.
        DrawPicture(myGraphics, sPictureProgressEmpty, X, Y, Width, Height)
        ' The fill spans Value hundredths of Width minus 2. With Width 120 and Value 50 that is 50
        ' × 118 / 100 = 59 pixels, a Double converted to Integer for DrawPicture. Values above 100
        ' would stretch past the track, which is why DrawInterface caps temperatures at 100 before
        ' calling.
        DrawPicture(myGraphics, myProgressBar, X, Y, Value * ((Width - 2) / 100), Height)

        ' The border is drawn after both images so it lies on top of them: dark on the right and
        ' bottom edges, light on the top and left.
        DrawLine(myGraphics, X + Width, X + Width, Y, Y + Height, SkinValueBorderColorDark)
        DrawLine(myGraphics, X, X + Width, Y + Height, Y + Height, SkinValueBorderColorDark)
        DrawLine(myGraphics, X, X + Width, Y, Y, SkinValueBorderColorLight)
        DrawLine(myGraphics, X, X, Y, Y + Height, SkinValueBorderColorLight)

    End Sub

    ''' <summary>
    ''' Looks in the current skin's folder first, then in the shared Resources folder, so a skin
    ''' only needs to hold the images it changes. Returns Nothing when neither file exists.
    ''' The file is read through a stream, so it is not kept open and the path is resolved as File
    ''' resolves it.
    ''' </summary>
    Public Function LoadPicture(ByVal sPictureName As String) As Bitmap
        On Error Resume Next

        If IO.File.Exists(sKDSettingsDir & "\Resources\Skins\" & sWidgetSkin & "\" & sPictureName) = True Then
            ' If reading or decoding fails here, execution resumes at Exit Function with the
            ' result still Nothing, so the shared Resources copy is not tried.
            LoadPicture = Bitmap.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(sKDSettingsDir & "\Resources\Skins\" & sWidgetSkin & "\" & sPictureName)))
            Exit Function
        ElseIf IO.File.Exists(sKDSettingsDir & "\Resources\" & sPictureName) = True Then
            LoadPicture = Bitmap.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(sKDSettingsDir & "\Resources\" & sPictureName)))
            Exit Function
        End If
        LoadPicture = Nothing

    End Function

    ''' <summary>
    ''' Keeps the shared lWidgetX and lWidgetY on screen, moves frmMain there, and saves settings
    ''' only when the form actually moves. A stored position of exactly 0, 0 counts as having no
    ''' position. The widget then goes 20 pixels from the right edge and top of the primary screen.
    ''' For example, a 1920-pixel screen and a 220-pixel form give X = 1920 − 240 = 1680.
    ''' </summary>
    Public Sub CheckWidgetPosition()
        On Error Resume Next

        If lWidgetX = 0 And lWidgetY = 0 Then
            lWidgetX = Screen.PrimaryScreen.Bounds.Width - (frmMain.Width + 20)
            lWidgetY = 20
        End If
        ' Negative coordinates are clamped to 0 whatever the number of monitors.
        If lWidgetX < 0 Then lWidgetX = 0
        If lWidgetY < 0 Then lWidgetY = 0
        ' Screen.AllScreens is an array, so UBound 0 means one monitor. Only then are the right
        ' and bottom limits applied, because with more monitors a valid position can lie beyond
        ' the primary screen's bounds.
        If UBound(Screen.AllScreens) = 0 Then
            ' For example, on a 1920-pixel-wide screen with a 220-pixel form, any X above 1700
            ' becomes 1700, so the right edge of the form meets the screen edge.
            If lWidgetX > Screen.PrimaryScreen.Bounds.Width - frmMain.Width Then lWidgetX = Screen.PrimaryScreen.Bounds.Width - frmMain.Width
            If lWidgetY > Screen.PrimaryScreen.Bounds.Height - frmMain.Height Then lWidgetY = Screen.PrimaryScreen.Bounds.Height - frmMain.Height
        End If
        ' Comparing first means a call that changes nothing neither moves the form nor writes
        ' settings.
        If frmMain.Left <> lWidgetX Or frmMain.Top <> lWidgetY Then
            frmMain.Left = lWidgetX
            frmMain.Top = lWidgetY
            SaveSettings(False)
        End If


    End Sub

    ''' <summary>
    ''' Moves sWidgetSkin on to the next entry of sWidgetSkins, then reloads the bitmaps and colors.
    ''' SkinIndex compares entries with the full folder path built from sKDSettingsDir and the
    ''' current name, and the stored name is whatever RemoveFilePath returns for the chosen entry.
    ''' </summary>
    Public Sub ChangeSkin()
        On Error Resume Next

        Dim lSkinIndex As Integer

        lSkinIndex = SkinIndex(sKDSettingsDir & "\Resources\Skins\" & sWidgetSkin)
        ' If no entry matches the current skin's folder path, the first entry is chosen. If the
        ' list is empty, the index fails, the error is skipped and sWidgetSkin keeps its old
        ' value.
        If lSkinIndex = -1 Then
            sWidgetSkin = RemoveFilePath(sWidgetSkins(0))
        Else
            ' Stepping past the last entry wraps to the built-in "Light" skin. For example, with
            ' three entries and the current skin at index 2, 3 > 2 selects "Light". If no folder
            ' path then matches "Light", the next call starts again at entry 0.
            If lSkinIndex + 1 > UBound(sWidgetSkins) Then
                sWidgetSkin = "Light"
            Else
                sWidgetSkin = RemoveFilePath(sWidgetSkins(lSkinIndex + 1))
            End If
        End If
        ' Bitmaps are loaded before colors are read. Both calls read the skin name chosen above,
        ' so that name must be set first.
        LoadGraphics()
        GetSkinSettings(sWidgetSkin)

    End Sub

    ''' <summary>
    ''' The name "Light" uses built-in colors and reads no file. Any other skin reads the Colors
    ''' section of SkinSettings.ini in its own folder, passing the matching Light value as the third
    ''' argument of each GetString call.
    ''' </summary>
    Public Sub GetSkinSettings(ByVal sSkinName As String)
        On Error Resume Next

        Dim clsSkinSettings As clsIni

        If sSkinName = "Light" Then
            SkinValueBorderColorLight = "#c8c8c8"
            SkinValueBorderColorDark = "#969696"
            SkinValueTitleColor = "#333333"
            SkinValueTextColor = "#777979"
            SkinValueTrustedTextColor = "#1e781e"
            SkinValueWarningTextColor = "#ae6111"
            SkinValueCriticalTextColor = "#961e1e"
            Exit Sub
        Else
            ' If the ini object can't be created, clsSkinSettings stays Nothing. Every GetString
            ' call below then fails quietly, and the colors keep the previous skin's values.
            clsSkinSettings = New clsIni(sKDSettingsDir & "\Resources\Skins\" & sSkinName & "\SkinSettings.ini")
        End If

        SkinValueBorderColorLight = clsSkinSettings.GetString("Colors", "BorderColorLight", "#c8c8c8")
        SkinValueBorderColorDark = clsSkinSettings.GetString("Colors", "BorderColorDark", "#969696")
        SkinValueTitleColor = clsSkinSettings.GetString("Colors", "TitleColor", "#333333")
        SkinValueTextColor = clsSkinSettings.GetString("Colors", "TextColor", "#777979")
        SkinValueTrustedTextColor = clsSkinSettings.GetString("Colors", "TrustedTextColor", "#1e781e")
        SkinValueWarningTextColor = clsSkinSettings.GetString("Colors", "WarningTextColor", "#ae6111")
        SkinValueCriticalTextColor = clsSkinSettings.GetString("Colors", "CriticalTextColor", "#961e1e")

    End Sub

    ''' <summary>
    ''' Returns the position of sSkin in sWidgetSkins, or -1. The comparison is exact and case
    ''' sensitive, but for "/" and "\", which count as the same separator. An empty list gives -1.
    ''' </summary>
    Private Function SkinIndex(ByVal sSkin As String) As Integer
        On Error Resume Next

        Dim i As Integer

        If UBound(sWidgetSkins) >= 0 Then
            For i = 0 To UBound(sWidgetSkins)
                If Replace(sSkin, "/", "\") = Replace(sWidgetSkins(i), "/", "\") Then Return i
            Next
        End If
        Return -1

    End Function

    ''' <summary>
    ''' Must match DrawInterface row for row, because the form is resized to this exact height.
    ''' Devices are read from index 1. A reading of -1 means the reading is absent, and a device
    ''' with both readings absent is left out. The full layout counts 27 pixels for the header plus
    ''' 20 per reading, and the compact layout counts 20 per device. For example, in the full layout
    ''' a CPU with both readings and a disk with only a temperature give 2 + 67 + 47 + 4 = 120. In
    ''' the compact layout the same devices give 2 + 20 + 20 + 4 = 46.
    ''' </summary>
    Public Function CalculateInterfaceHeight() As Integer
        On Error Resume Next

        Dim lHeight As Integer
        Dim i As Integer

        ' Two pixels of top margin. With no visible device the total is 2 + 4 = 6, which
        ' DrawInterface treats as having nothing to show.
        lHeight = lHeight + 1 + 1

        If bWidgetCompact = False Then
            ' UBound > 0 requires at least one entry after index 0. An array that holds only index
            ' 0 adds nothing.
            If UBound(MotherboardDevice) > 0 Then
                For i = 1 To UBound(MotherboardDevice)
                    If MotherboardDevice(i).Temperature <> -1 Or MotherboardDevice(i).Utilization <> -1 Then
                        lHeight = lHeight + 27
                        If MotherboardDevice(i).Utilization <> -1 Then lHeight = lHeight + 20
                        If MotherboardDevice(i).Temperature <> -1 Then lHeight = lHeight + 20
                    End If
                Next
            End If
            If UBound(CPUDevice) > 0 Then
                For i = 1 To UBound(CPUDevice)
                    If CPUDevice(i).Temperature <> -1 Or CPUDevice(i).Utilization <> -1 Then
                        lHeight = lHeight + 27
                        If CPUDevice(i).Utilization <> -1 Then lHeight = lHeight + 20
                        If CPUDevice(i).Temperature <> -1 Then lHeight = lHeight + 20
                    End If
                Next
            End If
            If UBound(GPUDevice) > 0 Then
                For i = 1 To UBound(GPUDevice)
                    If GPUDevice(i).Temperature <> -1 Or GPUDevice(i).Utilization <> -1 Then
                        lHeight = lHeight + 27
                        If GPUDevice(i).Utilization <> -1 Then lHeight = lHeight + 20
                        If GPUDevice(i).Temperature <> -1 Then lHeight = lHeight + 20
                    End If
                Next
            End If
            If UBound(DiskDevice) > 0 Then
                For i = 1 To UBound(DiskDevice)
                    If DiskDevice(i).Temperature <> -1 Or DiskDevice(i).Utilization <> -1 Then
                        lHeight = lHeight + 27
                        If DiskDevice(i).Utilization <> -1 Then lHeight = lHeight + 20
                        If DiskDevice(i).Temperature <> -1 Then lHeight = lHeight + 20
                    End If
                Next
            End If
        Else
            ' Compact layout: one 20-pixel line per visible device, whichever readings it has.
            If UBound(MotherboardDevice) > 0 Then
                For i = 1 To UBound(MotherboardDevice)
                    If MotherboardDevice(i).Temperature <> -1 Or MotherboardDevice(i).Utilization <> -1 Then lHeight = lHeight + 20
                Next
            End If
            If UBound(CPUDevice) > 0 Then
                For i = 1 To UBound(CPUDevice)
                    If CPUDevice(i).Temperature <> -1 Or CPUDevice(i).Utilization <> -1 Then lHeight = lHeight + 20
                Next
            End If
            If UBound(GPUDevice) > 0 Then
                For i = 1 To UBound(GPUDevice)
                    If GPUDevice(i).Temperature <> -1 Or GPUDevice(i).Utilization <> -1 Then lHeight = lHeight + 20
                Next
            End If
            If UBound(DiskDevice) > 0 Then
                For i = 1 To UBound(DiskDevice)
                    If DiskDevice(i).Temperature <> -1 Or DiskDevice(i).Utilization <> -1 Then lHeight = lHeight + 20
                Next
            End If
        End If

        ' Bottom margin of 4 pixels, which the border lines drawn last sit within.
        lHeight = lHeight + 4

        Return lHeight

    End Function

    ''' <summary>
    ''' Renders the whole widget. lTime records the start so the elapsed time can be printed at the
    ''' end. The height is computed and the form resized before the background is drawn, so the
    ''' background and border match the new size.
    ''' </summary>
    Public Sub DrawInterface(ByVal myGraphics As Graphics)
        On Error Resume Next

        Dim i As Integer
        lTime = Environment.TickCount
        Dim lHeight As Integer = CalculateInterfaceHeight()
        Dim lBarTemperature As Integer, lCheckerPosition As Integer, lMaxWidth As Integer, lStartWidth As Integer
        Dim sTextColor As String, sTemperature As String

        ' A height of 6 is the empty total from CalculateInterfaceHeight. The form then becomes a
        ' 24-pixel strip with lng_NoDevicesInfo centered in it and its own border.
        If lHeight = 6 Then
            lHeight = 24
            If frmMain.Height <> lHeight Then frmMain.Size = New Size(frmMain.Width, lHeight)
            DrawPicture(myGraphics, sPictureBackground, 0, 0, frmMain.Width, frmMain.Height + 1)

            DrawText(myGraphics, lng_NoDevicesInfo, 4, 0, frmMain.Width - 4, frmMain.Height, SkinValueTitleColor, 8, TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.WordEllipsis, False)

            ' The border lines are inset: the right edge at Width − 1, the bottom at Height − 1,
            ' and the top and left at 1.
            DrawLine(myGraphics, frmMain.Width - 1, frmMain.Width - 1, 1, frmMain.Height, SkinValueBorderColorDark)
            DrawLine(myGraphics, 1, frmMain.Width, frmMain.Height - 1, frmMain.Height - 1, SkinValueBorderColorDark)
            DrawLine(myGraphics, 1, frmMain.Width, 1, 1, SkinValueBorderColorLight)
            DrawLine(myGraphics, 1, 1, 1, frmMain.Height, SkinValueBorderColorLight)

            Exit Sub
        End If
        If frmMain.Height <> lHeight Then frmMain.Size = New Size(frmMain.Width, lHeight)
        DrawPicture(myGraphics, sPictureBackground, 0, 0, frmMain.Width, frmMain.Height + 1)

        '//Draw devices
        If bWidgetCompact = False Then
            ' Bars start 24 pixels past the wider of the two row labels. For example, labels 40
            ' and 70 pixels wide give lStartWidth 94. In the compact layout lStartWidth stays 0
            ' and is not used.
            If TextWidth(lng_Usage, 8) > TextWidth(lng_Temperature, 8) Then lStartWidth = 24 + TextWidth(lng_Usage, 8) Else lStartWidth = 24 + TextWidth(lng_Temperature, 8)
        End If
        ' lCheckerPosition is the running Y position. It starts at 3, and each row below adds the
        ' same amount that CalculateInterfaceHeight counted for it.
        lCheckerPosition = lCheckerPosition + 3

        ' The four device sections repeat one pattern with different arrays, icons and thresholds.
        ' A layout change has to be made in all four and in CalculateInterfaceHeight.
        If UBound(MotherboardDevice) > 0 Then
            For i = 1 To UBound(MotherboardDevice)
                If MotherboardDevice(i).Temperature <> -1 Or MotherboardDevice(i).Utilization <> -1 Then
                    If bWidgetCompact = False Then
                        ' Header row: the icon at x 8 and the bold name from x 24 across the rest
                        ' of the width. The next row starts 27 pixels lower.
                        DrawPicture(myGraphics, sPictureMotherboard, 8, lCheckerPosition + 4, 12, 12)
                        DrawText(myGraphics, MotherboardDevice(i).Name, 24, lCheckerPosition + 3, frmMain.Width - 28, TextHeight(MotherboardDevice(i).Name, 8), SkinValueTitleColor, 8, TextFormatFlags.WordEllipsis, True)
                        lCheckerPosition = lCheckerPosition + 27
                        If MotherboardDevice(i).Utilization <> -1 Then
                            DrawText(myGraphics, lng_Usage, 6, lCheckerPosition, , , SkinValueTitleColor)
                            ' The bar leaves 56 pixels on the right for the 12-pixel arrow and the
                            ' 44-pixel value. For example, with a 220-pixel form and lStartWidth
                            ' 94, the bar is 70 pixels wide at x 94, the arrow sits at 170 and the
                            ' text box at 178. With ReverseColor and edges 65 and 85, usage up to
                            ' 65 is green, 66 to 85 is yellow and above 85 is red.
                            DrawProgressBar(myGraphics, lStartWidth, lCheckerPosition, frmMain.Width - lStartWidth - 56, 12, MotherboardDevice(i).Utilization, True, 65, 85)
                            ' The arrow compares the current reading with the one in
                            ' LastMotherboardDevice at the same index. That array needs an entry
                            ' at every index used here, or the arrow is skipped.
                            DrawPicture(myGraphics, GetTrendPicture(MotherboardDevice(i).Utilization, LastMotherboardDevice(i).Utilization), lStartWidth + frmMain.Width - lStartWidth - 50, lCheckerPosition, 12, 12)
                            DrawText(myGraphics, MotherboardDevice(i).Utilization & " %", lStartWidth + (frmMain.Width - lStartWidth - 42), lCheckerPosition, 44, , SkinValueTitleColor, , TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter)
                            lCheckerPosition = lCheckerPosition + 20
                        End If
                        If MotherboardDevice(i).Temperature <> -1 Then
                            DrawText(myGraphics, lng_Temperature, 6, lCheckerPosition, , , SkinValueTitleColor)
                            ' The bar is capped at 100 because DrawProgressBar treats its value as
                            ' a percentage. The text still shows the real reading, and the bands
                            ' use the configured motherboard warning and critical levels.
                            If MotherboardDevice(i).Temperature > 100 Then lBarTemperature = 100 Else lBarTemperature = MotherboardDevice(i).Temperature
                            DrawProgressBar(myGraphics, lStartWidth, lCheckerPosition, frmMain.Width - lStartWidth - 56, 12, lBarTemperature, True, lTempMotherboardWarning, lTempMotherboardCritical)
                            DrawPicture(myGraphics, GetTrendPicture(MotherboardDevice(i).Temperature, LastMotherboardDevice(i).Temperature), lStartWidth + frmMain.Width - lStartWidth - 50, lCheckerPosition, 12, 12)
                            ' Readings are held in Celsius. They are shown as they are, or passed
                            ' through CelsiusToFahrenheit when bTempCelsius is off.
                            If bTempCelsius Then
                                sTemperature = MotherboardDevice(i).Temperature & " C"
                            Else
                                sTemperature = CelsiusToFahrenheit(MotherboardDevice(i).Temperature) & " F"
                            End If
                            DrawText(myGraphics, sTemperature, lStartWidth + (frmMain.Width - lStartWidth - 42), lCheckerPosition, 44, , SkinValueTitleColor, , TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter)
                            lCheckerPosition = lCheckerPosition + 20
                        End If
                    Else
                        ' A compact row is laid out from right to left. lMaxWidth starts 8 pixels
                        ' from the right edge and moves left past the temperature, its arrow, the
                        ' usage and its arrow, and what remains bounds the name.
                        lMaxWidth = frmMain.Width - 8
                        '//Temperature and utilization in compact mode
                        If MotherboardDevice(i).Temperature <> -1 Then
                            If bTempCelsius Then
                                sTemperature = MotherboardDevice(i).Temperature & " C"
                            Else
                                sTemperature = CelsiusToFahrenheit(MotherboardDevice(i).Temperature) & " F"
                            End If
                            ' The slot width comes from the sample text "100 C" rather than the
                            ' real reading, so the column has the same width on every row and for
                            ' either unit. For example, if "100 C" measures 34 pixels on a
                            ' 220-pixel form, the text box starts at 178.
                            lMaxWidth = lMaxWidth - TextWidth("100 C", 8)
                            ' Below the warning level the title color is used, below the critical
                            ' level the warning color, and otherwise the critical color. With
                            ' levels 60 and 80, for example, 59 is plain, 60 is warning and 80 is
                            ' critical.
                            If MotherboardDevice(i).Temperature < lTempMotherboardWarning Then
                                sTextColor = SkinValueTitleColor
                            Else
                                If MotherboardDevice(i).Temperature < lTempMotherboardCritical Then
                                    sTextColor = SkinValueWarningTextColor
                                Else
                                    sTextColor = SkinValueCriticalTextColor
                                End If
                            End If
                            DrawText(myGraphics, sTemperature, lMaxWidth, lCheckerPosition + 2, 44, , sTextColor, 8, TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter, False)
                            ' The arrow goes 12 pixels to the left of the text, followed by a
                            ' 4-pixel gap.
                            lMaxWidth = lMaxWidth - 12
                            DrawPicture(myGraphics, GetTrendPicture(MotherboardDevice(i).Temperature, LastMotherboardDevice(i).Temperature), lMaxWidth, lCheckerPosition + 3, 12, 12)
                            lMaxWidth = lMaxWidth - 4
                        Else
                            ' With no temperature, the same text width plus 16 pixels is skipped
                            ' as when one is drawn, so the usage column lines up with rows that
                            ' have a temperature.
                            lMaxWidth = lMaxWidth - TextWidth("100 C", 8)
                            lMaxWidth = lMaxWidth - 16
                        End If
                        If MotherboardDevice(i).Utilization <> -1 Then
                            ' Usage uses a slot the width of "100 %", a 12-pixel arrow, then
                            ' another 12 pixels before the name. Its colors switch at the same 65
                            ' and 85 as the full-layout bar.
                            lMaxWidth = lMaxWidth - TextWidth("100 %", 8)
                            If MotherboardDevice(i).Utilization < 65 Then
                                sTextColor = SkinValueTitleColor
                            Else
                                If MotherboardDevice(i).Utilization < 85 Then
                                    sTextColor = SkinValueWarningTextColor
                                Else
                                    sTextColor = SkinValueCriticalTextColor
                                End If
                            End If
                            DrawText(myGraphics, MotherboardDevice(i).Utilization & " %", lMaxWidth, lCheckerPosition + 2, 44, , sTextColor, 8, TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter, False)
                            lMaxWidth = lMaxWidth - 12
                            DrawPicture(myGraphics, GetTrendPicture(MotherboardDevice(i).Utilization, LastMotherboardDevice(i).Utilization), lMaxWidth, lCheckerPosition + 3, 12, 12)
                            lMaxWidth = lMaxWidth - 12
                        End If
                        DrawPicture(myGraphics, sPictureMotherboard, 8, lCheckerPosition + 4, 12, 12)
                        ' The name is drawn from x 24 and is lMaxWidth − 12 wide. Continuing the
                        ' example with "100 %" also at 34 pixels, lMaxWidth reaches 104, so the
                        ' name box spans 92 pixels and ends at 116, where the usage arrow begins.
                        DrawText(myGraphics, MotherboardDevice(i).Name, 24, lCheckerPosition + 3, lMaxWidth - 12, TextHeight(MotherboardDevice(i).Name, 8), SkinValueTitleColor, 8, TextFormatFlags.WordEllipsis, True)
                        lCheckerPosition = lCheckerPosition + 20
                    End If
                End If
            Next
        End If

        ' CPU section: the same layout as the motherboard, reading CPUDevice and LastCPUDevice and
        ' using the CPU warning and critical levels.
        If UBound(CPUDevice) > 0 Then
            For i = 1 To UBound(CPUDevice)
                If CPUDevice(i).Temperature <> -1 Or CPUDevice(i).Utilization <> -1 Then
                    If bWidgetCompact = False Then
                        DrawPicture(myGraphics, sPictureCPU, 8, lCheckerPosition + 4, 12, 12)
                        DrawText(myGraphics, CPUDevice(i).Name, 24, lCheckerPosition + 3, frmMain.Width - 28, TextHeight(CPUDevice(i).Name, 8), SkinValueTitleColor, 8, TextFormatFlags.WordEllipsis, True)
                        lCheckerPosition = lCheckerPosition + 27
                        If CPUDevice(i).Utilization <> -1 Then
                            DrawText(myGraphics, lng_Usage, 6, lCheckerPosition, , , SkinValueTitleColor)
                            DrawProgressBar(myGraphics, lStartWidth, lCheckerPosition, frmMain.Width - lStartWidth - 56, 12, CPUDevice(i).Utilization, True, 65, 85)
                            DrawPicture(myGraphics, GetTrendPicture(CPUDevice(i).Utilization, LastCPUDevice(i).Utilization), lStartWidth + frmMain.Width - lStartWidth - 50, lCheckerPosition, 12, 12)
                            DrawText(myGraphics, CPUDevice(i).Utilization & " %", lStartWidth + (frmMain.Width - lStartWidth - 42), lCheckerPosition, 44, , SkinValueTitleColor, , TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter)
                            lCheckerPosition = lCheckerPosition + 20
                        End If
                        If CPUDevice(i).Temperature <> -1 Then
                            DrawText(myGraphics, lng_Temperature, 6, lCheckerPosition, , , SkinValueTitleColor)
                            ' The cap keeps the bar within its track. The text below still shows
                            ' the uncapped value.
                            If CPUDevice(i).Temperature > 100 Then lBarTemperature = 100 Else lBarTemperature = CPUDevice(i).Temperature
                            DrawProgressBar(myGraphics, lStartWidth, lCheckerPosition, frmMain.Width - lStartWidth - 56, 12, lBarTemperature, True, lTempCPUWarning, lTempCPUCritical)
                            DrawPicture(myGraphics, GetTrendPicture(CPUDevice(i).Temperature, LastCPUDevice(i).Temperature), lStartWidth + frmMain.Width - lStartWidth - 50, lCheckerPosition, 12, 12)
                            If bTempCelsius Then
                                sTemperature = CPUDevice(i).Temperature & " C"
                            Else
                                sTemperature = CelsiusToFahrenheit(CPUDevice(i).Temperature) & " F"
                            End If
                            DrawText(myGraphics, sTemperature, lStartWidth + (frmMain.Width - lStartWidth - 42), lCheckerPosition, 44, , SkinValueTitleColor, , TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter)
                            lCheckerPosition = lCheckerPosition + 20
                        End If
                    Else
                        '//Temperature and utilization in compact mode
                        lMaxWidth = frmMain.Width - 8
                        ' Temperature slot for the compact CPU row, reserved even when there is no
                        ' reading.
                        If CPUDevice(i).Temperature <> -1 Then
                            If bTempCelsius Then
                                sTemperature = CPUDevice(i).Temperature & " C"
                            Else
                                sTemperature = CelsiusToFahrenheit(CPUDevice(i).Temperature) & " F"
                            End If
                            lMaxWidth = lMaxWidth - TextWidth("100 C", 8)
                            If CPUDevice(i).Temperature < lTempCPUWarning Then
                                sTextColor = SkinValueTitleColor
                            Else
                                If CPUDevice(i).Temperature < lTempCPUCritical Then
                                    sTextColor = SkinValueWarningTextColor
                                Else
                                    sTextColor = SkinValueCriticalTextColor
                                End If
                            End If
                            DrawText(myGraphics, sTemperature, lMaxWidth, lCheckerPosition + 2, 44, , sTextColor, 8, TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter, False)
                            lMaxWidth = lMaxWidth - 12
                            DrawPicture(myGraphics, GetTrendPicture(CPUDevice(i).Temperature, LastCPUDevice(i).Temperature), lMaxWidth, lCheckerPosition + 3, 12, 12)
                            lMaxWidth = lMaxWidth - 4
                        Else
                            lMaxWidth = lMaxWidth - TextWidth("100 C", 8)
                            lMaxWidth = lMaxWidth - 16
                        End If
                        If CPUDevice(i).Utilization <> -1 Then
                            lMaxWidth = lMaxWidth - TextWidth("100 %", 8)
                            If CPUDevice(i).Utilization < 65 Then
                                sTextColor = SkinValueTitleColor
                            Else
                                If CPUDevice(i).Utilization < 85 Then
                                    sTextColor = SkinValueWarningTextColor
                                Else
                                    sTextColor = SkinValueCriticalTextColor
                                End If
                            End If
                            DrawText(myGraphics, CPUDevice(i).Utilization & " %", lMaxWidth, lCheckerPosition + 2, 44, , sTextColor, 8, TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter, False)
                            lMaxWidth = lMaxWidth - 12
                            DrawPicture(myGraphics, GetTrendPicture(CPUDevice(i).Utilization, LastCPUDevice(i).Utilization), lMaxWidth, lCheckerPosition + 3, 12, 12)
                            lMaxWidth = lMaxWidth - 12
                        End If
                        DrawPicture(myGraphics, sPictureCPU, 8, lCheckerPosition + 4, 12, 12)
                        DrawText(myGraphics, CPUDevice(i).Name, 24, lCheckerPosition + 3, lMaxWidth - 12, TextHeight(CPUDevice(i).Name, 8), SkinValueTitleColor, 8, TextFormatFlags.WordEllipsis, True)
                        lCheckerPosition = lCheckerPosition + 20
                    End If
                End If
            Next
        End If

        ' GPU section: the same layout, reading GPUDevice and LastGPUDevice and using the GPU
        ' warning and critical levels.
        If UBound(GPUDevice) > 0 Then
            For i = 1 To UBound(GPUDevice)
                If GPUDevice(i).Temperature <> -1 Or GPUDevice(i).Utilization <> -1 Then
                    If bWidgetCompact = False Then
                        DrawPicture(myGraphics, sPictureGPU, 8, lCheckerPosition + 4, 12, 12)
                        DrawText(myGraphics, GPUDevice(i).Name, 24, lCheckerPosition + 3, frmMain.Width - 28, TextHeight(GPUDevice(i).Name, 8), SkinValueTitleColor, 8, TextFormatFlags.WordEllipsis, True)
                        lCheckerPosition = lCheckerPosition + 27
                        If GPUDevice(i).Utilization <> -1 Then
                            DrawText(myGraphics, lng_Usage, 6, lCheckerPosition, , , SkinValueTitleColor)
                            DrawProgressBar(myGraphics, lStartWidth, lCheckerPosition, frmMain.Width - lStartWidth - 56, 12, GPUDevice(i).Utilization, True, 65, 85)
                            DrawPicture(myGraphics, GetTrendPicture(GPUDevice(i).Utilization, LastGPUDevice(i).Utilization), lStartWidth + frmMain.Width - lStartWidth - 50, lCheckerPosition, 12, 12)
                            DrawText(myGraphics, GPUDevice(i).Utilization & " %", lStartWidth + (frmMain.Width - lStartWidth - 42), lCheckerPosition, 44, , SkinValueTitleColor, , TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter)
                            lCheckerPosition = lCheckerPosition + 20
                        End If
                        If GPUDevice(i).Temperature <> -1 Then
                            DrawText(myGraphics, lng_Temperature, 6, lCheckerPosition, , , SkinValueTitleColor)
                            ' The cap keeps the bar within its track. The text below still shows
                            ' the uncapped value.
                            If GPUDevice(i).Temperature > 100 Then lBarTemperature = 100 Else lBarTemperature = GPUDevice(i).Temperature
                            DrawProgressBar(myGraphics, lStartWidth, lCheckerPosition, frmMain.Width - lStartWidth - 56, 12, lBarTemperature, True, lTempGPUWarning, lTempGPUCritical)
                            DrawPicture(myGraphics, GetTrendPicture(GPUDevice(i).Temperature, LastGPUDevice(i).Temperature), lStartWidth + frmMain.Width - lStartWidth - 50, lCheckerPosition, 12, 12)
                            If bTempCelsius Then
                                sTemperature = GPUDevice(i).Temperature & " C"
                            Else
                                sTemperature = CelsiusToFahrenheit(GPUDevice(i).Temperature) & " F"
                            End If
                            DrawText(myGraphics, sTemperature, lStartWidth + (frmMain.Width - lStartWidth - 42), lCheckerPosition, 44, , SkinValueTitleColor, , TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter)
                            lCheckerPosition = lCheckerPosition + 20
                        End If
                    Else
                        '//Temperature and utilization in compact mode
                        lMaxWidth = frmMain.Width - 8
                        If GPUDevice(i).Temperature <> -1 Then
                            If bTempCelsius Then
                                sTemperature = GPUDevice(i).Temperature & " C"
                            Else
                                sTemperature = CelsiusToFahrenheit(GPUDevice(i).Temperature) & " F"
                            End If
                            lMaxWidth = lMaxWidth - TextWidth("100 C", 8)
                            If GPUDevice(i).Temperature < lTempGPUWarning Then
                                sTextColor = SkinValueTitleColor
                            Else
                                If GPUDevice(i).Temperature < lTempGPUCritical Then
                                    sTextColor = SkinValueWarningTextColor
                                Else
                                    sTextColor = SkinValueCriticalTextColor
                                End If
                            End If
                            DrawText(myGraphics, sTemperature, lMaxWidth, lCheckerPosition + 2, 44, , sTextColor, 8, TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter, False)
                            lMaxWidth = lMaxWidth - 12
                            DrawPicture(myGraphics, GetTrendPicture(GPUDevice(i).Temperature, LastGPUDevice(i).Temperature), lMaxWidth, lCheckerPosition + 3, 12, 12)
                            lMaxWidth = lMaxWidth - 4
                        Else
                            lMaxWidth = lMaxWidth - TextWidth("100 C", 8)
                            lMaxWidth = lMaxWidth - 16
                        End If
                        If GPUDevice(i).Utilization <> -1 Then
                            lMaxWidth = lMaxWidth - TextWidth("100 %", 8)
                            If GPUDevice(i).Utilization < 65 Then
                                sTextColor = SkinValueTitleColor
                            Else
                                If GPUDevice(i).Utilization < 85 Then
                                    sTextColor = SkinValueWarningTextColor
                                Else
                                    sTextColor = SkinValueCriticalTextColor
                                End If
                            End If
                            DrawText(myGraphics, GPUDevice(i).Utilization & " %", lMaxWidth, lCheckerPosition + 2, 44, , sTextColor, 8, TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter, False)
                            lMaxWidth = lMaxWidth - 12
                            DrawPicture(myGraphics, GetTrendPicture(GPUDevice(i).Utilization, LastGPUDevice(i).Utilization), lMaxWidth, lCheckerPosition + 3, 12, 12)
                            lMaxWidth = lMaxWidth - 12
                        End If
                        DrawPicture(myGraphics, sPictureGPU, 8, lCheckerPosition + 4, 12, 12)
                        DrawText(myGraphics, GPUDevice(i).Name, 24, lCheckerPosition + 3, lMaxWidth - 12, TextHeight(GPUDevice(i).Name, 8), SkinValueTitleColor, 8, TextFormatFlags.WordEllipsis, True)
                        lCheckerPosition = lCheckerPosition + 20
                    End If
                End If
            Next
        End If
        ' Disk section: the same layout, except that disk usage switches colors at 50 and 75
        ' instead of 65 and 85.
        If UBound(DiskDevice) > 0 Then
            For i = 1 To UBound(DiskDevice)
                If DiskDevice(i).Temperature <> -1 Or DiskDevice(i).Utilization <> -1 Then
                    If bWidgetCompact = False Then
                        DrawPicture(myGraphics, sPictureDisk, 8, lCheckerPosition + 4, 12, 12)
                        DrawText(myGraphics, DiskDevice(i).Name, 24, lCheckerPosition + 3, frmMain.Width - 28, TextHeight(DiskDevice(i).Name, 8), SkinValueTitleColor, 8, TextFormatFlags.WordEllipsis, True)
                        lCheckerPosition = lCheckerPosition + 27
                        If DiskDevice(i).Utilization <> -1 Then
                            DrawText(myGraphics, lng_Usage, 6, lCheckerPosition, , , SkinValueTitleColor)
                            ' With edges 50 and 75, disk usage up to 50 is green, 51 to 75 is
                            ' yellow and above 75 is red.
                            DrawProgressBar(myGraphics, lStartWidth, lCheckerPosition, frmMain.Width - lStartWidth - 56, 12, DiskDevice(i).Utilization, True, 50, 75)
                            DrawPicture(myGraphics, GetTrendPicture(DiskDevice(i).Utilization, LastDiskDevice(i).Utilization), lStartWidth + frmMain.Width - lStartWidth - 50, lCheckerPosition, 12, 12)
                            DrawText(myGraphics, DiskDevice(i).Utilization & " %", lStartWidth + (frmMain.Width - lStartWidth - 42), lCheckerPosition, 44, , SkinValueTitleColor, , TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter)
                            lCheckerPosition = lCheckerPosition + 20
                        End If
                        If DiskDevice(i).Temperature <> -1 Then
                            DrawText(myGraphics, lng_Temperature, 6, lCheckerPosition, , , SkinValueTitleColor)
                            ' The cap keeps the bar within its track. The text below still shows
                            ' the uncapped value.
                            If DiskDevice(i).Temperature > 100 Then lBarTemperature = 100 Else lBarTemperature = DiskDevice(i).Temperature
                            DrawProgressBar(myGraphics, lStartWidth, lCheckerPosition, frmMain.Width - lStartWidth - 56, 12, lBarTemperature, True, lTempDiskWarning, lTempDiskCritical)
                            DrawPicture(myGraphics, GetTrendPicture(DiskDevice(i).Temperature, LastDiskDevice(i).Temperature), lStartWidth + frmMain.Width - lStartWidth - 50, lCheckerPosition, 12, 12)
                            If bTempCelsius Then
                                sTemperature = DiskDevice(i).Temperature & " C"
                            Else
                                sTemperature = CelsiusToFahrenheit(DiskDevice(i).Temperature) & " F"
                            End If
                            DrawText(myGraphics, sTemperature, lStartWidth + (frmMain.Width - lStartWidth - 42), lCheckerPosition, 44, , SkinValueTitleColor, , TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter)
                            lCheckerPosition = lCheckerPosition + 20
                        End If
                    Else
                        '//Temperature and utilization in compact mode
                        lMaxWidth = frmMain.Width - 8
                        ' Temperature slot for the compact disk row. It uses the disk warning and
                        ' critical levels for its color.
                        If DiskDevice(i).Temperature <> -1 Then
                            If bTempCelsius Then
                                sTemperature = DiskDevice(i).Temperature & " C"
                            Else
                                sTemperature = CelsiusToFahrenheit(DiskDevice(i).Temperature) & " F"
                            End If
                            lMaxWidth = lMaxWidth - TextWidth("100 C", 8)
                            If DiskDevice(i).Temperature < lTempDiskWarning Then
                                sTextColor = SkinValueTitleColor
                            Else
                                If DiskDevice(i).Temperature < lTempDiskCritical Then
                                    sTextColor = SkinValueWarningTextColor
                                Else
                                    sTextColor = SkinValueCriticalTextColor
                                End If
                            End If
                            DrawText(myGraphics, sTemperature, lMaxWidth, lCheckerPosition + 2, 44, , sTextColor, 8, TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter, False)
                            lMaxWidth = lMaxWidth - 12
                            DrawPicture(myGraphics, GetTrendPicture(DiskDevice(i).Temperature, LastDiskDevice(i).Temperature), lMaxWidth, lCheckerPosition + 3, 12, 12)
                            lMaxWidth = lMaxWidth - 4
                        Else
                            lMaxWidth = lMaxWidth - TextWidth("100 C", 8)
                            lMaxWidth = lMaxWidth - 16
                        End If
                        If DiskDevice(i).Utilization <> -1 Then
                            lMaxWidth = lMaxWidth - TextWidth("100 %", 8)
                            ' The disk bands of the full layout's bar, 50 and 75.
                            If DiskDevice(i).Utilization < 50 Then
                                sTextColor = SkinValueTitleColor
                            Else
                                If DiskDevice(i).Utilization < 75 Then
                                    sTextColor = SkinValueWarningTextColor
                                Else
                                    sTextColor = SkinValueCriticalTextColor
                                End If
                            End If
                            DrawText(myGraphics, DiskDevice(i).Utilization & " %", lMaxWidth, lCheckerPosition + 2, 44, , sTextColor, 8, TextFormatFlags.WordEllipsis Or TextFormatFlags.HorizontalCenter, False)
                            lMaxWidth = lMaxWidth - 12
                            DrawPicture(myGraphics, GetTrendPicture(DiskDevice(i).Utilization, LastDiskDevice(i).Utilization), lMaxWidth, lCheckerPosition + 3, 12, 12)
                            lMaxWidth = lMaxWidth - 12
                        End If
                        DrawPicture(myGraphics, sPictureDisk, 8, lCheckerPosition + 4, 12, 12)
                        DrawText(myGraphics, DiskDevice(i).Name, 24, lCheckerPosition + 3, lMaxWidth - 12, TextHeight(DiskDevice(i).Name, 8), SkinValueTitleColor, 8, TextFormatFlags.WordEllipsis, True)
                        lCheckerPosition = lCheckerPosition + 20
                    End If
                End If
            Next
        End If

        ' The border is drawn last so it lies over the background and every row.
        DrawLine(myGraphics, frmMain.Width - 1, frmMain.Width - 1, 1, frmMain.Height, SkinValueBorderColorDark)
        DrawLine(myGraphics, 1, frmMain.Width, frmMain.Height - 1, frmMain.Height - 1, SkinValueBorderColorDark)
        DrawLine(myGraphics, 1, frmMain.Width, 1, 1, SkinValueBorderColorLight)
        DrawLine(myGraphics, 1, 1, 1, frmMain.Height, SkinValueBorderColorLight)

        ' Writes the elapsed milliseconds since lTime to the debug output, which appears only when
        ' debug output is being collected.
        Debug.Print("Beldadex HardMon Utility: Draw Interface: " & Environment.TickCount - lTime & " ms")

    End Sub

    ''' <summary>
    ''' Stores the system cursor handle in HandCursor so that it can be passed to SetCursor. A
    ''' failed load leaves whatever value LoadCursor returned.
    ''' </summary>
    Public Sub LoadHandCursor()
        On Error Resume Next

        HandCursor = LoadCursor(0&, IDC_HAND)

    End Sub

    ''' <summary>
    ''' iFirstValue is the current reading and iSecondValue the previous one. A missing value (-1)
    ''' on either side gives the transparent arrow.
    ''' </summary>
    Private Function GetTrendPicture(ByVal iFirstValue As Integer, ByVal iSecondValue As Integer) As Bitmap
        On Error Resume Next

        If iFirstValue = -1 Or iSecondValue = -1 Then Return sPictureArrowTransparentIcon
        ' A change must be larger than 5 in either direction to show an arrow. For example, 70
        ' against 64 shows the increase arrow, while 70 against 65 shows the transparent one,
        ' since 70 > 70 is false.
        If iFirstValue > iSecondValue + 5 Then
            Return sPictureArrowIncreaseIcon
        ElseIf iFirstValue < iSecondValue - 5 Then
            Return sPictureArrowDecreaseIcon
        Else
            Return sPictureArrowTransparentIcon
        End If

    End Function

End Module
