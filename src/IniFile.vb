Imports System.IO

''' <summary>
''' Settings file of [Section] lines and Name=Value lines. Section and key names are matched
''' without regard to case, through SectionComparer and KeyComparer.
''' </summary>
Public Class IniFile
    Private Sections As New ArrayList

    ''' <summary>
    ''' Reads the file when it exists. Lines commented out with ";" are kept as commented sections
    ''' and keys when KeepComments is True, so that Save writes them back; otherwise they are dropped.
    ''' </summary>
    Public Sub New(ByVal Filename As String, ByVal KeepComments As Boolean)
        If Not File.Exists(Filename) Then Exit Sub
        Dim CurrentSection As Section = Nothing
        For Each Line As String In File.ReadAllLines(Filename)
            Line = Line.Trim
            Dim IsCommented As Boolean = Line.StartsWith(";")
            If IsCommented Then Line = Line.Substring(1).Trim
            If Line.StartsWith("[") And Line.EndsWith("]") Then
                CurrentSection = New Section(Line.Substring(1, Line.Length - 2), IsCommented)
                If KeepComments Or Not IsCommented Then Sections.Add(CurrentSection)
            ElseIf Line.Contains("=") And Not CurrentSection Is Nothing And (KeepComments Or Not IsCommented) Then
                Dim Parts() As String = Line.Split(New Char() {"="c}, 2)
                CurrentSection.Add(New Key(Parts(0).Trim, Parts(1), IsCommented))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the section unless one with the same name and IsCommented is there already.
    ''' </summary>
    Public Sub AddSection(ByVal SectionName As String, ByVal IsCommented As Boolean)
        Dim NewSection As New Section(SectionName, IsCommented)
        If Not Sections.Contains(NewSection) Then Sections.Add(NewSection)
    End Sub

    Private Function FindSection(ByVal SectionName As String) As Section
        Dim Wanted As New Section(SectionName)
        For Each ASection As Section In Sections
            If Not ASection.IsCommented And New SectionComparer().Compare(ASection, Wanted) = 0 Then Return ASection
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The uncommented key of that name in the uncommented section of that name, or Nothing.
    ''' </summary>
    Public Function GetKey(ByVal KeyName As String, ByVal SectionName As String) As Key
        Dim ASection As Section = FindSection(SectionName)
        If ASection Is Nothing Then Return Nothing
        Dim Wanted As New Key(KeyName, "")
        For Each AKey As Key In ASection
            If Not AKey.IsCommented And New KeyComparer().Compare(AKey, Wanted) = 0 Then Return AKey
        Next
        Return Nothing
    End Function

    Public Sub SetKey(ByVal KeyName As String, ByVal SectionName As String, ByVal Value As String)
        Dim AKey As Key = GetKey(KeyName, SectionName)
        If Not AKey Is Nothing Then
            AKey.Value = Value
        Else
            AddSection(SectionName, False)
            FindSection(SectionName).Add(New Key(KeyName, Value))
        End If
    End Sub

    Public Sub Save(ByVal Filename As String)
        Using Writer As New StreamWriter(Filename)
            For Each ASection As Section In Sections
                Writer.WriteLine(IIf(ASection.IsCommented, ";", "") & "[" & ASection.Name & "]")
                For Each AKey As Key In ASection
                    Writer.WriteLine(IIf(AKey.IsCommented, ";", "") & AKey.Name & "=" & AKey.Value)
                Next
                Writer.WriteLine()
            Next
        End Using
    End Sub
End Class
