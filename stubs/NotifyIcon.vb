' Replacement for a tray icon library (Windows.FormsEx.NotifyIcon and MattGriffith.Interop), which
' can't be had here: it hands the work on to System.Windows.Forms.NotifyIcon.
Imports System.ComponentModel
Imports System.Drawing

Namespace MattGriffith.Interop
    Public Enum BalloonIconStyle
        None = ToolTipIcon.None
        Info = ToolTipIcon.Info
    End Enum
End Namespace

Namespace Windows.FormsEx
    Public Class NotifyIcon
        Inherits Component

        Private ReadOnly Inner As New System.Windows.Forms.NotifyIcon

        Public Event DoubleClick As EventHandler

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
            AddHandler Inner.DoubleClick, Sub(sender, e) RaiseEvent DoubleClick(Me, e)
        End Sub

        Public Property ContextMenu As ContextMenu
            Get
                Return Inner.ContextMenu
            End Get
            Set(ByVal Value As ContextMenu)
                Inner.ContextMenu = Value
            End Set
        End Property

        Public Property Icon As Icon
            Get
                Return Inner.Icon
            End Get
            Set(ByVal Value As Icon)
                Inner.Icon = Value
            End Set
        End Property

        Public Property Text As String
            Get
                Return Inner.Text
            End Get
            Set(ByVal Value As String)
                Inner.Text = Value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Inner.Visible
            End Get
            Set(ByVal Value As Boolean)
                Inner.Visible = Value
            End Set
        End Property

        Public Sub ShowBalloon(ByVal Style As MattGriffith.Interop.BalloonIconStyle, ByVal Text As String, ByVal Title As String)
            Inner.ShowBalloonTip(10000, Title, Text, Style)
        End Sub

        ''' <summary>Hides the window whose handle is given.</summary>
        Public Sub MinimizeToTray(ByVal hWnd As IntPtr)
            Control.FromHandle(hWnd).Hide()
        End Sub

        ''' <summary>Shows the window again in its normal state and activates it.</summary>
        Public Sub RestoreFromTray(ByVal hWnd As IntPtr)
            Dim Window As Form = Control.FromHandle(hWnd)
            Window.Show()
            Window.WindowState = FormWindowState.Normal
            Window.Activate()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
