Imports System.Reflection

''' <summary>
''' Each test builds a Program around a FrmMain, drives it through menus, key presses and port
''' lines, and checks the form's controls and what P.Sent returns, e.g. Program.Dump("Lead") or a
''' raw line such as "B3 07 00". The Using block disposes P at the end of every test.
''' </summary>
Public Class FrmMainTests
    ''' <summary>
    ''' Flattens each mapping row into trigger|preset|kind, e.g. "MIDI 5|Lead|MIDI", so a whole list
    ''' view is compared in one Assert.Equal. Every item needs three subitems, the first being its
    ''' own text, or the indexing throws.
    ''' </summary>
    Private Shared Function Rows(ByVal Form As FrmMain) As String()
        Return Form.LVMapping.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "|" & i.SubItems(1).Text & "|" & i.SubItems(2).Text).ToArray()
    End Function

    ''' <summary>
    ''' The wait used before a trigger is fed to the capture form: the form P.Capture returns must
    ''' be visible and its Timer1 stopped. Only then do the mapping tests press a key or send a
    ''' controller line into it.
    ''' </summary>
    Private Shared Function Listening(ByVal P As Program) As Func(Of Boolean)
        Return Until(Function() P.Capture().Visible And Not P.Capture().Timer1.Enabled)
    End Function

    ''' <summary>Raises an event that the window system raises, such as OnDoubleClick.</summary>
    Private Shared Sub Raise(ByVal Target As Control, ByVal Method As String)
        ' Looks the method up by name on the control's runtime type; NonPublic with Instance also
        ' finds protected On* methods inherited from Control or Form. It is called with
        ' EventArgs.Empty. A misspelt name makes GetMethod return Nothing, so Invoke throws a
        ' NullReferenceException.
        Target.GetType().GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Saved settings give the controller name, the last preset as hex text and a one-row mapping
    ''' file. After Start, the controller menu must read None then Foot Controller with the saved
    ''' one ticked, and all three ports must be open. The last preset must be sent exactly once,
    ''' shown as a default in the third status panel, and the mapping reloaded.
    ''' </summary>
    <Fact> Public Sub StartReadsSettingsListsControllersOpensPortsResendsPresetAndReloadsMapping()
        Using P As New Program
            P.Configure("MIDIControllerID=Foot Controller", "LastPreset=" & Program.HexText("Clean"),
                        "LastMapFile=" & P.Mapping({"MIDI 5", "Lead", "MIDI"}))
            Dim Form As FrmMain = P.Start()
            Assert.Equal({"None", "Foot Controller"}, Form.mnuMidiOptions.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
            Assert.True(Form.mnuMidiOptions.MenuItems(1).Checked)
            Assert.True(Form.GuitarPortIn.IsOpen And Form.GuitarPortOut.IsOpen And Form.ControllerIn.IsOpen)
            Assert.Equal({Program.Dump("Clean")}, P.Sent())
            Assert.Equal("Default Preset: Clean", Form.StatusBar1.Panels(2).Text)
            Assert.Equal({"MIDI 5|Lead|MIDI"}, Rows(Form))
        End Using
    End Sub

    ''' <summary>
    ''' Only input ports exist here. Application.Run returns only once the form has closed, so
    ''' reaching the assertion shows the form quits after the missing-output message is answered
    ''' with OK, leaving the GuitarPort input closed.
    ''' </summary>
    <Fact> Public Sub StartWithoutGuitarPortOutSaysSoAndExits()
        Using P As New Program("in/GuitarPort", "in/Foot Controller")
            P.Form = New FrmMain
            Answer(Sub() Application.Run(P.Form), Click("OK", "No GuitarPort MIDI Out found"))
            Assert.False(P.Form.GuitarPortIn.IsOpen)
        End Using
    End Sub

    ''' <summary>
    ''' A dump arriving on the GuitarPort input becomes the current preset: status text,
    ''' CurrentSysexString and the capture form's labels all follow it. WaitFor is needed because
    ''' input lines are read on a polling thread and posted back to the form later.
    ''' </summary>
    <Fact> Public Sub PresetDumpBecomesTheCurrentPreset()
        Using P As New Program
            Dim Form As FrmMain = P.Start()
            P.Send("GuitarPort", Program.Dump("Clean"))
            Assert.True(Program.WaitFor(Function() Form.StatusBar1.Panels(2).Text = "GuitarPort Preset: Clean"))
            Assert.Equal(Program.HexText("Clean"), Form.CurrentSysexString)
            Assert.Equal("Clean", P.Capture().lblPresetName.Text)
            Assert.Equal("Clean", P.Capture().btnGuitarPortCapture.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Two captures through the mapping dialog. Key A becomes "A (65)" (key name and virtual-key
    ''' code). B0 07 7F, controller 7 with value 127 on channel 0, becomes "MIDI C7V127". Both rows
    ''' take the selected preset, Clean, and adding them enables Save Mapping.
    ''' </summary>
    <Fact> Public Sub MapNewKeyboardAndMidiTriggers()
        Using P As New Program
            P.Configure("MIDIControllerID=Foot Controller")
            Dim Form As FrmMain = P.Start()
            P.SelectPreset("Clean")
            Answer(AddressOf Form.mnuMapping.PerformClick, Listening(P), Run(Sub() P.Press(Keys.A)), Click("Add"))
            Answer(AddressOf Form.mnuMapping.PerformClick, Listening(P), Run(Sub() P.Send("Foot Controller", "B0 07 7F")),
                   Until(Function() P.Capture().txtTrigger.Text = "MIDI C7V127"), Click("Add"))
            Assert.Equal({"A (65)|Clean|Keyboard", "MIDI C7V127|Clean|MIDI"}, Rows(Form))
            Assert.True(Form.mnuSaveMapping.Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' Add with nothing captured must warn "No trigger selected" and leave the list alone.
    ''' Capturing A again for Lead must ask "already in use", and Yes must replace the existing
    ''' row's preset instead of adding a second row. Recall then proves the stored dump changed too.
    ''' </summary>
    <Fact> Public Sub MappingRefusesAnEmptyTriggerAndReplacesATriggerInUse()
        Using P As New Program
            P.Configure("LastMapFile=" & P.Mapping({"A (65)", "Clean", "Keyboard"}))
            Dim Form As FrmMain = P.Start()
            P.SelectPreset("Lead")
            Answer(AddressOf Form.mnuMapping.PerformClick, Listening(P), Click("Add"), Click("OK", "No trigger selected"))
            Assert.Equal({"A (65)|Clean|Keyboard"}, Rows(Form))
            Answer(AddressOf Form.mnuMapping.PerformClick, Listening(P), Run(Sub() P.Press(Keys.A)), Click("Add"), Click("Yes", "already in use"))
            Assert.Equal({"A (65)|Lead|Keyboard"}, Rows(Form))
            Form.LVMapping.Items(0).Selected = True
            Form.mnuRecall.PerformClick()
            Assert.Equal(Program.Dump("Lead"), P.Sent().Last())
        End Using
    End Sub

    ''' <summary>
    ''' Edit offers presets (the test picks Lead) and Modify rewrites the selected row in place.
    ''' Recall afterwards sends Lead's dump, so the stored preset changed and not only the label.
    ''' </summary>
    <Fact> Public Sub EditAssignsTheCurrentPresetToTheSelectedRow()
        Using P As New Program
            P.Configure("LastMapFile=" & P.Mapping({"MIDI 5", "Clean", "MIDI"}))
            Dim Form As FrmMain = P.Start()
            P.SelectPreset("Lead")
            Form.LVMapping.Items(0).Selected = True
            Answer(AddressOf Form.mnuEditTrigger.PerformClick, Click("Lead"), Click("Modify"))
            Assert.Equal({"MIDI 5|Lead|MIDI"}, Rows(Form))
            Form.mnuRecall.PerformClick()
            Assert.Equal(Program.Dump("Lead"), P.Sent().Last())
        End Using
    End Sub

    ''' <summary>
    ''' Deleting the first of two rows leaves the second and counts as an unsaved change, which
    ''' enables Save Mapping.
    ''' </summary>
    <Fact> Public Sub DeleteRemovesTheSelectedRow()
        Using P As New Program
            P.Configure("LastMapFile=" & P.Mapping({"MIDI 5", "Clean", "MIDI"}, {"MIDI 6", "Lead", "MIDI"}))
            Dim Form As FrmMain = P.Start()
            Form.LVMapping.Items(0).Selected = True
            Form.mnuDeleteTrigger.PerformClick()
            Assert.Equal({"MIDI 6|Lead|MIDI"}, Rows(Form))
            Assert.True(Form.mnuSaveMapping.Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' Only the selected row is recalled: the second row is selected, so exactly one Lead dump goes
    ''' out, with no start-up resend since no last preset was configured.
    ''' </summary>
    <Fact> Public Sub RecallSendsTheSelectedRowsPreset()
        Using P As New Program
            P.Configure("LastMapFile=" & P.Mapping({"MIDI 5", "Clean", "MIDI"}, {"MIDI 6", "Lead", "MIDI"}))
            Dim Form As FrmMain = P.Start()
            Form.LVMapping.Items(1).Selected = True
            Form.mnuRecall.PerformClick()
            Assert.Equal({Program.Dump("Lead")}, P.Sent())
        End Using
    End Sub

    ''' <summary>
    ''' C0 05, program change 5, matches "MIDI 5" and sends Clean. B0 07 7F matches "MIDI C7V127"
    ''' and sends Lead. B3 07 00, controller 7 on channel 3, matches no row, so the same bytes are
    ''' passed on unchanged. Each line is awaited before the next, which fixes the order checked at
    ''' the end.
    ''' </summary>
    <Fact> Public Sub MappedMidiMessagesSendTheirPresetAndUnmappedControllersArePassedOn()
        Using P As New Program
            P.Configure("MIDIControllerID=Foot Controller", "LastMapFile=" & P.Mapping({"MIDI 5", "Clean", "MIDI"}, {"MIDI C7V127", "Lead", "MIDI"}))
            P.Start()
            P.Send("Foot Controller", "C0 05")
            Assert.True(Program.WaitFor(Function() P.Sent().Length = 1))
            P.Send("Foot Controller", "B0 07 7F")
            Assert.True(Program.WaitFor(Function() P.Sent().Length = 2))
            P.Send("Foot Controller", "B3 07 00")
            Assert.True(Program.WaitFor(Function() P.Sent().Length = 3))
            Assert.Equal({Program.Dump("Clean"), Program.Dump("Lead"), "B3 07 00"}, P.Sent())
        End Using
    End Sub

    ''' <summary>
    ''' The assertions follow Press with no WaitFor, so the key's preset must be sent, and its row
    ''' selected, before Press returns.
    ''' </summary>
    <Fact> Public Sub MappedKeySendsItsPreset()
        Using P As New Program
            P.Configure("LastMapFile=" & P.Mapping({"MIDI 5", "Clean", "MIDI"}, {"A (65)", "Lead", "Keyboard"}))
            Dim Form As FrmMain = P.Start()
            P.Press(Keys.A)
            Assert.Equal({Program.Dump("Lead")}, P.Sent())
            Assert.Equal("A (65)", Form.LVMapping.SelectedItems(0).Text)
        End Using
    End Sub

    ''' <summary>
    ''' Walks the file cycle. Load two rows and delete one. New must ask "Changes have been made",
    ''' and Yes saves to saved.xml before clearing, which disables Save Mapping. Reloading saved.xml
    ''' gives back the remaining row. A mapping saved with no rows reloads as empty.
    ''' </summary>
    <Fact> Public Sub NewLoadAndSaveMappingWithTheUnsavedChangePrompt()
        Using P As New Program
            Dim Form As FrmMain = P.Start()
            Form.OpenFileDialog1.FileName = P.Mapping({"MIDI 5", "Clean", "MIDI"}, {"MIDI 6", "Lead", "MIDI"})
            Answer(AddressOf Form.mnuLoadMapping.PerformClick, Click("Open"))
            Assert.Equal({"MIDI 5|Clean|MIDI", "MIDI 6|Lead|MIDI"}, Rows(Form))
            Form.LVMapping.Items(0).Selected = True
            Form.mnuDeleteTrigger.PerformClick()
            Form.SaveFileDialog1.FileName = Path.Combine(P.Folder, "saved.xml")
            Answer(AddressOf Form.mnuNewMapping.PerformClick, Click("Yes", "Changes have been made"), Click("Save"))
            Assert.Empty(Rows(Form))
            Assert.False(Form.mnuSaveMapping.Enabled)
            Form.OpenFileDialog1.FileName = Form.SaveFileDialog1.FileName
            Answer(AddressOf Form.mnuLoadMapping.PerformClick, Click("Open"))
            Assert.Equal({"MIDI 6|Lead|MIDI"}, Rows(Form))
            Form.LVMapping.Items(0).Selected = True
            Form.mnuRecall.PerformClick()
            Assert.Equal({Program.Dump("Lead")}, P.Sent())
            Form.mnuDeleteTrigger.PerformClick()
            Form.SaveFileDialog1.FileName = Path.Combine(P.Folder, "empty.xml")
            Answer(AddressOf Form.mnuSaveMapping.PerformClick, Click("Save"))
            Form.OpenFileDialog1.FileName = Form.SaveFileDialog1.FileName
            Answer(AddressOf Form.mnuLoadMapping.PerformClick, Click("Open"))
            Assert.Empty(Rows(Form))
        End Using
    End Sub

    ''' <summary>
    ''' Picking Foot Controller opens and ticks it, and its unmapped controller line then reaches
    ''' the output. Picking None closes the port and moves the tick back to None.
    ''' </summary>
    <Fact> Public Sub ChoosingAControllerOpensItAndNoneClosesIt()
        Using P As New Program
            Dim Form As FrmMain = P.Start()
            Assert.False(Form.ControllerIn.IsOpen)
            Form.mnuMidiOptions.MenuItems(1).PerformClick()
            Assert.True(Form.ControllerIn.IsOpen And Form.mnuMidiOptions.MenuItems(1).Checked)
            P.Send("Foot Controller", "B0 07 00")
            Assert.True(Program.WaitFor(Function() P.Sent().Length = 1))
            Form.mnuMidiOptions.MenuItems(0).PerformClick()
            Assert.False(Form.ControllerIn.IsOpen)
            Assert.True(Form.mnuMidiOptions.MenuItems(0).Checked)
        End Using
    End Sub

    ''' <summary>
    ''' Everything changed here is saved at P.Exit and must be back after the next Start. That
    ''' covers the controller, stay-on-top (TopMost too), both show-preset items, reload-mapping
    ''' switched off, the bounds 30,40,500,420 and one resend of Clean.
    ''' </summary>
    <Fact> Public Sub SettingsAreSavedAtExitAndAppliedAtTheNextStart()
        Using P As New Program
            Dim Form As FrmMain = P.Start()
            Form.mnuMidiOptions.MenuItems(1).PerformClick()
            Form.mnuStayTop.PerformClick()
            Form.mnuShowPreset.PerformClick()
            Form.mnuReloadMapping.PerformClick()
            Form.Location = New Point(30, 40)
            Form.Size = New Size(500, 420)
            P.SelectPreset("Clean")
            P.Exit()
            Form = P.Start()
            Assert.True(Form.mnuMidiOptions.MenuItems(1).Checked And Form.ControllerIn.IsOpen)
            Assert.True(Form.mnuStayTop.Checked And Form.TopMost)
            Assert.True(Form.mnuShowPreset.Checked And Form.mnuShowPreset2.Checked)
            Assert.False(Form.mnuReloadMapping.Checked)
            Assert.Equal(New Rectangle(30, 40, 500, 420), Form.Bounds)
            Assert.Equal({Program.Dump("Clean")}, P.Sent())
        End Using
    End Sub

    ''' <summary>
    ''' Hiding from either tray item hides the form and shows the icon, and Show brings it back.
    ''' Because tray mode stays on after Show, Close only hides the form. Unticking mnuHideInTray
    ''' shows it and unticks mnuHideTray2, and tray Exit disposes it. Tray mode is kept across runs,
    ''' so raising Activated after the next Start hides the form again.
    ''' </summary>
    <Fact> Public Sub HideInTrayAndRestore()
        Using P As New Program
            Dim Form As FrmMain = P.Start()
            Form.mnuHideTray2.PerformClick()
            Assert.True(Not Form.Visible And Form.TrayIcon.Visible And Form.mnuHideInTray.Checked)
            Form.mnuShow.PerformClick()
            Assert.True(Form.Visible And Not Form.TrayIcon.Visible)
            Form.Close()
            Assert.True(Not Form.Visible And Form.TrayIcon.Visible)
            Form.mnuHideInTray.PerformClick()
            Assert.True(Form.Visible And Not Form.TrayIcon.Visible And Not Form.mnuHideTray2.Checked)
            Form.mnuHideTray2.PerformClick()
            Form.mnuTrayExit.PerformClick()
            Assert.True(Form.IsDisposed)
            P.Exit()
            Form = P.Start()
            Raise(Form, "OnActivated")
            Assert.True(Not Form.Visible And Form.TrayIcon.Visible)
        End Using
    End Sub

    ''' <summary>
    ''' Each input has its own status window and count: two controller lines, the last a program
    ''' change shown as ProgramChange, channel 0, number 5, and one GuitarPort dump whose text names
    ''' its title. The WaitFor also needs the unmapped B0 07 00 passed on before any dialog opens.
    ''' </summary>
    <Fact> Public Sub StatusAndAboutDialogsShowWhatWasSet()
        Using P As New Program
            P.Configure("MIDIControllerID=Foot Controller")
            Dim Form As FrmMain = P.Start()
            P.Send("Foot Controller", "B0 07 00")
            P.Send("Foot Controller", "C0 05")
            P.Send("GuitarPort", Program.Dump("Clean"))
            Assert.True(Program.WaitFor(Function() P.Sent().Length = 1 And Form.CurrentTitle = "Clean"))
            Dim Status As FrmStatus = Nothing
            ' Shown stores the single open FrmStatus in Status as a side effect, so the assertions
            ' after Answer read the dialog that was just closed. SingleOrDefault throws if two are
            ' open at once.
            Dim Shown As Func(Of Boolean) = Function()
                                                Status = Application.OpenForms.OfType(Of FrmStatus).SingleOrDefault()
                                                Return Status IsNot Nothing AndAlso Status.Visible
                                            End Function
            ' The status dialog is opened by double-clicking the port's light, raised here through
            ' the protected OnDoubleClick.
            Answer(Sub() Raise(Form.ControllerLight, "OnDoubleClick"), Shown, Click("Close"))
            Assert.Equal({"Status for Foot Controller MIDI In", "2"}, {Status.Text, Status.lblNbMessages.Text})
            Assert.StartsWith("Command: ProgramChange" & vbCrLf & "MIDI Channel: 0" & vbCrLf & "Controller #: 5", Status.txtLastMessage.Text)
            Answer(Sub() Raise(Form.GPInLight, "OnDoubleClick"), Shown, Click("Close"))
            Assert.Equal({"Status for GuitarPort MIDI In", "1"}, {Status.Text, Status.lblNbMessages.Text})
            Assert.Contains("Title: Clean", Status.txtLastMessage.Text)
            Dim Title As String = Nothing
            ' The label is read while About is still open, since a closed form drops out of
            ' Application.OpenForms. The title must match the main form's.
            Answer(AddressOf Form.mnuAbout.PerformClick,
                   Until(Function() Application.OpenForms.OfType(Of FrmAbout).Any(Function(f) f.Visible)),
                   Run(Sub() Title = Application.OpenForms.OfType(Of FrmAbout).Single().lblAboutTitle.Text), Click("OK"))
            Assert.Equal("GuitarPort Remote v1.0", Title)
        End Using
    End Sub
End Class
