<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'REQUIRED BY THE WINDOWS FORM DESIGNER
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tmrCheck = New System.Windows.Forms.Timer(Me.components)
        Me.mnuWidget = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuWidgetOpenHarwareMonitor = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetHide = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuWidgetChangeSkin = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetSize = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetSizeExtended = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetSizeCompact = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetOpacity = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetOpacity10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetOpacity20 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetOpacity30 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetOpacity40 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetOpacity50 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetOpacity60 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetOpacity70 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetOpacity80 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetOpacity90 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetOpacity100 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgetSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuWidgetLockPosition = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWidgeAlwaysOnTop = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmrShowDesktop = New System.Windows.Forms.Timer(Me.components)
        Me.mnuWidget.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmrCheck
        '
        Me.tmrCheck.Interval = 1000
        '
        'mnuWidget
        '
        Me.mnuWidget.BackColor = System.Drawing.SystemColors.Control
        Me.mnuWidget.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.mnuWidget.ImageScalingSize = New System.Drawing.Size(40, 40)
        Me.mnuWidget.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuWidgetOpenHarwareMonitor, Me.mnuWidgetHide, Me.mnuWidgetSeparator1, Me.mnuWidgetChangeSkin, Me.mnuWidgetSize, Me.mnuWidgetOpacity, Me.mnuWidgetSeparator2, Me.mnuWidgetLockPosition, Me.mnuWidgeAlwaysOnTop})
        Me.mnuWidget.Name = "mnuWidget"
        Me.mnuWidget.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.mnuWidget.ShowCheckMargin = True
        Me.mnuWidget.ShowImageMargin = False
        Me.mnuWidget.ShowItemToolTips = False
        Me.mnuWidget.Size = New System.Drawing.Size(407, 351)
        '
        'mnuWidgetOpenHarwareMonitor
        '
        Me.mnuWidgetOpenHarwareMonitor.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetOpenHarwareMonitor.Name = "mnuWidgetOpenHarwareMonitor"
        Me.mnuWidgetOpenHarwareMonitor.Size = New System.Drawing.Size(406, 40)
        Me.mnuWidgetOpenHarwareMonitor.Text = "Open Hardware Monitor"
        '
        'mnuWidgetHide
        '
        Me.mnuWidgetHide.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgetHide.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.mnuWidgetHide.Name = "mnuWidgetHide"
        Me.mnuWidgetHide.Size = New System.Drawing.Size(406, 40)
        Me.mnuWidgetHide.Text = "Hide Widget"
        '
        'mnuWidgetSeparator1
        '
        Me.mnuWidgetSeparator1.Name = "mnuWidgetSeparator1"
        Me.mnuWidgetSeparator1.Size = New System.Drawing.Size(403, 6)
        '
        'mnuWidgetChangeSkin
        '
        Me.mnuWidgetChangeSkin.Name = "mnuWidgetChangeSkin"
        Me.mnuWidgetChangeSkin.Size = New System.Drawing.Size(406, 40)
        Me.mnuWidgetChangeSkin.Text = "Change Skin"
        '
        'mnuWidgetSize
        '
        Me.mnuWidgetSize.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuWidgetSizeCompact, Me.mnuWidgetSizeExtended})
        Me.mnuWidgetSize.Name = "mnuWidgetSize"
        Me.mnuWidgetSize.Size = New System.Drawing.Size(406, 40)
        Me.mnuWidgetSize.Text = "Widget Size"
        '
        'mnuWidgetSizeExtended
        '
        Me.mnuWidgetSizeExtended.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetSizeExtended.Name = "mnuWidgetSizeExtended"
        Me.mnuWidgetSizeExtended.Size = New System.Drawing.Size(326, 46)
        Me.mnuWidgetSizeExtended.Text = "Extended"
        '
        'mnuWidgetSizeCompact
        '
        Me.mnuWidgetSizeCompact.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetSizeCompact.Name = "mnuWidgetSizeCompact"
        Me.mnuWidgetSizeCompact.Size = New System.Drawing.Size(326, 46)
        Me.mnuWidgetSizeCompact.Text = "Compact"
        '
        'mnuWidgetOpacity
        '
        Me.mnuWidgetOpacity.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuWidgetOpacity10, Me.mnuWidgetOpacity20, Me.mnuWidgetOpacity30, Me.mnuWidgetOpacity40, Me.mnuWidgetOpacity50, Me.mnuWidgetOpacity60, Me.mnuWidgetOpacity70, Me.mnuWidgetOpacity80, Me.mnuWidgetOpacity90, Me.mnuWidgetOpacity100})
        Me.mnuWidgetOpacity.Name = "mnuWidgetOpacity"
        Me.mnuWidgetOpacity.Size = New System.Drawing.Size(406, 40)
        Me.mnuWidgetOpacity.Text = "mnuWidgetOpacity"
        '
        'mnuWidgetOpacity10
        '
        Me.mnuWidgetOpacity10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgetOpacity10.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetOpacity10.Name = "mnuWidgetOpacity10"
        Me.mnuWidgetOpacity10.Size = New System.Drawing.Size(204, 46)
        Me.mnuWidgetOpacity10.Text = "10%"
        '
        'mnuWidgetOpacity20
        '
        Me.mnuWidgetOpacity20.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgetOpacity20.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetOpacity20.Name = "mnuWidgetOpacity20"
        Me.mnuWidgetOpacity20.Size = New System.Drawing.Size(204, 46)
        Me.mnuWidgetOpacity20.Text = "20%"
        '
        'mnuWidgetOpacity30
        '
        Me.mnuWidgetOpacity30.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgetOpacity30.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetOpacity30.Name = "mnuWidgetOpacity30"
        Me.mnuWidgetOpacity30.Size = New System.Drawing.Size(204, 46)
        Me.mnuWidgetOpacity30.Text = "30%"
        '
        'mnuWidgetOpacity40
        '
        Me.mnuWidgetOpacity40.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgetOpacity40.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetOpacity40.Name = "mnuWidgetOpacity40"
        Me.mnuWidgetOpacity40.Size = New System.Drawing.Size(204, 46)
        Me.mnuWidgetOpacity40.Text = "40%"
        '
        'mnuWidgetOpacity50
        '
        Me.mnuWidgetOpacity50.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgetOpacity50.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetOpacity50.Name = "mnuWidgetOpacity50"
        Me.mnuWidgetOpacity50.Size = New System.Drawing.Size(204, 46)
        Me.mnuWidgetOpacity50.Text = "50%"
        '
        'mnuWidgetOpacity60
        '
        Me.mnuWidgetOpacity60.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgetOpacity60.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetOpacity60.Name = "mnuWidgetOpacity60"
        Me.mnuWidgetOpacity60.Size = New System.Drawing.Size(204, 46)
        Me.mnuWidgetOpacity60.Text = "60%"
        '
        'mnuWidgetOpacity70
        '
        Me.mnuWidgetOpacity70.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgetOpacity70.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetOpacity70.Name = "mnuWidgetOpacity70"
        Me.mnuWidgetOpacity70.Size = New System.Drawing.Size(204, 46)
        Me.mnuWidgetOpacity70.Text = "70%"
        '
        'mnuWidgetOpacity80
        '
        Me.mnuWidgetOpacity80.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgetOpacity80.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetOpacity80.Name = "mnuWidgetOpacity80"
        Me.mnuWidgetOpacity80.Size = New System.Drawing.Size(204, 46)
        Me.mnuWidgetOpacity80.Text = "80%"
        '
        'mnuWidgetOpacity90
        '
        Me.mnuWidgetOpacity90.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgetOpacity90.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetOpacity90.Name = "mnuWidgetOpacity90"
        Me.mnuWidgetOpacity90.Size = New System.Drawing.Size(204, 46)
        Me.mnuWidgetOpacity90.Text = "90%"
        '
        'mnuWidgetOpacity100
        '
        Me.mnuWidgetOpacity100.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgetOpacity100.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.mnuWidgetOpacity100.Name = "mnuWidgetOpacity100"
        Me.mnuWidgetOpacity100.Size = New System.Drawing.Size(204, 46)
        Me.mnuWidgetOpacity100.Text = "100%"
        '
        'mnuWidgetSeparator2
        '
        Me.mnuWidgetSeparator2.Name = "mnuWidgetSeparator2"
        Me.mnuWidgetSeparator2.Size = New System.Drawing.Size(403, 6)
        '
        'mnuWidgetLockPosition
        '
        Me.mnuWidgetLockPosition.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgetLockPosition.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.mnuWidgetLockPosition.Name = "mnuWidgetLockPosition"
        Me.mnuWidgetLockPosition.Size = New System.Drawing.Size(406, 40)
        Me.mnuWidgetLockPosition.Text = "Lock Position"
        '
        'mnuWidgeAlwaysOnTop
        '
        Me.mnuWidgeAlwaysOnTop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuWidgeAlwaysOnTop.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.mnuWidgeAlwaysOnTop.Name = "mnuWidgeAlwaysOnTop"
        Me.mnuWidgeAlwaysOnTop.Size = New System.Drawing.Size(406, 40)
        Me.mnuWidgeAlwaysOnTop.Text = "Always on Top"
        '
        'tmrShowDesktop
        '
        Me.tmrShowDesktop.Interval = 200
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(16.0!, 32.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(292, 205)
        Me.ControlBox = False
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.1!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Beldadex Hardware Monitor"
        Me.mnuWidget.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmrCheck As System.Windows.Forms.Timer
    Friend WithEvents mnuWidget As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuWidgetHide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuWidgetLockPosition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgeAlwaysOnTop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrShowDesktop As System.Windows.Forms.Timer
    Friend WithEvents mnuWidgetChangeSkin As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetOpacity As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetOpacity10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetOpacity20 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuWidgetOpacity30 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetOpacity40 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetOpacity50 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetOpacity60 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetOpacity70 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetOpacity80 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetOpacity90 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetOpacity100 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetSize As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetSizeExtended As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetSizeCompact As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidgetOpenHarwareMonitor As System.Windows.Forms.ToolStripMenuItem

End Class
