''' <summary>
''' Shows how many messages came in on a MIDI In port and the last one. FrmMain sets the title and
''' both values.
''' </summary>
Public Class FrmStatus
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    ''' <summary>
    ''' lblNbMessages and txtLastMessage start empty; the text box is read-only and scrolls
    ''' vertically, so a long last message can be read but not edited.
    ''' </summary>
    Friend WithEvents lblNbMessages As System.Windows.Forms.Label
    Friend WithEvents txtLastMessage As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblNbMessages = New System.Windows.Forms.Label
        Me.txtLastMessage = New System.Windows.Forms.TextBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Size = New System.Drawing.Size(112, 16)
        Me.Label1.Text = "Messages received:"
        '
        'lblNbMessages
        '
        Me.lblNbMessages.Location = New System.Drawing.Point(120, 8)
        Me.lblNbMessages.Size = New System.Drawing.Size(136, 16)
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 32)
        Me.Label2.Size = New System.Drawing.Size(112, 16)
        Me.Label2.Text = "Last message:"
        '
        'txtLastMessage
        '
        Me.txtLastMessage.Location = New System.Drawing.Point(8, 48)
        Me.txtLastMessage.Multiline = True
        Me.txtLastMessage.ReadOnly = True
        Me.txtLastMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLastMessage.Size = New System.Drawing.Size(248, 96)
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnClose.Location = New System.Drawing.Point(181, 152)
        Me.btnClose.Size = New System.Drawing.Size(75, 25)
        Me.btnClose.Text = "Close"
        '
        'FrmStatus
        '
        Me.AcceptButton = Me.btnClose
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(264, 184)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblNbMessages)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtLastMessage)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
    End Sub

End Class
