Namespace My

    ''' <summary>
    ''' The program's start: the default instance frmMain is the main form, so the running window is
    ''' the one that modKernel and modInterface use.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.HardwareMonitor.frmMain
        End Sub

    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.HardwareMonitor.My.MySettings
            Get
                Return Global.HardwareMonitor.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
