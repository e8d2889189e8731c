Imports System.Reflection

Public Class RuleTests
    Inherits FormTest

    ' 439.123456 MHz, "テストｱA", offset -5 MHz, S34.690313 W135.5, D-STAR, ON, 6.25k
    Friend Const Record As String = "007E2C1A0E020101F7AAEEFD206FECF7000000000000000000000000000000000000000000000000000000836583588367B141000000000000000000000000000000000000000000C0B4B3FF000000000000E4000000E400000000000000000000000180018001800180010000800100008001000080000080008000807B1700"
    ''' <summary>
    ''' These are the cells as ExpandCh shows them; the offset and longitude typed as -5 and W135.5
    ''' come back with six decimals.
    ''' </summary>
    Friend Shared ReadOnly RecordRow As String() = {"439.123456", "テストｱA", "-5.000000", "S34.690313", "W135.500000", "D-STAR", "ON", "  6.25k"}

    Private Function MakeChData(ch As Integer) As String
        ' MakeChData returns the record as hex, EMPTY:nnn for a blank frequency, or NG:nnn_c
        ' naming a bad column c.
        Return Run(f, "MakeChData", ch)
    End Function

    Private Sub ExpandCh(ch As Integer, rec As String)
        ' ExpandCh takes only a channel and reads strCh(ch), so the record is put there first
        ' through reflection.
        CType(GetType(Form1).GetField("strCh", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), String())(ch) = rec
        Run(f, "ExpandCh", ch)
    End Sub

    <Fact>
    Public Sub MakeChDataBuildsTheRecordThatExpandChShowsAgain()
        SetRow(1, "439.123456", "テストｱA", "-5", "S34.690313", "W135.5", "D-STAR", "ON", "  6.25k")
        ' Encoding then expanding gives back RecordRow, so the two methods agree both ways.
        Assert.Equal(Record, MakeChData(1))
        ExpandCh(2, Record)
        Assert.Equal(RecordRow, Row(2))
    End Sub

    <Fact>
    Public Sub MakeChDataGivesEmptyForABlankFrequency()
        SetRow(4, "", "x", "bad", "bad")
        Assert.Equal("EMPTY:004", MakeChData(4))
    End Sub

    <Theory>
    <InlineData(0, "76.000000")>
    <InlineData(0, "1234.5")>
    <InlineData(2, "99.5")>
    <InlineData(2, "5MHz")>
    <InlineData(3, "N91")>
    <InlineData(4, "E1E")>
    <InlineData(5, "USB")>
    <InlineData(6, "YES")>
    <InlineData(7, "7k")>
    Public Sub MakeChDataNamesTheInvalidColumn(col As Integer, value As String)
        ' The base row is valid, so the one cell replaced next is the only cause of NG; the
        ' channel appears with three digits.
        SetRow(12, "145.000000", "", "", "N1", "E1")
        f.dgv(col, 12).Value = value
        Assert.Equal("NG:012_" & col, MakeChData(12))
    End Sub

    <Fact>
    Public Sub PositionIsStoredOnlyWithBothCellsAndZeroStaysZero()
        SetRow(14, "145.000000", "", "", "N1", "")
        ' Characters 15-16 (byte 7) stay 00 when only the latitude is given; with both cells, even
        ' zeros, they become 01 and the next eight bytes are zero.
        Assert.Equal("00", Mid(MakeChData(14), 15, 2))
        SetRow(14, "145.000000", "", "", "0.", "0")
        Dim rec As String = MakeChData(14)
        Assert.Equal("010000000000000000", Mid(rec, 15, 18))
        ExpandCh(15, rec)
        Assert.Equal({"0.000000", "0.000000"}, Row(15).Skip(3).Take(2))
    End Sub

    <Theory>
    <InlineData("DMR", "06")>
    <InlineData("D-STAR", "0E")>
    <InlineData("ACARS", "11")>
    <InlineData("12kIF(W)", "13")>
    <InlineData("12kIF(N)", "14")>
    Public Sub ModesMapToTheirCodesAndBack(mode As String, code As String)
        SetRow(20, "145.000000", "", "", "", "", mode)
        Dim rec As String = MakeChData(20)
        ' Characters 9-10 of the hex are byte 4 of the record, where the mode code sits.
        Assert.Equal(code, Mid(rec, 9, 2))
        ExpandCh(21, rec)
        Assert.Equal(mode, f.dgv(Form1.cell.mode, 21).Value)
    End Sub

    <Fact>
    Public Sub ExpandChFallsBackToDefaults()
        ' A record whose first four bytes are replaced expands to a fully default row, as a blank
        ' channel does.
        ExpandCh(30, "00E1F505" & Mid(Record, 9))
        Assert.Equal({"", "", "", "", "", "FM", "OFF", " 20.00k"}, Row(30))
        ' Replacing bytes 4-6 resets the mode, the seventh column and the step, while the
        ' frequency, name, offset and position still come from the record.
        ExpandCh(31, Left(Record, 8) & "120E02" & Mid(Record, 15))
        Assert.Equal({"439.123456", "テストｱA", "-5.000000", "S34.690313", "W135.500000", "FM", "OFF", " 20.00k"}, Row(31))
    End Sub

    <Theory>
    <InlineData(29999999, 1)> <InlineData(30000000, 0)> <InlineData(75999999, 0)> <InlineData(76000000, 1)>
    <InlineData(108000000, 1)> <InlineData(108000001, 0)> <InlineData(253799999, 0)> <InlineData(253800000, 1)>
    <InlineData(254999999, 1)> <InlineData(255000000, 0)> <InlineData(261999999, 0)> <InlineData(262000000, 1)>
    <InlineData(265999999, 1)> <InlineData(266000000, 0)> <InlineData(270999999, 0)> <InlineData(271000000, 1)>
    <InlineData(274999999, 1)> <InlineData(275000000, 0)> <InlineData(380199999, 0)> <InlineData(380200000, 1)>
    <InlineData(381324999, 1)> <InlineData(381325000, 0)> <InlineData(411999999, 0)> <InlineData(412000000, 1)>
    <InlineData(414399999, 1)> <InlineData(414400000, 0)> <InlineData(470000000, 0)> <InlineData(470000001, 1)>
    Public Sub CheckFreqRangeAtTheBandEdges(freq As Integer, expected As Integer)
        ' The result is 0 inside a band and 1 outside it. The accepted ranges are
        ' 30000000-75999999, 108000001-253799999, 255000000-261999999, 266000000-270999999,
        ' 275000000-380199999, 381325000-411999999 and 414400000-470000000.
        Assert.Equal(expected, Run(f, "CheckFreqRange", freq))
    End Sub
End Class
