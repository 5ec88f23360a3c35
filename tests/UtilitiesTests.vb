''' <summary>
''' Each test exercises one helper on its own: sysex hex text, the log file, the mapping row
''' comparer and the INI file. The tests that touch disk use their own temporary file and delete it
''' at the end.
''' </summary>
Public Class UtilitiesTests
    <Fact> Public Sub SysexHexTextRoundTripsAndGivesTheTitle()
        Dim Title As String = ""
        ' HexText drops each byte's leading zero, so the round trip is checked against the
        ' program's own text format.
        Dim Message = Utilities.StringToSysex(Program.HexText("Clean"), Title)
        Assert.Equal("Clean", Title)
        Title = ""
        Assert.Equal(Program.HexText("Clean"), Utilities.SysexToHexString(Message, Title))
        Assert.Equal("Clean", Title)
        Assert.Throws(Of FormatException)(Function() Utilities.StringToSysex("F0  F7"))
    End Sub

    <Fact> Public Sub LogLinesReachTheFileAtOnce()
        Dim FileName As String = Path.GetTempFileName()
        Call New Log(FileName).WriteLine("Started")
        ' FileShare.ReadWrite lets the read succeed while the never-closed Log may still hold the
        ' file, so the line must already be on disk.
        Using Reader As New StreamReader(New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Assert.EndsWith(" Started", Reader.ReadLine())
        End Using
        File.Delete(FileName)
    End Sub

    <Fact> Public Sub MappingRowsSortMidiNumbersInNumericOrder()
        ' A plain text sort would put "MIDI 12" before "MIDI 2".
        Dim Rows = {"MIDI 12", "MIDI C7V1", "A (65)", "MIDI 2"}.Select(Function(t) New ListViewItem(t)).ToArray()
        Array.Sort(Rows, New LVMappingComparer)
        Assert.Equal({"A (65)", "MIDI 2", "MIDI 12", "MIDI C7V1"}, Rows.Select(Function(r) r.Text))
    End Sub

    <Fact> Public Sub IniFileKeepsCommentedLinesAndMatchesNamesWithoutCase()
        Dim FileName As String = Path.GetTempFileName()
        ' Commented lines, including the commented section header, must count as neither keys nor
        ' sections.
        File.WriteAllLines(FileName, {";[Old]", ";Size=1", "[Config]", ";Size=2", "Size=3"})
        Dim Ini As New IniFile(FileName, True)
        Assert.Equal("3", Ini.GetKey("size", "CONFIG").Value)
        Assert.Null(Ini.GetKey("Size", "Old"))
        Assert.Null(Ini.GetKey("Missing", "Config"))
        Ini.SetKey("Size", "Config", "4")
        Ini.SetKey("Place", "New", "5")
        Ini.Save(FileName)
        ' Comments stay in place, each section ends with a blank line, and the new section is
        ' appended last.
        Assert.Equal({";[Old]", ";Size=1", "", "[Config]", ";Size=2", "Size=4", "", "[New]", "Place=5", ""}, File.ReadAllLines(FileName))
        File.Delete(FileName)
    End Sub
End Class
