' Captures a trigger, either a keyboard key or a MIDI program-change or controller message, and
' pairs it with the preset title and sysex string held by the main form. In add mode, showing the
' form enables Timer1. Its first tick calls StartListening, which subscribes to the main form's
' MIDI input and keyboard hook events. The Closing handler removes both subscriptions. Each
' captured trigger is looked up with MainForm.FindItem, and a match is kept in ProblemListItem and
' drawn in red so btnAdd can ask before replacing it.
Option Explicit On
Imports Multimedia.Midi
Public Class FrmCapture
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' When True the dialog modifies an existing mapping: the trigger type radio buttons are
    ''' disabled, MIDI messages no longer change the trigger, and btnAdd skips all checks.
    ''' </summary>
    Public EditMode As Boolean = False
    Public MainForm As FrmMain
    ''' <summary>
    ''' List item that already uses the captured trigger, or Nothing; written by both capture
    ''' handlers and read by btnAdd_Click.
    ''' </summary>
    Private ProblemListItem As ListViewItem
    ''' <summary>
    ''' Gates the keyboard handler; set True by StartListening and False when the form closes.
    ''' </summary>
    Private Listening As Boolean
    ''' <summary>
    ''' The preset fields are always reloaded, but the hint is rewritten only when RefreshHint is
    ''' True, so the capture button's call leaves the current hint in place.
    ''' </summary>
    Public Sub RefreshCapturePreset(Optional ByVal RefreshHint As Boolean = False)
        lblPresetName.Text = MainForm.CurrentTitle
        txtMidiSysex.Text = MainForm.CurrentSysexString
        If RefreshHint Then
            If EditMode Then
                lblCaptureHint.Text = "Click on the button above to assign " + btnGuitarPortCapture.Text + " to " + txtTrigger.Text + " .Change your GuitarPort preset to use another preset."
            Else
                lblCaptureHint.Text = "Assign a trigger to map with " + lblPresetName.Text + " preset.  Change your GuitarPort preset to use another preset."
            End If
        End If
    End Sub
    Private Sub btnGuitarPortCapture_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGuitarPortCapture.Click
        RefreshCapturePreset()
    End Sub

    Private Sub FrmCapture_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible = True Then
            If EditMode Then
                txtTrigger.TabStop = False
                btnAdd.Text = "Modify"
                rbMidiControlled.Enabled = False
                rbKeyboardControlled.Enabled = False
                ' The capture button is usable only once the main form holds a non-empty sysex
                ' string.
                btnGuitarPortCapture.Enabled = (MainForm.CurrentSysexString <> "")
                If btnGuitarPortCapture.Enabled = True Then
                    btnGuitarPortCapture.Select()
                End If
                lblCaptureHint.Text = "Click on the button above to assign " + btnGuitarPortCapture.Text + " to " + txtTrigger.Text + " .Change your GuitarPort preset to use another preset."
            Else
                txtTrigger.TabStop = True
                btnAdd.Text = "Add"
                lblPresetName.Text = MainForm.CurrentTitle
                txtMidiSysex.Text = MainForm.CurrentSysexString
                If txtMidiSysex.Text = "" Then
                    txtMidiSysex.Text = "Please select a preset in your GuitarPort software to initialize this window."
                End If
                rbMidiControlled.Enabled = True
                rbKeyboardControlled.Enabled = True
                txtTrigger.Select()
                ' Listening starts on the timer's first tick rather than here.
                Timer1.Enabled = True
                lblCaptureHint.Text = "Assign a trigger to map with " + lblPresetName.Text + " preset.  Change your GuitarPort preset to use another preset."
            End If
        End If
    End Sub

    Private Sub FrmCapture_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Setting DialogResult to None in btnAdd_Click keeps the dialog open through this cancel.
        ' The handlers are removed on every close, so the next StartListening can add them again
        ' without a second subscription.
        If Me.DialogResult = DialogResult.None Then e.Cancel = True
        RemoveHandler MainForm.ControllerIn.ChannelMessageReceived, AddressOf ControllerIn_ChannelMessageReceived
        RemoveHandler MainForm.KeyboardHook.KeyPressed, AddressOf KeyboardHook_KeyPressed
        Listening = False
        Me.Hide()
    End Sub
    Private Sub StartListening()
        Listening = True
        rbMidiControlled.Checked = False
        rbKeyboardControlled.Checked = False
        ' An index of -1 or lower means no MIDI input device; the MIDI option is then disabled and
        ' only the keyboard hook is attached.
        If MainForm.ControllerInIndex > -1 Then
            Try
                ' A device that is already open is reused. If Open or Start throws, the message is
                ' shown, the MIDI handler is not attached, and the keyboard hook is still
                ' attached.
                If MainForm.ControllerIn.IsOpen() = False Then
                    MainForm.ControllerIn.Open(MainForm.ControllerInIndex)
                    MainForm.ControllerIn.Start()
                End If
                AddHandler MainForm.ControllerIn.ChannelMessageReceived, AddressOf ControllerIn_ChannelMessageReceived
            Catch es As Exception
                MessageBox.Show(es.Message, MainForm.Text)
            End Try
        Else
            rbMidiControlled.Enabled = False
        End If
        AddHandler MainForm.KeyboardHook.KeyPressed, AddressOf KeyboardHook_KeyPressed
    End Sub
    Private Sub KeyboardHook_KeyPressed(ByVal KeyName As String, ByVal vkCode As Integer)
        If Listening Then
            Dim TriggerItem As ListViewItem
            ' For example KeyName "A" with vkCode 65 gives "A (65)", the text FindItem matches
            ' under "Keyboard".
            Dim strTrigger As String = KeyName + " (" + vkCode.ToString() + ")"
            TriggerItem = MainForm.FindItem("Keyboard", strTrigger)
            If TriggerItem IsNot Nothing Then
                txtTrigger.ForeColor = Color.Red
                ProblemListItem = TriggerItem
            Else
                txtTrigger.ForeColor = System.Drawing.SystemColors.WindowText
                ProblemListItem = Nothing
            End If
            txtTrigger.Text = strTrigger
            rbKeyboardControlled.Checked = True
            rbMidiControlled.Checked = False
        End If
    End Sub
    Private Sub ControllerIn_ChannelMessageReceived(ByVal sender As Object, ByVal e As ChannelMessageEventArgs)
        Dim strINText As String
        ' Only these two commands produce text: controller 7 with value 100 gives "MIDI C7V100",
        ' program change 5 gives "MIDI 5". Other commands leave strINText as Nothing, which equals
        ' "" in Visual Basic, so they are ignored.
        Select Case e.Message.Command
            Case ChannelCommand.ProgramChange
                strINText = "MIDI " + e.Message.Data1.ToString()
            Case ChannelCommand.Controller
                strINText = "MIDI C" + e.Message.Data1.ToString() + "V" + e.Message.Data2.ToString()
        End Select
        If strINText <> "" Then
            Dim TriggerItem As ListViewItem
            TriggerItem = MainForm.FindItem("MIDI", strINText)
            ' In edit mode the lookup still runs, but neither the trigger nor ProblemListItem
            ' changes.
            If EditMode = False Then
                If TriggerItem IsNot Nothing Then
                    txtTrigger.ForeColor = Color.Red
                    ProblemListItem = TriggerItem
                Else
                    txtTrigger.ForeColor = System.Drawing.SystemColors.WindowText
                    ProblemListItem = Nothing
                End If
                txtTrigger.Text = strINText
                rbMidiControlled.Checked = True
                rbKeyboardControlled.Checked = False
            End If
        End If
    End Sub
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If EditMode = False Then
            ' A failed check shows a warning and sets DialogResult to None. The duplicate prompt
            ' below runs after either outcome, and answering No also keeps the dialog open.
            If txtTrigger.Text = "" Then
                MessageBox.Show("No trigger selected." + vbCrLf + "Please press a key or send a midi controller event.", MainForm.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.DialogResult = DialogResult.None
            ElseIf MainForm.CurrentSysexString = "" And EditMode = False Then
                MessageBox.Show("No GuitarPort presets selected." + vbCrLf + "Please select a preset from your GuitarPort software.", MainForm.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                btnGuitarPortCapture.Focus()
                Me.DialogResult = DialogResult.None
            End If
            If ProblemListItem IsNot Nothing Then
                Dim result As DialogResult
                result = MessageBox.Show("This trigger is already in use and will be replaced. Do you want to continue?.", MainForm.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                If result = DialogResult.Yes Then
                Else
                    Me.DialogResult = DialogResult.None
                End If
            End If
        End If
    End Sub
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabling the timer before StartListening makes the tick one-shot, so the handlers are
        ' added only once per showing.
        Timer1.Enabled = False
        StartListening()
    End Sub

End Class
