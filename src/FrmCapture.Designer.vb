Partial Class FrmCapture
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnGuitarPortCapture As System.Windows.Forms.Button
    Friend WithEvents txtMidiSysex As System.Windows.Forms.TextBox
    Friend WithEvents lblPresetName As System.Windows.Forms.Label
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rbKeyboardControlled As System.Windows.Forms.RadioButton
    Friend WithEvents rbMidiControlled As System.Windows.Forms.RadioButton
    Friend WithEvents txtTrigger As System.Windows.Forms.TextBox
    Friend WithEvents gbController As System.Windows.Forms.GroupBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblCaptureHint As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btnGuitarPortCapture = New System.Windows.Forms.Button
        Me.lblPresetName = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtMidiSysex = New System.Windows.Forms.TextBox
        Me.gbController = New System.Windows.Forms.GroupBox
        Me.txtTrigger = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.rbKeyboardControlled = New System.Windows.Forms.RadioButton
        Me.rbMidiControlled = New System.Windows.Forms.RadioButton
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblCaptureHint = New System.Windows.Forms.Label
        Me.GroupBox2.SuspendLayout()
        Me.gbController.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Panel1)
        Me.GroupBox2.Controls.Add(Me.btnGuitarPortCapture)
        Me.GroupBox2.Controls.Add(Me.lblPresetName)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.txtMidiSysex)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 96)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(248, 152)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "GuitarPort Preset"
        '
        'btnGuitarPortCapture
        '
        Me.btnGuitarPortCapture.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGuitarPortCapture.Location = New System.Drawing.Point(136, 16)
        Me.btnGuitarPortCapture.Name = "btnGuitarPortCapture"
        Me.btnGuitarPortCapture.Size = New System.Drawing.Size(104, 22)
        Me.btnGuitarPortCapture.TabIndex = 1
        Me.btnGuitarPortCapture.Text = "Current"
        Me.btnGuitarPortCapture.Visible = False
        '
        'lblPresetName
        '
        Me.lblPresetName.Location = New System.Drawing.Point(40, 21)
        Me.lblPresetName.Name = "lblPresetName"
        Me.lblPresetName.Size = New System.Drawing.Size(112, 16)
        Me.lblPresetName.TabIndex = 12
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 16)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Name:"
        '
        'txtMidiSysex
        '
        Me.txtMidiSysex.Location = New System.Drawing.Point(8, 48)
        Me.txtMidiSysex.Multiline = True
        Me.txtMidiSysex.Name = "txtMidiSysex"
        Me.txtMidiSysex.ReadOnly = True
        Me.txtMidiSysex.Size = New System.Drawing.Size(232, 40)
        Me.txtMidiSysex.TabIndex = 2
        Me.txtMidiSysex.TabStop = False
        Me.txtMidiSysex.Text = "Please select a preset in your GuitarPort software to initialize this window."
        '
        'gbController
        '
        Me.gbController.Controls.Add(Me.txtTrigger)
        Me.gbController.Controls.Add(Me.Label5)
        Me.gbController.Controls.Add(Me.Label4)
        Me.gbController.Controls.Add(Me.rbKeyboardControlled)
        Me.gbController.Controls.Add(Me.rbMidiControlled)
        Me.gbController.Location = New System.Drawing.Point(8, 8)
        Me.gbController.Name = "gbController"
        Me.gbController.Size = New System.Drawing.Size(248, 80)
        Me.gbController.TabIndex = 0
        Me.gbController.TabStop = False
        Me.gbController.Text = "Controller"
        '
        'txtTrigger
        '
        Me.txtTrigger.BackColor = System.Drawing.SystemColors.Control
        Me.txtTrigger.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTrigger.Location = New System.Drawing.Point(48, 48)
        Me.txtTrigger.Name = "txtTrigger"
        Me.txtTrigger.ReadOnly = True
        Me.txtTrigger.Size = New System.Drawing.Size(160, 20)
        Me.txtTrigger.TabIndex = 2
        Me.txtTrigger.Text = ""
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 51)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 16)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Trigger:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(32, 16)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Type:"
        '
        'rbKeyboardControlled
        '
        Me.rbKeyboardControlled.AutoCheck = False
        Me.rbKeyboardControlled.Location = New System.Drawing.Point(144, 24)
        Me.rbKeyboardControlled.Name = "rbKeyboardControlled"
        Me.rbKeyboardControlled.Size = New System.Drawing.Size(72, 16)
        Me.rbKeyboardControlled.TabIndex = 1
        Me.rbKeyboardControlled.Text = "Keyboard"
        '
        'rbMidiControlled
        '
        Me.rbMidiControlled.AutoCheck = False
        Me.rbMidiControlled.Location = New System.Drawing.Point(48, 24)
        Me.rbMidiControlled.Name = "rbMidiControlled"
        Me.rbMidiControlled.Size = New System.Drawing.Size(104, 16)
        Me.rbMidiControlled.TabIndex = 0
        Me.rbMidiControlled.Text = "MIDI Controller"
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnAdd.Location = New System.Drawing.Point(99, 255)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 25)
        Me.btnAdd.TabIndex = 2
        Me.btnAdd.Text = "Add"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(181, 255)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'Timer1
        '
        Me.Timer1.Interval = 250
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Info
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblCaptureHint)
        Me.Panel1.Location = New System.Drawing.Point(8, 96)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(232, 48)
        Me.Panel1.TabIndex = 13
        '
        'lblCaptureHint
        '
        Me.lblCaptureHint.Location = New System.Drawing.Point(5, 3)
        Me.lblCaptureHint.Name = "lblCaptureHint"
        Me.lblCaptureHint.Size = New System.Drawing.Size(224, 41)
        Me.lblCaptureHint.TabIndex = 0
        '
        'FrmCapture
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(264, 288)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.gbController)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FrmCapture"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Map New Preset"
        Me.GroupBox2.ResumeLayout(False)
        Me.gbController.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
