Imports System.Reflection
Imports System.Text.RegularExpressions

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts FrmMain as the program does, with its MIDI ports as files in a folder of their own,
''' and exits it at the end of a test.
''' </summary>
Public Class Program
    Implements IDisposable

    Public Shared ReadOnly Settings As String = Path.Combine(Application.StartupPath, "Settings.ini")
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public Form As FrmMain

    ''' <summary>Ports such as "in/GuitarPort"; by default GuitarPort In and Out and one controller.</summary>
    Public Sub New(ByVal ParamArray Ports() As String)
        If Ports.Length = 0 Then Ports = {"in/GuitarPort", "out/GuitarPort", "in/Foot Controller"}
        For Each Port As String In Ports
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Folder, Port)))
            File.WriteAllText(Path.Combine(Folder, Port), "")
        Next
        Environment.SetEnvironmentVariable("MIDI_PORTS_DIR", Folder)
        File.Delete(Settings)
    End Sub

    Public Function Start() As FrmMain
        Form = New FrmMain
        Form.Show()
        Application.DoEvents()
        Return Form
    End Function

    ''' <summary>File > Exit, answering No to the unsaved-mapping prompt; frees the single-instance mutex.</summary>
    Public Sub [Exit]()
        If Not Form.IsDisposed Then
            If Form.mnuSaveMapping.Enabled Then Answer(AddressOf Form.mnuExit.PerformClick, Click("No")) Else Form.mnuExit.PerformClick()
        End If
        Dim Mutex As Threading.Mutex = GetType(FrmMain).GetField("instanceUniqueMutex", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
        Mutex.ReleaseMutex()
        Mutex.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then [Exit]()
        File.Delete(Settings)
        Directory.Delete(Folder, True)
    End Sub

    Public Sub Send(ByVal Port As String, ByVal Line As String)
        File.AppendAllText(Path.Combine(Folder, "in", Port), Line & vbLf)
    End Sub

    ''' <summary>The device's software sends a preset dump; waits until it is the current preset.</summary>
    Public Sub SelectPreset(ByVal Name As String)
        Send("GuitarPort", Dump(Name))
        Assert.True(WaitFor(Function() Form.CurrentTitle = Name))
    End Sub

    ''' <summary>The lines written to out/GuitarPort.</summary>
    Public Function Sent() As String()
        Return File.ReadAllLines(Path.Combine(Folder, "out", "GuitarPort"))
    End Function

    Public Function Capture() As FrmCapture
        Return GetType(FrmMain).GetField("CaptureForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    ''' <summary>A key-down message of the form's window, passed through the application's message filters.</summary>
    Public Sub Press(ByVal Key As Keys)
        Dim KeyDown As Message = Message.Create(Form.Handle, &H100, New IntPtr(Key), IntPtr.Zero)
        Dim Filters As Collections.IEnumerable = GetType(Application).GetField("message_filters", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        For Each Filter As IMessageFilter In Filters.Cast(Of IMessageFilter).ToArray()
            Filter.PreFilterMessage(KeyDown)
        Next
    End Sub

    ''' <summary>Writes Settings.ini with these Config lines, e.g. "LastPreset=...".</summary>
    Public Sub Configure(ByVal ParamArray Lines() As String)
        File.WriteAllLines(Settings, {"[Config]"}.Concat(Lines))
    End Sub

    ''' <summary>A mapping file such as SaveMapping writes, one row per {trigger, preset, type}.</summary>
    Public Function Mapping(ByVal ParamArray Rows()() As String) As String
        Dim FileName As String = Path.Combine(Folder, "mapping.xml")
        File.WriteAllText(FileName, "<NewDataSet>" & String.Concat(Rows.Select(Function(Row) _
            "<Mapping><ShortCut>" & Row(0) & "</ShortCut><PresetName>" & Row(1) & "</PresetName><Type>" & Row(2) &
            "</Type><Sysex>" & Dump(Row(1)) & "</Sysex></Mapping>")) & "</NewDataSet>")
        Return FileName
    End Function

    ''' <summary>A preset dump as the device's software sends it: the name in bytes 6 to 29.</summary>
    Public Shared Function Dump(ByVal Name As String) As String
        Dim Bytes As New List(Of String) From {"F0", "00", "01", "0C", "01", "00"}
        Bytes.AddRange(Name.Select(Function(c) AscW(c).ToString("X2")))
        Bytes.AddRange(Enumerable.Repeat("00", 30 - Bytes.Count))
        Bytes.Add("F7")
        Return String.Join(" ", Bytes)
    End Function

    ''' <summary>The same dump as the program writes it in its own hex text (no leading zeros).</summary>
    Public Shared Function HexText(ByVal Name As String) As String
        Return Regex.Replace(Dump(Name), "\b0(?=[0-9A-F]\b)", "")
    End Function

    ''' <summary>Lets the program handle its messages until Condition holds, 5 seconds at most.</summary>
    Public Shared Function WaitFor(ByVal Condition As Func(Of Boolean)) As Boolean
        Dim Deadline As Date = Now.AddSeconds(5)
        Do Until Condition() OrElse Now > Deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return Condition()
    End Function
End Class

''' <summary>Answers the modal windows that an action opens, so that none hangs a test.</summary>
Public Module Modal
    ''' <summary>
    ''' Runs Action; while it runs, the first of Steps is tried every 50 ms and dropped once it
    ''' returns True. After 10 seconds every modal window is cancelled, a message loop that the
    ''' action runs is ended, and the test fails.
    ''' </summary>
    Public Sub Answer(ByVal Action As Action, ByVal ParamArray Steps() As Func(Of Boolean))
        Dim Left As New Queue(Of Func(Of Boolean))(Steps)
        Dim Deadline As Date = Now.AddSeconds(10)
        Dim TimedOut As Boolean
        Using Ticker As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler Ticker.Tick, Sub()
                                        If Left.Count > 0 AndAlso Left.Peek()() Then Left.Dequeue()
                                        If Now > Deadline Then
                                            TimedOut = True
                                            For Each Window As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToArray()
                                                Window.DialogResult = DialogResult.Cancel
                                            Next
                                            Application.ExitThread()
                                        End If
                                    End Sub
            Ticker.Start()
            Action()
        End Using
        Assert.Empty(Left)
        Assert.False(TimedOut)
    End Sub

    ''' <summary>
    ''' Clicks the button with this text in a modal window, once one shows it; with Saying, only in a
    ''' message box whose message holds that text.
    ''' </summary>
    Public Function Click(ByVal Text As String, Optional ByVal Saying As String = "") As Func(Of Boolean)
        Return Function()
                   For Each Window As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToArray()
                       Dim Message As FieldInfo = Window.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                       If Not If(Message Is Nothing, "", Message.GetValue(Window)).Contains(Saying) Then Continue For
                       Dim Found As Button = Buttons(Window).FirstOrDefault(Function(b) b.Text = Text And b.Visible And b.Enabled)
                       If Found IsNot Nothing Then
                           Window.BeginInvoke(New MethodInvoker(AddressOf Found.PerformClick))
                           Return True
                       End If
                   Next
                   Return False
               End Function
    End Function

    Private Function Buttons(ByVal Parent As Control) As IEnumerable(Of Button)
        Return Parent.Controls.OfType(Of Button).Concat(Parent.Controls.Cast(Of Control).SelectMany(AddressOf Buttons))
    End Function

    ''' <summary>Waits until Condition holds.</summary>
    Public Function Until(ByVal Condition As Func(Of Boolean)) As Func(Of Boolean)
        Return Condition
    End Function

    ''' <summary>Does Work once.</summary>
    Public Function Run(ByVal Work As Action) As Func(Of Boolean)
        Return Function()
                   Work()
                   Return True
               End Function
    End Function
End Module
