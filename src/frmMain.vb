' Runs a window, which can hide in the tray, that listens to a MIDI controller port and to
' keyboard presses. It looks each event up in a mapping table and sends the mapped
' system-exclusive preset to a MIDI output device found by a fixed name, while also recording the
' presets that device reports on its own MIDI input. Load reads Settings.ini, locates the ports
' through InitializeMidiConfig, opens them and can reload the last mapping file, and Closing
' either hides to the tray or saves settings through SaveConfig. LVMapping holds the mapping, and
' each row's fifth column stores an index into SysexList so presets can be sent without reparsing.
' A named mutex from CreerMutex limits the program to one instance, and a custom window message
' makes the running instance show itself.
Imports MattGriffith.Interop
Imports Multimedia.Midi
Imports System.IO
Partial Public Class FrmMain

    ''' <summary>
    ''' All runtime setup happens in FrmMain_Load; the constructor only builds the designer
    ''' controls.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ' variable used to keep track of the mutex name 
    'across form activations and app termination 
    Private instanceUniqueMutex As System.Threading.Mutex
    ''' <summary>
    ''' ANSI window lookup; CreerMutex passes Nothing for the class name so only the window caption
    ''' is matched.
    ''' </summary>
    Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    ''' <summary>
    ''' Delivers the activation message to the window FindWindow returned; handles and parameters
    ''' are declared as 32-bit integers here.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SendMessage")> _
    Private Shared Function SendMessage(ByVal hWnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function
    ''' <summary>
    ''' Base of the application-defined message range, so WM_CUSTOM_ACTIVATE is &amp;H400 + 800 =
    ''' 1824, the value WndProc checks for.
    ''' </summary>
    Const WM_USER As Integer = &H400
    ' custom Windows message for activating 
    'an already running instance 
    Const WM_CUSTOM_ACTIVATE As Integer = WM_USER + 800

    ''' <summary>
    ''' InitializeMidiConfig resets these device indexes to -1, and -1 remaining for either port
    ''' makes startup stop.
    ''' </summary>
    Public GuitarPortInIndex As Integer = 0
    Public GuitarPortOutIndex As Integer = 0
    ''' <summary>
    ''' -1 means no controller; Load and mnuControllerList_Click open ControllerIn only when it is 0
    ''' or more.
    ''' </summary>
    Public ControllerInIndex As Integer = 0
    ''' <summary>
    ''' Persisted as MIDIControllerID; InitializeMidiConfig compares each input device name with it
    ''' to choose the controller at startup.
    ''' </summary>
    Public ControllerInName As String = "None"
    ''' <summary>
    ''' One status form is reused for both lights; its Text records which port it currently shows.
    ''' </summary>
    Private StatusForm As New FrmStatus
    Private CaptureForm As FrmCapture
    ''' <summary>
    ''' Path of the mapping file last loaded or saved; written to Settings.ini and reloaded at
    ''' startup when mnuReloadMapping is checked.
    ''' </summary>
    Private LastMapFile As String
    ''' <summary>
    ''' Hex sysex string read from the LastPreset key and sent to the output once it opens.
    ''' </summary>
    Private LastPreset As String
    Private LastGPInMessage As String
    Private LastContInMessage As String
    ''' <summary>
    ''' Converted sysex messages, addressed by the number each LVMapping row keeps as text in its
    ''' fifth column.
    ''' </summary>
    Private SysexList As New ArrayList
    ''' <summary>
    ''' Hex string of the latest preset, either loaded at startup or reported by the device input;
    ''' SaveConfig writes it back as LastPreset.
    ''' </summary>
    Public CurrentSysexString As String
    Public CurrentTitle As String
    ''' <summary>
    ''' Message counts shown in the status form, one per input port.
    ''' </summary>
    Private NbGPInMessages As Long
    Private NbContInMessages As Long
    Private DebugMode As Boolean = False
    Private Debug As Log
    ''' <summary>
    ''' True when any trigger starts with MIDI C; only then are controller changes looked up,
    ''' otherwise they are forwarded unchanged.
    ''' </summary>
    Private SupportControllerCommand As Boolean
    Private IniFile As IniFile
    ''' <summary>
    ''' Lets FrmMain_Activated send the form to the tray only on its first activation.
    ''' </summary>
    Private JustStarted As Boolean = True
    ''' <summary>
    ''' Set only when Settings.ini has no CloseToTray key, so the explanation balloon appears once,
    ''' on the first hide.
    ''' </summary>
    Private ShowBallon As Boolean = False
    ''' <summary>
    ''' Tracks the hide-to-tray choice; cleared whenever the window is restored from the tray.
    ''' </summary>
    Private Minimize As Boolean = True
    ''' <summary>
    ''' Set by the exit menus and by a second instance so FrmMain_Closing really closes instead of
    ''' hiding to the tray.
    ''' </summary>
    Private CloseForced As Boolean = False
    ''' <summary>
    ''' False when another instance already owns the mutex; Load then skips all setup and Activated
    ''' closes the form.
    ''' </summary>
    Private CanRun As Boolean = True

    ''' <summary>
    ''' Order matters here: the capture form and IniFile must exist before settings are read,
    ''' InitializeMidiConfig must set the device indexes before any port opens, and the controller
    ''' must be open before ControllerType is applied.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Utilities.APP_NAME_VERSION
        CanRun = CreerMutex()
        If CanRun Then
            AddHandler ControllerIn.ChannelMessageReceived, AddressOf ControllerIn_ChannelMessageReceived
            AddHandler GuitarPortIn.ChannelMessageReceived, AddressOf GuitarPortIn_ChannelMessageReceived
            AddHandler GuitarPortIn.SysExReceived, AddressOf GuitarPortIn_SysExReceived
            ' InitializeMidiConfig unchecks this item when it finds the saved controller, so it
            ' must be assigned first.
            CurrentCheckedControllerItem = mnuNoController
            LVMapping.ListViewItemSorter = LVMappingCompare

            CaptureForm = New FrmCapture
            CaptureForm.MainForm = Me

            LastGPInMessage = "n/a"
            LastContInMessage = "n/a"

            TrayIcon.Text = Utilities.APP_NAME
            Me.IniFile = New IniFile(Application.StartupPath & "\Settings.ini", True)
            OpenFileDialog1.InitialDirectory = Application.StartupPath
            SaveFileDialog1.InitialDirectory = Application.StartupPath

            ' Adds the Config section that every key below is read from and SaveConfig writes to.
            Me.IniFile.AddSection("Config", False)
            Dim AKey As Key = IniFile.GetKey("MIDIControllerID", "Config")
            If Not AKey Is Nothing Then
                ControllerInName = AKey.Value
            End If
            AKey = IniFile.GetKey("LastMapFile", "Config")
            If Not AKey Is Nothing Then
                LastMapFile = AKey.Value
            End If
            ' A missing or unparsable value defaults to reloading the last mapping; CBool accepts
            ' the True and False strings SaveConfig writes.
            AKey = IniFile.GetKey("ReloadLastMapping", "Config")
            If Not AKey Is Nothing Then
                Try
                    mnuReloadMapping.Checked = CBool(AKey.Value)
                Catch ex As Exception
                    mnuReloadMapping.Checked = True
                End Try
            Else
                mnuReloadMapping.Checked = True
            End If
            AKey = IniFile.GetKey("LastPreset", "Config")
            If Not AKey Is Nothing Then
                LastPreset = AKey.Value
            Else
                LastPreset = ""
            End If
            ' A missing key means no choice was ever saved, so the window starts visible and the
            ' first hide shows the tray balloon; an unparsable value turns hiding off.
            AKey = IniFile.GetKey("CloseToTray", "Config")
            If Not AKey Is Nothing Then
                Try
                    Minimize = CBool(AKey.Value)
                Catch ex As Exception
                    Minimize = False
                End Try
                mnuHideInTray.Checked = Minimize
                mnuHideTray2.Checked = Minimize
            Else
                ShowBallon = True
                Minimize = False
            End If
            AKey = IniFile.GetKey("ShowPresetInTray", "Config")
            If Not AKey Is Nothing Then
                Try
                    mnuShowPreset.Checked = CBool(AKey.Value)
                    mnuShowPreset2.Checked = mnuShowPreset.Checked
                Catch ex As Exception

                End Try
            End If
            AKey = IniFile.GetKey("WindowSize", "Config")
            If Not AKey Is Nothing Then
                Try
                    ' Stored as width;height, so 800;600 sets Width 800 then Height 600; a value
                    ' with no semicolon sets the width, then Results(1) throws and the height is
                    ' left as designed.
                    Dim Results() As String = AKey.Value.Split(";")
                    If IsNumeric(Results(0)) Then
                        Me.Width = CInt(Results(0))
                    End If
                    If IsNumeric(Results(1)) Then
                        Me.Height = CInt(Results(1))
                    End If
                Catch ex As Exception

                End Try
            End If
            Dim ALoc As Point
            AKey = IniFile.GetKey("WindowLocation", "Config")
            If Not AKey Is Nothing Then
                Try
                    ' Stored as x;y; the location is applied only when both parts are numeric.
                    Dim Results() As String = AKey.Value.Split(";")
                    If IsNumeric(Results(0)) Then
                        ALoc.X = CInt(Results(0))
                        If IsNumeric(Results(1)) Then
                            ALoc.Y = CInt(Results(1))
                            ' Manual keeps the designer's CenterScreen from moving the form after Load.
                            Me.StartPosition = FormStartPosition.Manual
                            Me.Location = ALoc
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
            AKey = IniFile.GetKey("StayOnTop", "Config")
            If Not AKey Is Nothing Then
                Try
                    mnuStayTop.Checked = CBool(AKey.Value)
                    ' When the form starts in the tray TopMost stays off; ShowMainForm applies the
                    ' saved choice on restore.
                    If Not Minimize Then
                        TopMost = mnuStayTop.Checked
                        CaptureForm.TopMost = mnuStayTop.Checked
                    End If
                Catch ex As Exception

                End Try
            End If
            mnuHideInTray.Checked = Minimize
            mnuHideTray2.Checked = Minimize
            ' Any parsable Debug value creates the log, even False; DebugMode alone keeps the
            ' value itself.
            AKey = IniFile.GetKey("Debug", "Config")
            If Not AKey Is Nothing Then
                Try
                    DebugMode = CBool(AKey.Value)
                    Debug = New Log(Application.StartupPath & "\Debug.txt")
                Catch ex As Exception

                End Try
            End If

            ' Stops the message loop when either device port is missing; InitializeMidiConfig has
            ' already told the user.
            If InitializeMidiConfig() = False Then
                Application.ExitThread()
                Exit Sub
            End If

            ' Failing to open the device input is reported but does not stop startup.
            Try
                GuitarPortIn.Open(GuitarPortInIndex)
                GuitarPortIn.Start()
                ' Images(1) marks an open port, Images(0) a closed one, and Images(2) a message
                ' being handled.
                GPInLight.Image = ImageList.Images(1)
            Catch ex As Exception
                MessageBox.Show(ex.Message, Me.Text)
            End Try
            ' The saved preset is sent right after the output opens so the device starts on it; a
            ' failed conversion or send is ignored.
            Try
                GuitarPortOut.Open(GuitarPortOutIndex)
                If Not LastPreset Is Nothing Then
                    Try
                        Dim LPEx As SysExMessage
                        ' Cleared before the conversion, which receives it as its second argument;
                        ' whatever it holds afterwards labels the capture button and status bar.
                        CurrentTitle = ""

                        If LastPreset <> "" Then
                            LPEx = Utilities.StringToSysex(LastPreset, CurrentTitle)
                            CurrentSysexString = LastPreset
                            CaptureForm.btnGuitarPortCapture.Text = CurrentTitle
                            StatusBar1.Panels(2).Text = "Default Preset: " & CurrentTitle
                            GuitarPortOut.Send(LPEx)
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, Me.Text)
            End Try

            ' If opening fails the controller reverts to None, so SaveConfig stores None and the
            ' next start does not retry that port.
            If ControllerInIndex > -1 Then
                Try
                    ControllerIn.Open(ControllerInIndex)
                    ControllerIn.Start()
                    ControllerLight.Image = ImageList.Images(1)
                    CaptureForm.rbMidiControlled.Enabled = True
                Catch ex As Exception
                    MessageBox.Show("Error while trying to open " & ControllerInName & " MIDI IN port." & vbCrLf _
                    & "Make sure it is not selected in your GuitarPort " & _
                    "software MIDI settings (Edit...Preferences...MIDI tab).", Me.Text, MessageBoxButtons.OK, _
                    MessageBoxIcon.Error)
                    ControllerInName = "None"
                    ControllerInIndex = -1
                    CaptureForm.rbMidiControlled.Enabled = False
                End Try
            End If
            ' 0 selects MIDI triggers and 1 keyboard triggers; without an open controller,
            ' keyboard is chosen whatever was stored.
            AKey = IniFile.GetKey("ControllerType", "Config")
            If Not AKey Is Nothing Then
                If ControllerIn.IsOpen Then
                    Select Case AKey.Value
                        Case "0"
                            CaptureForm.rbMidiControlled.Checked = True
                        Case "1"
                            CaptureForm.rbKeyboardControlled.Checked = True
                    End Select
                Else
                    CaptureForm.rbKeyboardControlled.Checked = True

                End If
            End If

            ' Hooked only after the ports are set up, because key presses send presets through
            ' GuitarPortOut; SaveConfig removes the hook.
            KeyboardHook.HookKeyboard()
            ' And evaluates both sides; if the saved file no longer exists LoadMapping returns
            ' False and the list stays empty.
            If (Not LastMapFile Is Nothing) And mnuReloadMapping.Checked Then
                LoadMapping(LastMapFile)
            End If
        End If
    End Sub

    ''' <summary>
    ''' In a second instance the form hides and closes with CloseForced set, which reaches
    ''' SaveConfig, a no-op when CanRun is False. In the first instance a tray start closes once,
    ''' and FrmMain_Closing turns that close into a hide.
    ''' </summary>
    Private Sub FrmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If Not CanRun Then
            Me.Hide()
            CloseForced = True
            Me.Close()
        Else
            If Minimize And JustStarted And mnuHideInTray.Checked Then
                JustStarted = False
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' With hide-to-tray on, any close not forced by an exit menu is cancelled and becomes a hide.
    ''' Otherwise an enabled Save menu means unsaved mapping changes; a cancelled save dialog or a
    ''' Cancel answer keeps the form open, and settings are saved only when the close goes ahead.
    ''' </summary>
    Private Sub FrmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If (mnuHideInTray.Checked) And Not CloseForced Then
            ' TopMost is dropped while hidden; ShowMainForm or WndProc restores it from
            ' mnuStayTop.
            TopMost = False
            TrayIcon.MinimizeToTray(Me.Handle)
            TrayIcon.Visible = True
            If ShowBallon Then
                ShowBallon = False
                TrayIcon.ShowBalloon(BalloonIconStyle.Info, _
                "GuitarPort Remote is running in the System Tray." & vbCrLf & _
                "To disable this feature, click on Hide To Tray to uncheck it.", Me.Text)
            End If
            e.Cancel = True
        Else
            If mnuSaveMapping.Enabled Then
                Dim Result As DialogResult = MessageBox.Show("Changes have been made to your Mapping.  Do you want to save your Mapping file?", Me.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                Select Case Result
                    Case System.Windows.Forms.DialogResult.Yes
                        If SaveMapping() Then
                            SaveConfig()
                        Else
                            e.Cancel = True
                        End If
                    Case System.Windows.Forms.DialogResult.No
                        SaveConfig()
                    Case System.Windows.Forms.DialogResult.Cancel
                        e.Cancel = True
                End Select
            Else
                SaveConfig()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does nothing in a second instance, so that instance never writes Settings.ini. Booleans are
    ''' written as True or False through ToString, the form Load reads back with CBool. It also
    ''' closes the output and removes the keyboard hook, so it belongs only on a real close.
    ''' </summary>
    Private Sub SaveConfig()
        If CanRun Then
            Me.IniFile.SetKey("MIDIControllerID", "Config", ControllerInName)
            Me.IniFile.SetKey("LastMapFile", "Config", LastMapFile)
            Me.IniFile.SetKey("ReloadLastMapping", "Config", mnuReloadMapping.Checked.ToString)
            Me.IniFile.SetKey("LastPreset", "Config", CurrentSysexString)
            Me.IniFile.SetKey("CloseToTray", "Config", mnuHideInTray.Checked.ToString)
            Me.IniFile.SetKey("ShowPresetInTray", "Config", mnuShowPreset.Checked.ToString)
            Me.IniFile.SetKey("StayOnTop", "Config", mnuStayTop.Checked.ToString)
            ' Same width;height and x;y formats that Load parses.
            Me.IniFile.SetKey("WindowSize", "Config", Me.Width.ToString & ";" & Me.Height.ToString)
            Me.IniFile.SetKey("WindowLocation", "Config", Me.Location.X.ToString & ";" & Me.Location.Y.ToString)

            Me.IniFile.Save(Application.StartupPath & "\Settings.ini")
            If GuitarPortOut.IsOpen Then
                GuitarPortOut.Close()
            End If
            KeyboardHook.UnhookKeyboard()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when this call created the named mutex, because the constructor's third
    ''' argument writes straight into the function's return value. The field keeps the mutex
    ''' referenced for the form's lifetime.
    ''' </summary>
    Private Function CreerMutex() As Boolean
        Const MUTEX_NAME As String = "GPRemote"
        Dim RunningInstanceHandle As Integer
        Dim CurrentTitle As Object

        ' assume mutex could not be created 
        CreerMutex = False

        ' attempt to create the mutex 
        instanceUniqueMutex = New System.Threading.Mutex(True, MUTEX_NAME, CreerMutex)

        Try
            If Not CreerMutex Then

                ' if the mutex could not be created because the mutex already exists, 
                ' most likely we're running under Terminal Services 
                ' send the already running instance a message to tell it to activate the main form 
                ' don't activate this instance 
                CurrentTitle = Me.Text
                ' The own title is blanked first so FindWindow returns the other instance's window
                ' with that caption instead of this one, then restored.
                Me.Text = ""
                RunningInstanceHandle = FindWindow(Nothing, CurrentTitle)
                Me.Text = CurrentTitle
                ' The running instance's WndProc restores or activates its window when this
                ' message arrives.
                SendMessage(RunningInstanceHandle, WM_CUSTOM_ACTIVATE, 0, 0)
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Handles the request sent by a starting second instance: a window hidden in the tray is
    ''' restored as ShowMainForm does, otherwise it is un-minimized and brought forward. Every
    ''' message still goes on to the base handler.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_CUSTOM_ACTIVATE Then
            If TrayIcon.Visible Then
                TrayIcon.Visible = False
                Minimize = False
                TrayIcon.RestoreFromTray(Me.Handle)
                TopMost = mnuStayTop.Checked
            Else
                Me.WindowState = FormWindowState.Normal
                Me.Activate()

            End If
        End If
        MyBase.WndProc(m)
    End Sub


    Friend WithEvents KeyboardHook As New KeyboardHook
    Private MidiInDevices As New ArrayList
    ''' <summary>
    ''' Lists MIDI inputs, records the indexes of the fixed-name device's input and output and of
    ''' the saved controller, and adds every other input to the controller menu. Returns False after
    ''' warning the user when the device input or output is missing. When a name appears more than
    ''' once, the last match wins.
    ''' </summary>
    Private Function InitializeMidiConfig() As Boolean
        Dim i As Integer
        Dim Caps As MidiInCaps
        Dim CapsOut As MidiOutCaps

        ControllerInIndex = -1
        GuitarPortInIndex = -1
        ' None sits at position 0, so each device is one place after its device index;
        ' mnuControllerList_Click subtracts 1 to undo this.
        MidiInDevices.Add("None")
        For i = 0 To Multimedia.Midi.InputDevice.DeviceCount - 1
            Dim DeviceName As String = ""
            Caps = InputDevice.GetCapabilities(i)
            ' The capabilities name is a zero-terminated byte array; bytes before the first 0
            ' become the name, one character each.
            For Each b As Byte In Caps.name
                If b = 0 Then Exit For
                DeviceName &= Chr(b)
            Next
            Dim NewItem As New MenuItem
            If DeviceName = "GuitarPort" Then
                GuitarPortInIndex = i
                ' The device's own input gets no menu item, so it cannot be chosen as the
                ' controller.
                NewItem = Nothing
            ElseIf DeviceName = ControllerInName Then
                ControllerInIndex = i
                ' Moves the check mark from the None item set in Load to the saved controller's
                ' item.
                CurrentCheckedControllerItem.Checked = False
                CurrentCheckedControllerItem = NewItem
                CurrentCheckedControllerItem.Checked = True
            End If
            If Not NewItem Is Nothing Then
                NewItem.Text = DeviceName
                AddHandler NewItem.Click, AddressOf mnuControllerList_Click
                mnuMidiOptions.MenuItems.Add(NewItem)
            End If
            MidiInDevices.Add(DeviceName)
        Next
        If GuitarPortInIndex = -1 Then
            MessageBox.Show("No GuitarPort MIDI In found...please make sure your GuitarPort is plugged." & vbCrLf & _
            "This application will exit.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Else
            GuitarPortOutIndex = -1
            For i = 0 To Multimedia.Midi.OutputDevice.DeviceCount - 1
                CapsOut = OutputDevice.GetCapabilities(i)
                Dim DeviceName As String = ""
                For Each b As Byte In CapsOut.name
                    If b = 0 Then Exit For
                    DeviceName &= Chr(b)
                Next

                If DeviceName = "GuitarPort" Then
                    GuitarPortOutIndex = i
                End If
            Next
            If GuitarPortOutIndex = -1 Then
                MessageBox.Show("No GuitarPort MIDI Out found...please make sure your GuitarPort is plugged." & vbCrLf & _
                "This application will exit.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            ' MIDI triggers are disabled in the capture form when the saved controller is absent.
            If ControllerInIndex = -1 Then
                CaptureForm.rbMidiControlled.Enabled = False
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Comparer that LVMapping.Sort uses after a mapping loads.
    ''' </summary>
    Private LVMappingCompare As New LVMappingComparer
    ''' <summary>
    ''' The controller menu item showing the check mark; each selection moves the mark to the
    ''' clicked item.
    ''' </summary>
    Private CurrentCheckedControllerItem As MenuItem
    ''' <summary>
    ''' Shared by the None item and every device item added in InitializeMidiConfig; the sender's
    ''' text names the device. With MidiInDevices None, A, B, clicking B gives IndexOf 2 and index
    ''' 1. Text not in the list gives -2, which like -1 closes any open controller, and duplicate
    ''' names resolve to the first entry.
    ''' </summary>
    Private Sub mnuControllerList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNoController.Click
        If (sender.Text = "GuitarPort") Then
            MessageBox.Show("GuitarPort MIDI In is already used to receive feedback from the GuitarPort software." & vbCrLf & _
            "Select a hardware MIDI Port (like MPU-401) to use a controller or a Virtual MIDI Port to use a Sequencer.", Me.Text)
            Exit Sub
        End If
        ControllerInIndex = MidiInDevices.IndexOf(sender.Text) - 1 'Because the entry "None" is in first position in the list
        CurrentCheckedControllerItem.Checked = False
        CurrentCheckedControllerItem = sender
        CurrentCheckedControllerItem.Checked = True
        ControllerInName = CurrentCheckedControllerItem.Text
        If ControllerInIndex > -1 Then
            CaptureForm.rbMidiControlled.Enabled = True

            Try
                ControllerIn.Open(ControllerInIndex)
                ControllerIn.Start()
                ControllerLight.Image = ImageList.Images(1)
                CaptureForm.rbMidiControlled.Enabled = True
            Catch ex As Exception
                MessageBox.Show("Error while trying to open " & ControllerInName & " MIDI IN port." & vbCrLf _
                & "Make sure it is not selected in your GuitarPort " & _
                "software MIDI settings (Edit...Preferences...MIDI tab).", Me.Text, MessageBoxButtons.OK, _
                MessageBoxIcon.Error)
                ControllerInName = "None"
                ControllerInIndex = -1
                CaptureForm.rbMidiControlled.Enabled = False
                ' Stops and closes whatever port is still open so the light shows the closed
                ' state.
                If ControllerIn.IsOpen Then
                    ControllerIn.Stop()
                    ControllerIn.Close()
                    ControllerLight.Image = ImageList.Images(0)
                End If
            End Try
        Else
            If ControllerIn.IsOpen Then
                ControllerIn.Stop()
                ControllerIn.Close()
                ControllerLight.Image = ImageList.Images(0)
            End If
            CaptureForm.rbMidiControlled.Enabled = False
        End If
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        CloseForced = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns the first row whose third column equals ContType and whose trigger text equals
    ''' Trigger, or Nothing when no row matches.
    ''' </summary>
    Friend Function FindItem(ByVal ContType As String, ByVal Trigger As String) As System.Windows.Forms.ListViewItem
        Dim Result, CurrentItem As ListViewItem
        For Each CurrentItem In LVMapping.Items
            If (CurrentItem.SubItems(2).Text = ContType) And (CurrentItem.Text = Trigger) Then
                Result = CurrentItem
                Exit For
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' With no file name it offers to save unsaved changes, then asks for a file; declining either
    ''' leaves Filename Nothing, File.Exists returns False and the current mapping stays. On success
    ''' the list, SysexList and SupportControllerCommand are rebuilt from the file, the mapping
    ''' counts as saved and the list is sorted.
    ''' </summary>
    Private Function LoadMapping(Optional ByVal Filename As String = Nothing) As Boolean

        If Filename Is Nothing Then

            If mnuSaveMapping.Enabled Then
                Dim Result As DialogResult = MessageBox.Show("Changes have been made to your current Mapping.  Do you want to save your Mapping file?", Me.Text, MessageBoxButtons.YesNoCancel)
                Select Case Result
                    Case System.Windows.Forms.DialogResult.Yes
                        If SaveMapping() Then
                            If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                                Filename = OpenFileDialog1.FileName
                            End If
                        End If
                    Case System.Windows.Forms.DialogResult.No
                        If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                            Filename = OpenFileDialog1.FileName
                        End If
                    Case System.Windows.Forms.DialogResult.Cancel
                End Select
            Else
                If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Filename = OpenFileDialog1.FileName
                End If
            End If
        End If
        If File.Exists(Filename) Then
            Dim MyDataSet As New DataSet

            MyDataSet.ReadXml(Filename)
            LastMapFile = Filename
            ' SysexList is cleared together with the list so every rebuilt row's index points into
            ' the new entries.
            LVMapping.Items.Clear()
            SupportControllerCommand = False
            SysexList.Clear()
            Dim MyRow As DataRow
            Dim LVItem As ListViewItem
            Dim Index As Integer
            ' Each row needs ShortCut, PresetName, Type and Sysex columns in a table named
            ' "Mapping", matching what SaveMapping writes. A mapping saved with no rows has no
            ' such table and loads as an empty list.
            For Each MyRow In If(MyDataSet.Tables("Mapping"), New DataTable).Rows
                LVItem = New ListViewItem
                LVItem.Text = MyRow("ShortCut")
                LVItem.SubItems.Add(MyRow("PresetName"))
                LVItem.SubItems.Add(MyRow("Type"))
                LVItem.SubItems.Add(MyRow("Sysex"))
                ' The saved file has no index column, so each row's SysexList position is added
                ' here; the third row read gets index 2.
                Index = SysexList.Add(Utilities.StringToSysex(MyRow("Sysex")))
                LVItem.SubItems.Add(Index)
                ' A trigger shaped MIDI C<controller>V<value> turns on controller-change lookups.
                If LVItem.Text.StartsWith("MIDI C") Then
                    SupportControllerCommand = True
                End If
                LVMapping.Items.Add(LVItem)
            Next
            mnuSaveMapping.Enabled = False
            LVMapping.Sort()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes the four visible columns to a Mapping table as XML; the SysexList index column is
    ''' left out because LoadMapping rebuilds it. Returns False when the save dialog is cancelled,
    ''' which callers treat as not saved.
    ''' </summary>
    Private Function SaveMapping() As Boolean
        If SaveFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Dim ItemArray(3) As Object
            Dim LVItem As ListViewItem
            Dim MyDataSet As New DataSet
            Dim MyDataTable As DataTable

            MyDataTable = MyDataSet.Tables.Add("Mapping")
            MyDataTable.Columns.Add("ShortCut")
            MyDataTable.Columns.Add("PresetName")
            MyDataTable.Columns.Add("Type")
            MyDataTable.Columns.Add("Sysex")
            ' Rows.Add builds a new row from the array's current values, so one array is reused
            ' for every item.
            For Each LVItem In LVMapping.Items
                ItemArray(0) = LVItem.Text
                ItemArray(1) = LVItem.SubItems(1).Text
                ItemArray(2) = LVItem.SubItems(2).Text
                ItemArray(3) = LVItem.SubItems(3).Text
                MyDataTable.Rows.Add(ItemArray)
            Next
            MyDataSet.WriteXml(SaveFileDialog1.FileName)
            LastMapFile = SaveFileDialog1.FileName
            mnuSaveMapping.Enabled = False
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Starts an empty mapping after the same save prompt LoadMapping uses; on Yes the list is
    ''' cleared only if the save succeeded, and Cancel changes nothing.
    ''' </summary>
    Private Sub NewMapping()
        If mnuSaveMapping.Enabled Then
            Dim Result As DialogResult = MessageBox.Show("Changes have been made to your Mapping.  Do you want to save your Mapping file?", Me.Text, MessageBoxButtons.YesNoCancel)
            Select Case Result
                Case System.Windows.Forms.DialogResult.Yes
                    If SaveMapping() Then
                        LastMapFile = ""
                        mnuSaveMapping.Enabled = False
                        LVMapping.Items.Clear()
                        SupportControllerCommand = False
                    End If
                Case System.Windows.Forms.DialogResult.No
                    LastMapFile = ""
                    mnuSaveMapping.Enabled = False
                    LVMapping.Items.Clear()
                Case System.Windows.Forms.DialogResult.Cancel
            End Select
        Else
            LastMapFile = ""
            mnuSaveMapping.Enabled = False
            LVMapping.Items.Clear()
        End If
    End Sub

    ''' <summary>
    ''' The dialog is modal. Its result is applied by ApplyCaptureResult against the selected row once
    ''' it closes.
    ''' </summary>
    Private Sub EditTrigger()
        If LVMapping.SelectedItems.Count > 0 Then
            Dim CurrentItem As ListViewItem
            CurrentItem = LVMapping.SelectedItems(0)
            ' EditMode stops GuitarPortIn_SysExReceived from refreshing the capture form while an
            ' existing row is edited.
            CaptureForm.EditMode = True
            CaptureForm.Text = "Edit " & CurrentItem.Text & " Trigger"
            ' The capture button is shown only while editing and hidden again after the dialog
            ' closes.
            CaptureForm.btnGuitarPortCapture.Visible = True
            CaptureForm.txtTrigger.Text = CurrentItem.Text
            CaptureForm.lblPresetName.Text = CurrentItem.SubItems(1).Text
            CaptureForm.txtMidiSysex.Text = CurrentItem.SubItems(3).Text
            Select Case CurrentItem.SubItems(2).Text
                Case "MIDI"
                    CaptureForm.rbMidiControlled.Checked = True
                Case "Keyboard"
                    CaptureForm.rbKeyboardControlled.Checked = True
            End Select
            CaptureForm.TopMost = mnuStayTop.Checked
            CaptureForm.ShowDialog()
            ' Passing the row keeps its trigger type and updates that row in place rather than
            ' adding a new one.
            ApplyCaptureResult(CurrentItem)
            CaptureForm.btnGuitarPortCapture.Visible = False
            CaptureForm.EditMode = False
        End If

    End Sub
    Private Sub mnuEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEdit.Click
        EditTrigger()
    End Sub

    ''' <summary>
    ''' Acts only when the capture dialog closed with OK. For a new mapping the type comes from the
    ''' radio buttons, and a row with the same type and trigger is updated so a trigger maps to one
    ''' preset; failing that a row and a SysexList entry are added. When editing, the row's own type
    ''' is kept. Either way the Save menu is enabled to mark unsaved changes.
    ''' </summary>
    Private Sub ApplyCaptureResult(Optional ByVal ListItem As ListViewItem = Nothing)
        If CaptureForm.DialogResult = System.Windows.Forms.DialogResult.OK Then
            Dim TriggerType As String
            Dim Index As Integer
            If ListItem Is Nothing Then
                Select Case CaptureForm.rbMidiControlled.Checked
                    Case True
                        TriggerType = "MIDI"
                    Case False
                        TriggerType = "Keyboard"
                End Select
            Else
                Select Case ListItem.SubItems(2).Text
                    Case "MIDI"
                        TriggerType = "MIDI"
                    Case "Keyboard"
                        TriggerType = "Keyboard"
                End Select
            End If
            If ListItem Is Nothing Then
                ListItem = FindItem(TriggerType, CaptureForm.txtTrigger.Text)

            End If
            If ListItem Is Nothing Then
                ListItem = New ListViewItem
                ListItem.Text = CaptureForm.txtTrigger.Text
                ListItem.SubItems.Add(CaptureForm.lblPresetName.Text)
                ListItem.SubItems.Add(TriggerType)
                ListItem.SubItems.Add(CaptureForm.txtMidiSysex.Text)
                Index = SysexList.Add(Utilities.StringToSysex(ListItem.SubItems(3).Text))
                ListItem.SubItems.Add(Index)
                LVMapping.Items.Add(ListItem)
            Else

                ListItem.Text = CaptureForm.txtTrigger.Text
                ListItem.SubItems(1).Text = CaptureForm.lblPresetName.Text
                ListItem.SubItems(2).Text = TriggerType
                ListItem.SubItems(3).Text = CaptureForm.txtMidiSysex.Text
                ' Replaces the converted message at the row's stored index, so later sends from
                ' SysexList use the edited preset.
                SysexList.Item(CInt(ListItem.SubItems(4).Text)) = Utilities.StringToSysex(CaptureForm.txtMidiSysex.Text)
            End If
            ' Only ever turns the flag on; LoadMapping recomputes it from the whole file.
            If ListItem.Text.StartsWith("MIDI C") Then
                SupportControllerCommand = True
            End If
            mnuSaveMapping.Enabled = True
        End If

    End Sub

    Private Sub LVMapping_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LVMapping.DoubleClick
        EditTrigger()
    End Sub

    ''' <summary>
    ''' Sends the selected row's preset from its pre-converted SysexList entry.
    ''' </summary>
    Private Sub mnuRecall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRecall.Click
        If LVMapping.SelectedItems.Count > 0 Then
            Dim CurrentItem As ListViewItem
            CurrentItem = LVMapping.SelectedItems(0)
            Dim Ex As SysExMessage
            Ex = SysexList(CInt(CurrentItem.SubItems(4).Text))
            GuitarPortOut.Send(Ex)
        End If
    End Sub

    Private Sub mnuLoadMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLoadMapping.Click
        LoadMapping()
    End Sub

    Private Sub mnuSaveMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveMapping.Click
        SaveMapping()
    End Sub

    Private Sub mnuNewMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewMapping.Click
        NewMapping()
    End Sub

    ''' <summary>
    ''' Builds the trigger as key name then virtual-key code in parentheses, so KeyName A with
    ''' vkCode 65 gives A (65), the text Keyboard rows store. Ignored while the capture form is
    ''' visible so capturing a key does not also send a preset.
    ''' </summary>
    Private Sub KeyboardHook_KeyPressed(ByVal KeyName As String, ByVal vkCode As Integer) Handles KeyboardHook.KeyPressed
        If Not CaptureForm.Visible Then
            Dim KeyboardEvent As String = KeyName & " (" & vkCode.ToString & ")"
            Dim CurrentItem As ListViewItem = FindItem("Keyboard", KeyboardEvent)
            If Not CurrentItem Is Nothing Then
                LVMapping.EnsureVisible(CurrentItem.Index)
                CurrentItem.Selected = True
                Dim Ex As SysExMessage
                Ex = SysexList(CInt(CurrentItem.SubItems(4).Text))
                GuitarPortOut.Send(Ex)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Program changes look up MIDI n triggers, controller changes look up MIDI CnVm triggers only
    ''' when SupportControllerCommand is set, and anything unmapped goes unchanged to GuitarPortOut.
    ''' Mapped presets are reconverted from the row's hex text, not read from SysexList. Nothing is
    ''' routed while the capture form is visible, but counters and the status form still update.
    ''' </summary>
    Private Sub ControllerIn_ChannelMessageReceived(ByVal sender As Object, ByVal e As Multimedia.Midi.ChannelMessageEventArgs)
        ControllerLight.Image = ImageList.Images(2)
        If Not CaptureForm.Visible Then
            Select Case e.Message.Command
                Case ChannelCommand.ProgramChange
                    ' Program change 5 gives the trigger MIDI 5.
                    Dim Trigger As String = "MIDI " & e.Message.Data1
                    Dim CurrentItem As ListViewItem = FindItem("MIDI", Trigger)
                    If Not CurrentItem Is Nothing Then
                        LVMapping.EnsureVisible(CurrentItem.Index)
                        CurrentItem.Selected = True
                        Dim Ex As SysExMessage
                        Ex = Utilities.StringToSysex(CurrentItem.SubItems(3).Text)
                        GuitarPortOut.Send(Ex)
                    End If
                Case ChannelCommand.Controller
                    If SupportControllerCommand Then
                        ' Controller 7 with value 127 gives MIDI C7V127, so each controller value
                        ' needs its own row.
                        Dim Trigger As String = "MIDI C" & e.Message.Data1 & "V" & e.Message.Data2
                        Dim CurrentItem As ListViewItem = FindItem("MIDI", Trigger)
                        If CurrentItem Is Nothing Then
                            GuitarPortOut.Send(e.Message)
                        Else
                            LVMapping.EnsureVisible(CurrentItem.Index)
                            CurrentItem.Selected = True
                            Dim Ex As SysExMessage
                            Ex = Utilities.StringToSysex(CurrentItem.SubItems(3).Text)
                            GuitarPortOut.Send(Ex)
                        End If
                    Else
                        GuitarPortOut.Send(e.Message)
                    End If
                Case Else
                    GuitarPortOut.Send(e.Message)
            End Select
        End If

        NbContInMessages += 1
        LastContInMessage = "Command: " & e.Message.Command.ToString & vbCrLf & _
        "MIDI Channel: " & e.Message.MidiChannel & vbCrLf & _
        "Controller #: " & e.Message.Data1.ToString & vbCrLf & _
        "Value: " & e.Message.Data2.ToString()
        ' The status form's title shows which port it displays; only the matching port's figures
        ' are written.
        If StatusForm.Visible And (StatusForm.Text = "Status for " & ControllerInName & " MIDI In") Then
            StatusForm.lblNbMessages.Text = NbContInMessages.ToString
            StatusForm.txtLastMessage.Text = LastContInMessage
        End If
        ' Replaces the busy image set at the start with the open or closed light.
        If Not ControllerIn.IsOpen Then
            ControllerLight.Image = ImageList.Images(0)
        Else
            ControllerLight.Image = ImageList.Images(1)
        End If
    End Sub

    ''' <summary>
    ''' Channel messages from the device input only update the counter, status text and light; they
    ''' are not routed anywhere.
    ''' </summary>
    Private Sub GuitarPortIn_ChannelMessageReceived(ByVal sender As Object, ByVal e As Multimedia.Midi.ChannelMessageEventArgs)
        GPInLight.Image = ImageList.Images(2)
        NbGPInMessages += 1
        LastGPInMessage = "Command: " & e.Message.Command.ToString & vbCrLf & _
        "MIDI Channel: " & e.Message.MidiChannel & vbCrLf & _
        "Controller #: " & e.Message.Data1.ToString & vbCrLf & _
        "Value: " & e.Message.Data2.ToString()
        If StatusForm.Visible And (StatusForm.Text = "Status for GuitarPort MIDI In") Then
            StatusForm.lblNbMessages.Text = NbGPInMessages.ToString
            StatusForm.txtLastMessage.Text = LastGPInMessage
        End If
        If Not GuitarPortIn.IsOpen Then
            GPInLight.Image = ImageList.Images(0)
        Else
            GPInLight.Image = ImageList.Images(1)
        End If
    End Sub

    ''' <summary>
    ''' Records a preset the device reports: its hex string becomes CurrentSysexString, which
    ''' SaveConfig stores as LastPreset, and its title goes to the capture button, the status bar
    ''' and, while in the tray with Show Preset checked, a balloon.
    ''' </summary>
    Private Sub GuitarPortIn_SysExReceived(ByVal sender As System.Object, ByVal e As Multimedia.Midi.SysExEventArgs)
        GPInLight.Image = ImageList.Images(2)
        NbGPInMessages += 1
        CurrentTitle = ""
        CurrentSysexString = ""
        ' The title is cleared and passed as the second argument; its value afterwards names the
        ' preset in the lines below.
        CurrentSysexString = Utilities.SysexToHexString(e.Message, CurrentTitle)
        LastGPInMessage = "Command: SysEx" & vbCrLf & _
        "Title: " & CurrentTitle & vbCrLf & _
        "Sysex: " & CurrentSysexString

        If StatusForm.Visible And (StatusForm.Text = "Status for GuitarPort MIDI In") Then
            StatusForm.lblNbMessages.Text = NbGPInMessages.ToString
            StatusForm.txtLastMessage.Text = LastGPInMessage
        End If
        If Not CaptureForm.EditMode Then
            CaptureForm.RefreshCapturePreset(True)
        End If
        If TrayIcon.Visible And mnuShowPreset.Checked Then
            Dim ABalloonText As String = "New Preset: " & CurrentTitle
            TrayIcon.ShowBalloon(BalloonIconStyle.None, ABalloonText, "GuitarPort Preset Change")
        End If
        StatusBar1.Panels(2).Text = "GuitarPort Preset: " & CurrentTitle
        CaptureForm.btnGuitarPortCapture.Text = CurrentTitle
        ' The capture button becomes usable once a preset has been received.
        CaptureForm.btnGuitarPortCapture.Enabled = True
        If Not GuitarPortIn.IsOpen Then
            GPInLight.Image = ImageList.Images(0)
        Else
            GPInLight.Image = ImageList.Images(1)
        End If
    End Sub

    ''' <summary>
    ''' ApplyCaptureResult without a row takes the type from the radio buttons and may update a row
    ''' with the same trigger instead of adding one.
    ''' </summary>
    Private Sub mnuMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMapping.Click
        CaptureForm.txtTrigger.Text = ""
        CaptureForm.EditMode = False
        CaptureForm.Text = "Map New Preset"
        CaptureForm.TopMost = mnuStayTop.Checked
        CaptureForm.ShowDialog()
        ApplyCaptureResult()
    End Sub

    ''' <summary>
    ''' Hides the row commands when nothing is selected and names the selected preset in the send
    ''' item.
    ''' </summary>
    Private Sub ContextMenu1_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenu1.Popup
        mnuRecall.Visible = LVMapping.SelectedItems.Count > 0
        mnuEdit.Visible = LVMapping.SelectedItems.Count > 0
        mnuDelete.Visible = LVMapping.SelectedItems.Count > 0
        If LVMapping.SelectedItems.Count > 0 Then
            Dim CurrentItem As ListViewItem
            CurrentItem = LVMapping.SelectedItems(0)
            mnuRecall.Text = "Send " & CurrentItem.SubItems(1).Text & " to GuitarPort"
        End If
    End Sub

    ''' <summary>
    ''' Resets both lights to open or closed, clearing any busy image a handler left.
    ''' </summary>
    Private Sub LightTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightTimer.Tick
        If Not GuitarPortIn.IsOpen Then
            GPInLight.Image = ImageList.Images(0)
        Else
            GPInLight.Image = ImageList.Images(1)
        End If
        If Not ControllerIn.IsOpen Then
            ControllerLight.Image = ImageList.Images(0)
        Else
            ControllerLight.Image = ImageList.Images(1)
        End If
    End Sub

    ''' <summary>
    ''' Sets the title the controller handler compares against, then shows the form modally.
    ''' </summary>
    Private Sub ControllerLight_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ControllerLight.DoubleClick
        StatusForm.Text = "Status for " & ControllerInName & " MIDI In"
        StatusForm.lblNbMessages.Text = NbContInMessages.ToString
        StatusForm.txtLastMessage.Text = LastContInMessage
        StatusForm.TopMost = mnuStayTop.Checked
        StatusForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Sets the title the device input handlers compare against before showing the form.
    ''' </summary>
    Private Sub GPInLight_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GPInLight.DoubleClick
        StatusForm.Text = "Status for GuitarPort MIDI In"
        StatusForm.lblNbMessages.Text = NbGPInMessages.ToString
        StatusForm.txtLastMessage.Text = LastGPInMessage
        StatusForm.TopMost = mnuStayTop.Checked
        StatusForm.ShowDialog()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim AboutForm As New FrmAbout
        AboutForm.lblAboutTitle.Text = Me.Text
        AboutForm.TopMost = mnuStayTop.Checked
        AboutForm.ShowDialog()
    End Sub
    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        DeleteTrigger()
    End Sub
    ''' <summary>
    ''' Removes only the row; its SysexList entry stays, so the indexes other rows hold remain
    ''' valid.
    ''' </summary>
    Private Sub DeleteTrigger()
        If LVMapping.SelectedItems.Count > 0 Then
            Dim ListItem = LVMapping.SelectedItems(0)
            LVMapping.Items.Remove(ListItem)
            mnuSaveMapping.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Reverses a hide to the tray and reapplies the stay-on-top choice dropped when hiding.
    ''' </summary>
    Private Sub ShowMainForm()
        TrayIcon.Visible = False
        Minimize = False
        TrayIcon.RestoreFromTray(Me.Handle)
        TopMost = mnuStayTop.Checked
    End Sub
    Private Sub mnuTrayExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTrayExit.Click
        CloseForced = True
        Me.Close()
    End Sub

    Private Sub mnuShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShow.Click
        ShowMainForm()
    End Sub

    Private Sub TrayIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrayIcon.DoubleClick
        ShowMainForm()
    End Sub

    ''' <summary>
    ''' The two hide-to-tray items share one checked state; turning the option off calls
    ''' ShowMainForm.
    ''' </summary>
    Private Sub mnuHideInTray_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHideInTray.Click
        mnuHideInTray.Checked = Not mnuHideInTray.Checked
        mnuHideTray2.Checked = mnuHideInTray.Checked
        If Not mnuHideInTray.Checked Then
            ShowMainForm()
        End If
    End Sub

    ''' <summary>
    ''' This copy also updates Minimize and, when turned on, hides the window at once and shows the
    ''' explanation balloon.
    ''' </summary>
    Private Sub mnuHideTray2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHideTray2.Click
        mnuHideTray2.Checked = Not mnuHideTray2.Checked
        mnuHideInTray.Checked = mnuHideTray2.Checked
        Minimize = mnuHideInTray.Checked
        If Minimize Then
            TopMost = False
            TrayIcon.MinimizeToTray(Me.Handle)
            TrayIcon.Visible = True
            TrayIcon.ShowBalloon(BalloonIconStyle.Info, _
            "GuitarPort Remote is running in the System Tray." & vbCrLf & _
            "To disable this feature, click on Hide To Tray to uncheck it.", Me.Text)
        End If
    End Sub

    Private Sub mnuEditTrigger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditTrigger.Click
        EditTrigger()
    End Sub

    Private Sub mnuDeleteTrigger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteTrigger.Click
        DeleteTrigger()
    End Sub

    Private Sub mnuTrigger_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTrigger.Popup
        mnuEditTrigger.Enabled = LVMapping.SelectedItems.Count > 0
        mnuDeleteTrigger.Enabled = LVMapping.SelectedItems.Count > 0
    End Sub

    ''' <summary>
    ''' Show Preset appears in two menus whose checked state is kept in step;
    ''' GuitarPortIn_SysExReceived reads it.
    ''' </summary>
    Private Sub mnuShowPreset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShowPreset.Click
        mnuShowPreset.Checked = Not mnuShowPreset.Checked
        mnuShowPreset2.Checked = mnuShowPreset.Checked
    End Sub

    Private Sub mnuShowPreset2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShowPreset2.Click
        mnuShowPreset2.Checked = Not mnuShowPreset2.Checked
        mnuShowPreset.Checked = mnuShowPreset2.Checked
    End Sub

    ''' <summary>
    ''' Applies to the main form now; dialogs read mnuStayTop each time they are shown.
    ''' </summary>
    Private Sub mnuStayTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStayTop.Click
        mnuStayTop.Checked = Not mnuStayTop.Checked
        TopMost = mnuStayTop.Checked
    End Sub

    ''' <summary>
    ''' Takes effect at the next start: SaveConfig writes it and Load reads it before deciding to
    ''' reload LastMapFile.
    ''' </summary>
    Private Sub mnuReloadMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuReloadMapping.Click
        mnuReloadMapping.Checked = Not mnuReloadMapping.Checked
    End Sub

End Class
