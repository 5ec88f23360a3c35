Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents colController As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuReloadMapping As System.Windows.Forms.MenuItem
    Friend WithEvents colPresets As System.Windows.Forms.ColumnHeader
    Friend WithEvents colContType As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuEditTrigger As System.Windows.Forms.MenuItem
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuNoController As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmMain))
        Me.LVMapping = New System.Windows.Forms.ListView
        Me.colController = New System.Windows.Forms.ColumnHeader
        Me.colPresets = New System.Windows.Forms.ColumnHeader
        Me.colContType = New System.Windows.Forms.ColumnHeader
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.mnuEdit = New System.Windows.Forms.MenuItem
        Me.mnuDelete = New System.Windows.Forms.MenuItem
        Me.mnuRecall = New System.Windows.Forms.MenuItem
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuNewMapping = New System.Windows.Forms.MenuItem
        Me.mnuLoadMapping = New System.Windows.Forms.MenuItem
        Me.mnuSaveMapping = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuTrigger = New System.Windows.Forms.MenuItem
        Me.mnuMapping = New System.Windows.Forms.MenuItem
        Me.mnuEditTrigger = New System.Windows.Forms.MenuItem
        Me.mnuDeleteTrigger = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuMidiOptions = New System.Windows.Forms.MenuItem
        Me.mnuNoController = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuStayTop = New System.Windows.Forms.MenuItem
        Me.mnuReloadMapping = New System.Windows.Forms.MenuItem
        Me.mnuHideTray2 = New System.Windows.Forms.MenuItem
        Me.mnuShowPreset = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel3 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel4 = New System.Windows.Forms.StatusBarPanel
        Me.ControllerLight = New System.Windows.Forms.PictureBox
        Me.GPInLight = New System.Windows.Forms.PictureBox
        Me.LightTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TrayMenu = New System.Windows.Forms.ContextMenu
        Me.mnuShow = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuHideInTray = New System.Windows.Forms.MenuItem
        Me.mnuShowPreset2 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuTrayExit = New System.Windows.Forms.MenuItem
        Me.GuitarPortIn = New Multimedia.Midi.InputDevice(Me.components)
        Me.ControllerIn = New Multimedia.Midi.InputDevice(Me.components)
        Me.GuitarPortOut = New Multimedia.Midi.OutputDevice(Me.components)
        Me.TrayIcon = New Windows.FormsEx.NotifyIcon(Me.components)
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.StatusBarPanel3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LVMapping
        '
        Me.LVMapping.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LVMapping.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colController, Me.colPresets, Me.colContType})
        Me.LVMapping.ContextMenu = Me.ContextMenu1
        Me.LVMapping.FullRowSelect = True
        Me.LVMapping.Location = New System.Drawing.Point(7, 8)
        Me.LVMapping.MultiSelect = False
        Me.LVMapping.Name = "LVMapping"
        Me.LVMapping.Size = New System.Drawing.Size(394, 275)
        Me.LVMapping.TabIndex = 6
        Me.LVMapping.View = System.Windows.Forms.View.Details
        '
        'colController
        '
        Me.colController.Text = "Trigger"
        Me.colController.Width = 120
        '
        'colPresets
        '
        Me.colPresets.Text = "Preset Name"
        Me.colPresets.Width = 150
        '
        'colContType
        '
        Me.colContType.Text = "Type"
        Me.colContType.Width = 80
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEdit, Me.mnuDelete, Me.mnuRecall})
        '
        'mnuEdit
        '
        Me.mnuEdit.DefaultItem = True
        Me.mnuEdit.Index = 0
        Me.mnuEdit.Text = "Edit Trigger"
        '
        'mnuDelete
        '
        Me.mnuDelete.Index = 1
        Me.mnuDelete.Text = "Delete Trigger"
        '
        'mnuRecall
        '
        Me.mnuRecall.Index = 2
        Me.mnuRecall.Text = "Recall Preset"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuTrigger, Me.MenuItem1, Me.MenuItem2})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNewMapping, Me.mnuLoadMapping, Me.mnuSaveMapping, Me.MenuItem6, Me.mnuExit})
        Me.mnuFile.Text = "&File"
        '
        'mnuNewMapping
        '
        Me.mnuNewMapping.Index = 0
        Me.mnuNewMapping.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.mnuNewMapping.Text = "New Mapping"
        '
        'mnuLoadMapping
        '
        Me.mnuLoadMapping.Index = 1
        Me.mnuLoadMapping.Shortcut = System.Windows.Forms.Shortcut.CtrlL
        Me.mnuLoadMapping.Text = "Load Mapping..."
        '
        'mnuSaveMapping
        '
        Me.mnuSaveMapping.Enabled = False
        Me.mnuSaveMapping.Index = 2
        Me.mnuSaveMapping.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.mnuSaveMapping.Text = "Save Mapping..."
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 3
        Me.MenuItem6.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 4
        Me.mnuExit.Text = "Exit"
        '
        'mnuTrigger
        '
        Me.mnuTrigger.Index = 1
        Me.mnuTrigger.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMapping, Me.mnuEditTrigger, Me.mnuDeleteTrigger})
        Me.mnuTrigger.Text = "&Trigger"
        '
        'mnuMapping
        '
        Me.mnuMapping.Index = 0
        Me.mnuMapping.Shortcut = System.Windows.Forms.Shortcut.CtrlM
        Me.mnuMapping.Text = "Map New Trigger"
        '
        'mnuEditTrigger
        '
        Me.mnuEditTrigger.Index = 1
        Me.mnuEditTrigger.Text = "Edit Selected Trigger"
        '
        'mnuDeleteTrigger
        '
        Me.mnuDeleteTrigger.Index = 2
        Me.mnuDeleteTrigger.Text = "Delete Selected Trigger"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 2
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMidiOptions, Me.MenuItem4, Me.mnuStayTop, Me.mnuReloadMapping, Me.mnuHideTray2, Me.mnuShowPreset})
        Me.MenuItem1.Text = "&Options"
        '
        'mnuMidiOptions
        '
        Me.mnuMidiOptions.Index = 0
        Me.mnuMidiOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNoController})
        Me.mnuMidiOptions.Text = "MIDI Controller Devices"
        '
        'mnuNoController
        '
        Me.mnuNoController.Checked = True
        Me.mnuNoController.Index = 0
        Me.mnuNoController.Text = "None"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.Text = "-"
        '
        'mnuStayTop
        '
        Me.mnuStayTop.Index = 2
        Me.mnuStayTop.Text = "Stay On Top"
        '
        'mnuReloadMapping
        '
        Me.mnuReloadMapping.Index = 3
        Me.mnuReloadMapping.Text = "Reload Last Mapping On Startup"
        '
        'mnuHideTray2
        '
        Me.mnuHideTray2.Index = 4
        Me.mnuHideTray2.Text = "Hide In System Tray"
        '
        'mnuShowPreset
        '
        Me.mnuShowPreset.Index = 5
        Me.mnuShowPreset.Text = "Show Preset Change When In Tray"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 3
        Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAbout})
        Me.MenuItem2.Text = "&Help"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 0
        Me.mnuAbout.Text = "About"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = "xml"
        Me.OpenFileDialog1.Filter = "XML File (*.xml)|*.xml"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "xml"
        Me.SaveFileDialog1.Filter = "XML File (*.xml)|*.xml"
        Me.SaveFileDialog1.Title = "Save Trigger Mapping file..."
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 288)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel3, Me.StatusBarPanel1, Me.StatusBarPanel4})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(410, 22)
        Me.StatusBar1.TabIndex = 7
        Me.StatusBar1.Text = "StatusBar1"
        '
        'StatusBarPanel3
        '
        Me.StatusBarPanel3.Text = "MIDI Controller:"
        Me.StatusBarPanel3.Width = 95
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.Text = "GuitarPort In:"
        Me.StatusBarPanel1.Width = 95
        '
        'StatusBarPanel4
        '
        Me.StatusBarPanel4.Width = 2000
        '
        'ControllerLight
        '
        Me.ControllerLight.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ControllerLight.Image = CType(resources.GetObject("ControllerLight.Image"), System.Drawing.Image)
        Me.ControllerLight.Location = New System.Drawing.Point(76, 293)
        Me.ControllerLight.Name = "ControllerLight"
        Me.ControllerLight.Size = New System.Drawing.Size(16, 16)
        Me.ControllerLight.TabIndex = 8
        Me.ControllerLight.TabStop = False
        '
        'GPInLight
        '
        Me.GPInLight.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GPInLight.Image = CType(resources.GetObject("GPInLight.Image"), System.Drawing.Image)
        Me.GPInLight.Location = New System.Drawing.Point(170, 293)
        Me.GPInLight.Name = "GPInLight"
        Me.GPInLight.Size = New System.Drawing.Size(16, 16)
        Me.GPInLight.TabIndex = 9
        Me.GPInLight.TabStop = False
        '
        'LightTimer
        '
        Me.LightTimer.Enabled = True
        Me.LightTimer.Interval = 2000
        '
        'TrayMenu
        '
        Me.TrayMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuShow, Me.MenuItem5, Me.mnuHideInTray, Me.mnuShowPreset2, Me.MenuItem3, Me.mnuTrayExit})
        '
        'mnuShow
        '
        Me.mnuShow.DefaultItem = True
        Me.mnuShow.Index = 0
        Me.mnuShow.Text = "Show"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 1
        Me.MenuItem5.Text = "-"
        '
        'mnuHideInTray
        '
        Me.mnuHideInTray.Index = 2
        Me.mnuHideInTray.Text = "Hide in System Tray"
        '
        'mnuShowPreset2
        '
        Me.mnuShowPreset2.Index = 3
        Me.mnuShowPreset2.Text = "Show Preset Change When In Tray"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 4
        Me.MenuItem3.Text = "-"
        '
        'mnuTrayExit
        '
        Me.mnuTrayExit.Index = 5
        Me.mnuTrayExit.Text = "Exit"
        '
        'GuitarPortOut
        '
        Me.GuitarPortOut.RunningStatusEnabled = True
        '
        'TrayIcon
        '
        Me.TrayIcon.ContextMenu = Me.TrayMenu
        Me.TrayIcon.Icon = CType(resources.GetObject("TrayIcon.Icon"), System.Drawing.Icon)
        Me.TrayIcon.Text = ""
        '
        'ImageList
        '
        Me.ImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'FrmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(410, 310)
        Me.Controls.Add(Me.GPInLight)
        Me.Controls.Add(Me.ControllerLight)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.LVMapping)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.StatusBarPanel3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LVMapping As System.Windows.Forms.ListView
    Friend WithEvents mnuLoadMapping As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteTrigger As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents LightTimer As System.Windows.Forms.Timer
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaveMapping As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMapping As System.Windows.Forms.MenuItem
    Friend WithEvents GPInLight As System.Windows.Forms.PictureBox
    Friend WithEvents ControllerLight As System.Windows.Forms.PictureBox
    Friend WithEvents TrayMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuShowPreset2 As System.Windows.Forms.MenuItem
    Friend WithEvents StatusBarPanel4 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents mnuShowPreset As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTrigger As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHideTray2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMidiOptions As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents TrayIcon As Windows.FormsEx.NotifyIcon
    Friend WithEvents GuitarPortOut As Multimedia.Midi.OutputDevice
    Friend WithEvents ControllerIn As Multimedia.Midi.InputDevice
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GuitarPortIn As Multimedia.Midi.InputDevice
    Friend WithEvents mnuStayTop As System.Windows.Forms.MenuItem
    Friend WithEvents mnuShow As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTrayExit As System.Windows.Forms.MenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRecall As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents mnuHideInTray As System.Windows.Forms.MenuItem
    Friend WithEvents StatusBarPanel3 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents mnuNewMapping As System.Windows.Forms.MenuItem

End Class
