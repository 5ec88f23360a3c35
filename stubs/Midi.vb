' Stand-in for the Multimedia.Midi library and the MIDI devices it reaches, which can't be had here.
' Each port is a file: MIDI_PORTS_DIR (else "midi" under the current directory) holds in/ and out/,
' and each file there is one input or output device named after the file. A message is one line of
' hex bytes separated by spaces, e.g. "C0 05" or "F0 00 01 0C ... F7".
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Threading

Namespace Multimedia.Midi

    Public Enum ChannelCommand
        NoteOff = &H80
        NoteOn = &H90
        PolyPressure = &HA0
        Controller = &HB0
        ProgramChange = &HC0
        ChannelPressure = &HD0
        PitchWheel = &HE0
    End Enum

    Public Enum SysExType
        Start = &HF0
    End Enum

    Public Structure MidiInCaps
        Public name As Byte()
    End Structure

    Public Structure MidiOutCaps
        Public name As Byte()
    End Structure

    Public Class SysExMessage
        Private ReadOnly Data As Byte()

        Public Sub New(ByVal Type As SysExType, ByVal Bytes As Byte())
            Data = Bytes
        End Sub

        Public ReadOnly Property Length() As Integer
            Get
                Return Data.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Byte
            Get
                Return Data(Index)
            End Get
        End Property
    End Class

    Public Class ChannelMessage
        Public Property Command As ChannelCommand
        Public Property MidiChannel As Integer
        Public Property Data1 As Integer
        Public Property Data2 As Integer
    End Class

    Public Class ChannelMessageEventArgs
        Inherits EventArgs
        Public Property Message As ChannelMessage
    End Class

    Public Class SysExEventArgs
        Inherits EventArgs
        Public Property Message As SysExMessage
    End Class

    Friend Module Ports
        ''' <summary>The port files of "in" or "out", in ordinal order of their names.</summary>
        Function Files(ByVal Kind As String) As String()
            Dim Folder As String = Environment.GetEnvironmentVariable("MIDI_PORTS_DIR")
            If String.IsNullOrEmpty(Folder) Then Folder = Path.Combine(Environment.CurrentDirectory, "midi")
            Folder = Path.Combine(Folder, Kind)
            If Not Directory.Exists(Folder) Then Return New String() {}
            Dim Result As String() = Directory.GetFiles(Folder)
            Array.Sort(Result, StringComparer.Ordinal)
            Return Result
        End Function

        ''' <summary>The device name as bytes, zero-padded to 32.</summary>
        Function Name(ByVal PortFile As String) As Byte()
            Dim Result As Byte() = Encoding.ASCII.GetBytes(Path.GetFileName(PortFile))
            ReDim Preserve Result(31)
            Return Result
        End Function
    End Module

    ''' <summary>What both kinds of device share: the port file that is open, or Nothing.</summary>
    Public MustInherit Class Device
        Inherits Component

        Protected PortFile As String

        Protected Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        Public ReadOnly Property IsOpen() As Boolean
            Get
                Return PortFile IsNot Nothing
            End Get
        End Property
    End Class

    Public Class InputDevice
        Inherits Device

        Private Position As Long
        Private Reader As Thread

        Public Event ChannelMessageReceived As EventHandler(Of ChannelMessageEventArgs)
        Public Event SysExReceived As EventHandler(Of SysExEventArgs)

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Public Shared ReadOnly Property DeviceCount() As Integer
            Get
                Return Ports.Files("in").Length
            End Get
        End Property

        Public Shared Function GetCapabilities(ByVal Index As Integer) As MidiInCaps
            Return New MidiInCaps With {.name = Ports.Name(Ports.Files("in")(Index))}
        End Function

        ''' <summary>Only lines appended after the open are read.</summary>
        Public Sub Open(ByVal Index As Integer)
            Close()
            PortFile = Ports.Files("in")(Index)
            Position = New FileInfo(PortFile).Length
        End Sub

        Public Sub Start()
            If Reader IsNot Nothing Then Exit Sub
            Dim Context As SynchronizationContext = SynchronizationContext.Current
            Reader = New Thread(Sub() Listen(Context))
            Reader.IsBackground = True
            Reader.Start()
        End Sub

        Public Sub [Stop]()
            Reader = Nothing
        End Sub

        Public Sub Close()
            [Stop]()
            PortFile = Nothing
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Close()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>Polls the port file for whole new lines until this thread is no longer the reader.</summary>
        Private Sub Listen(ByVal Context As SynchronizationContext)
            Dim Pos As Long = Position
            Dim File As String = PortFile
            Do While Reader Is Thread.CurrentThread
                Try
                    Using Stream As New FileStream(File, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                        Stream.Position = Pos
                        Dim Text As String = New StreamReader(Stream, Encoding.ASCII).ReadToEnd()
                        Dim LastEnd As Integer = Text.LastIndexOf(vbLf)
                        Pos += LastEnd + 1
                        For Each Line As String In Text.Substring(0, LastEnd + 1).Split(CChar(vbLf))
                            Dim Bytes As Byte() = Parse(Line)
                            If Bytes Is Nothing Then Continue For
                            If Context Is Nothing Then Raise(Bytes) Else Context.Post(AddressOf Raise, Bytes)
                        Next
                    End Using
                Catch ex As IOException
                End Try
                Position = Pos
                Thread.Sleep(20)
            Loop
        End Sub

        ''' <summary>The line's bytes, or Nothing for an empty line or one that is not hex.</summary>
        Private Shared Function Parse(ByVal Line As String) As Byte()
            Dim Tokens As String() = Line.Split(New Char() {" "c, CChar(vbTab), CChar(vbCr)}, StringSplitOptions.RemoveEmptyEntries)
            If Tokens.Length = 0 Then Return Nothing
            Try
                Return Array.ConvertAll(Tokens, Function(Token) Convert.ToByte(Token, 16))
            Catch ex As Exception When TypeOf ex Is FormatException Or TypeOf ex Is OverflowException
                Return Nothing
            End Try
        End Function

        Private Sub Raise(ByVal State As Object)
            Dim Bytes As Byte() = State
            If Bytes(0) = &HF0 Then
                RaiseEvent SysExReceived(Me, New SysExEventArgs With {.Message = New SysExMessage(SysExType.Start, Bytes)})
            Else
                Dim Message As New ChannelMessage With {.Command = Bytes(0) And &HF0, .MidiChannel = Bytes(0) And &HF}
                If Bytes.Length > 1 Then Message.Data1 = Bytes(1)
                If Bytes.Length > 2 Then Message.Data2 = Bytes(2)
                RaiseEvent ChannelMessageReceived(Me, New ChannelMessageEventArgs With {.Message = Message})
            End If
        End Sub
    End Class

    Public Class OutputDevice
        Inherits Device

        ''' <summary>
        ''' This stub stores the value but never reads it, so every write starts with its status
        ''' byte. The library's output device instead leaves out a status byte that repeats the
        ''' previous one while running status is enabled.
        ''' </summary>
        Public Property RunningStatusEnabled As Boolean

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Public Shared ReadOnly Property DeviceCount() As Integer
            Get
                Return Ports.Files("out").Length
            End Get
        End Property

        Public Shared Function GetCapabilities(ByVal Index As Integer) As MidiOutCaps
            Return New MidiOutCaps With {.name = Ports.Name(Ports.Files("out")(Index))}
        End Function

        Public Sub Open(ByVal Index As Integer)
            PortFile = Ports.Files("out")(Index)
        End Sub

        Public Sub Close()
            PortFile = Nothing
        End Sub

        Public Sub Send(ByVal Message As SysExMessage)
            Dim Bytes(Message.Length - 1) As Byte
            For i As Integer = 0 To Bytes.Length - 1
                Bytes(i) = Message(i)
            Next
            Write(Bytes)
        End Sub

        ''' <summary>Program change and channel pressure carry one data byte, the others two.</summary>
        Public Sub Send(ByVal Message As ChannelMessage)
            Dim Status As Byte = Message.Command Or Message.MidiChannel
            If Message.Command = ChannelCommand.ProgramChange Or Message.Command = ChannelCommand.ChannelPressure Then
                Write(New Byte() {Status, Message.Data1})
            Else
                Write(New Byte() {Status, Message.Data1, Message.Data2})
            End If
        End Sub

        Private Sub Write(ByVal Bytes As Byte())
            File.AppendAllText(PortFile, String.Join(" ", Array.ConvertAll(Bytes, Function(b) b.ToString("X2"))) & vbLf)
        End Sub
    End Class

End Namespace
