''' <summary>
''' Raises KeyPressed with the key's name and virtual-key code, e.g. "A" and 65, for each key
''' pressed while hooked. A system-wide hook needs Windows DLLs, so an application message filter
''' sees the key-down messages of the program's windows instead, and lets them go on.
''' </summary>
Public Class KeyboardHook
    Implements IMessageFilter

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_SYSKEYDOWN As Integer = &H104

    Public Event KeyPressed(ByVal KeyName As String, ByVal vkCode As Integer)

    Public Sub HookKeyboard()
        Application.AddMessageFilter(Me)
    End Sub

    Public Sub UnhookKeyboard()
        Application.RemoveMessageFilter(Me)
    End Sub

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        If m.Msg = WM_KEYDOWN Or m.Msg = WM_SYSKEYDOWN Then
            Dim vkCode As Integer = m.WParam.ToInt32()
            RaiseEvent KeyPressed(CType(vkCode, Keys).ToString(), vkCode)
        End If
        Return False
    End Function
End Class
