' Provides helpers for a MIDI remote: converting SysEx messages to and from space-separated hex
' text while collecting a title from the bytes at positions 6 through 29. It also holds IComparer
' classes for sorting sections, keys and list items, the Section and Key records with value
' equality, and a timestamped log writer. The two SysEx functions use the same text format, so
' output of SysexToHexString parses back through StringToSysex. The comparers read Name or Text
' through late binding.
Imports System.IO
Imports System.Resources
Imports System.Windows.Forms
Imports Microsoft.Win32


Public Class Utilities
    Public Const APP_NAME_VERSION As String = "GuitarPort Remote v1.0"
    Public Const APP_NAME As String = "GuitarPort Remote"

    ''' <summary>
    ''' Hex() adds no zero padding, so byte 10 becomes "A" and byte 127 becomes "7F". Nonzero bytes
    ''' at positions 6 through 29 (at most 24 characters) are appended to Titre, which is never
    ''' cleared, so the caller supplies its starting value.
    ''' </summary>
    Public Shared Function SysexToHexString(ByVal SysexMessage As Multimedia.Midi.SysExMessage, ByRef Titre As String) As String
        Dim i As Integer, CurByte As Byte
        Dim HexString As String

        For i = 0 To SysexMessage.Length - 1
            CurByte = SysexMessage.Item(i)
            ' HexString starts as Nothing, which &= treats as an empty string.
            HexString &= Hex(CurByte) & " "

            If i > 5 And i < 30 Then
                If CurByte > 0 Then Titre &= Chr(CurByte)
            End If
        Next

        ' Trim drops the space left after the last byte.
        Return HexString.Trim
    End Function

    ''' <summary>
    ''' A double or trailing space produces an empty token, and Byte.Parse throws on it. The title
    ''' is collected only when Titre is passed as a non-Nothing string.
    ''' </summary>
    Public Shared Function StringToSysex(ByVal StringSysex As String, Optional ByRef Titre As String = Nothing) As Multimedia.Midi.SysExMessage
        'Cut the string using the " " char as separator
        Dim VarArray As String() = StringSysex.Split(New Char() {" "c})
        Dim i As Integer
        Dim SysexBytes As Byte()

        ReDim SysexBytes(VarArray.Length - 1)

        For i = 0 To VarArray.Length - 1
            SysexBytes(i) = Byte.Parse(VarArray(i), Globalization.NumberStyles.HexNumber)

            If Not Titre Is Nothing Then
                If i > 5 And i < 30 Then
                    If SysexBytes(i) > 0 Then Titre &= Chr(SysexBytes(i))
                End If
            End If
        Next

        ' The whole parsed array becomes the message body, typed as SysExType.Start.
        Return New Multimedia.Midi.SysExMessage(Multimedia.Midi.SysExType.Start, SysexBytes)
    End Function

End Class

Public Class SectionComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' Name is read late-bound, so both objects must expose it at run time. LCase makes the
        ' ordering case-insensitive.
        Dim xImage As String = LCase(x.Name)
        Dim yImage As String = LCase(y.Name)

        Return xImage.CompareTo(yImage)
    End Function
End Class

Public Class Section
    Inherits ArrayList
    Public Name As String
    Public IsCommented As Boolean

    Public Sub New(ByVal SectionName As String, Optional ByVal SectionIsCommented As Boolean = False)
        Name = SectionName
        IsCommented = SectionIsCommented
    End Sub

    Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim Target As Section

        If obj Is Nothing Then Return False
        If Not Me.GetType Is obj.GetType Then Return False

        Target = CType(obj, Section)
        ' Unlike SectionComparer, this name match is case-sensitive, and the list contents are
        ' ignored.
        Equals = (Me.Name = Target.Name And Me.IsCommented = Target.IsCommented)
    End Function

    Overrides Function GetHashcode() As Integer
        ' Hashing only Name keeps equal sections hashing alike. A Nothing Name throws here.
        Return Name.GetHashCode()
    End Function

End Class

Public Class Log
    Dim sr As StreamWriter

    Public Sub New(ByVal Filename As String)
        sr = New StreamWriter(Filename)
        ' Each line reaches the file at once, so none is lost when the program ends.
        sr.AutoFlush = True
    End Sub

    Public Sub WriteLine(ByVal Text As String)
        ' A line reads like "2024-01-31 14:05:09 text".
        sr.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & " " & Text)
    End Sub

End Class

Public Class LVMappingComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim xImage As String = CStr(x.Text)
        Dim yImage As String = CStr(y.Text)

        'If both the items begin with "MIDI" AND are composed of an integer
        'compare them inmediately
        If xImage.StartsWith("MIDI") And yImage.StartsWith("MIDI") Then
            ' For "MIDI 9" and "MIDI 10" the numbers 9 and 10 compare numerically, so 9 sorts
            ' first, whereas string order would put "10" first. If either remainder is not
            ' numeric, the stripped strings are compared instead.
            xImage = xImage.Replace("MIDI ", "")
            yImage = yImage.Replace("MIDI ", "")

            If IsNumeric(xImage) Then
                Dim xInt As Integer = CType(xImage, Integer)

                If IsNumeric(yImage) Then
                    Dim yInt As Integer = CType(yImage, Integer)

                    Return xInt.CompareTo(yInt)
                End If
            End If
        End If

        'Default. Compare as strings (everything else goes here)
        Return xImage.CompareTo(yImage)
    End Function
End Class

Public Class KeyComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' Same case-insensitive late-bound Name ordering as SectionComparer, so Value is ignored.
        Dim xImage As String = LCase(x.Name)
        Dim yImage As String = LCase(y.Name)

        Return xImage.CompareTo(yImage)
    End Function
End Class

Public Class Key
    Public Name As String
    Public Value As String
    Public IsCommented As Boolean

    Public Sub New(ByVal KeyName As String, ByVal KeyValue As String, Optional ByVal KeyIsCommented As Boolean = False)
        Name = KeyName
        Value = KeyValue
        IsCommented = KeyIsCommented
    End Sub

    Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim Target As Key

        If obj Is Nothing Then Return False
        If Not Me.GetType Is obj.GetType Then Return False

        Target = CType(obj, Key)
        Equals = (Me.Name = Target.Name And Me.Value = Target.Value And Me.IsCommented = Target.IsCommented)
    End Function

    Overrides Function GetHashCode() As Integer
        Dim LocalString As String

        ' CType of True to Integer gives -1, so Name "Volume", Value "5", commented yields
        ' "Volume5-1". This matches the fields Equals compares.
        LocalString = Me.Name & Me.Value & CStr(CType(Me.IsCommented, Integer))

        Return LocalString.GetHashCode()
    End Function

End Class
