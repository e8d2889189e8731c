Imports System.IO

Public Class ReceiverTests
    Inherits FormTest

    Private Shared Function Blank() As Byte()
        Return Enumerable.Repeat(CByte(&HFF), &H100000).ToArray()
    End Function

    Private Shared Sub PutChannel(mem As Byte(), ch As Integer, rec As String)
        For i = 0 To rec.Length \ 2 - 1
            ' Channel ch starts at &H20000 + &H80*ch; for example, channel 998 starts at &H3F300.
            mem(&H20000 + &H80 * ch + i) = Convert.ToByte(rec.Substring(i * 2, 2), 16)
        Next
    End Sub

    Private Shared Function Channel(mem As Byte(), ch As Integer) As String
        ' Returns the 128 bytes of a channel as 256 uppercase hex digits, the same form as
        ' RuleTests.Record.
        Return BitConverter.ToString(mem, &H20000 + &H80 * ch, &H80).Replace("-", "")
    End Function

    <Fact>
    Public Sub ReadShowsTheReceiversChannels()
        Dim mem = Blank()
        PutChannel(mem, 1, RuleTests.Record)
        ' A 128-byte record. Its first four bytes read back as 145.000000, and byte 4 is 13, the
        ' 12kIF(W) code. Bytes 7-42 come from Record, and bytes 43-46 give the name call.
        PutChannel(mem, 998, "4086A408" & "130400" & Mid(RuleTests.Record, 15, 72) & "63616C6C" & New String("0"c, 162))
        ' Row 2 has values but channel 2 is blank, so the read must reset the row to defaults.
        SetRow(2, "145.000000", "old", "-5")
        Using New StandIn(mem)
            Assert.Empty(Answering(Sub() f.btRead.PerformClick()))
        End Using
        Assert.Equal(RuleTests.RecordRow, Row(1))
        Assert.Equal({"145.000000", "call", "", "S34.690313", "W135.500000", "12kIF(W)", "OFF", " 10.00k"}, Row(998))
        For Each ch In {0, 2, 997, 999}
            Assert.Equal({"", "", "", "", "", "FM", "OFF", " 20.00k"}, Row(ch))
        Next
    End Sub

    <Fact>
    Public Sub WriteStoresEveryRowKeepsTheOtherBytesAndRestarts()
        ' A full 128-byte record: bytes 4-15 are zero, 16-42 are all 11, 43-75 are zero, 76-126
        ' are all 22, and byte 127 is 33.
        Dim earlier As String = "4086A408" & New String("0"c, 24) & New String("1"c, 54) & New String("0"c, 66) & New String("2"c, 102) & "33"
        Dim mem = Blank()
        PutChannel(mem, 5, earlier)
        PutChannel(mem, 6, earlier)
        SetRow(5, "145.000000", "ABC")
        SetRow(9, "439.123456", "テストｱA", "-5", "S34.690313", "W135.5", "D-STAR", "ON", "  6.25k")
        Using r As New StandIn(mem)
            Assert.Empty(Answering(Sub() f.WriteALLDataToolStripMenuItem.PerformClick()))
            mem = r.Memory()
            ' CRs are dropped so that the check holds for either line ending; RESTART must be the
            ' last command sent.
            Assert.EndsWith("AL~RESTART" & vbLf, r.Log.ToString().Replace(vbCr, ""))
        End Using
        ' Channel 5 equals earlier except in bytes 4-7 (00070000), bytes 43-75 (ABC, then zeros)
        ' and byte 127 (00).
        Assert.Equal("4086A408" & "00070000" & New String("0"c, 16) & New String("1"c, 54) & "414243" & New String("0"c, 60) &
                     New String("2"c, 102) & "00", Channel(mem, 5))
        ' An empty row puts FF in bytes 0-3 only, and the rest of channel 6 keeps its earlier
        ' bytes.
        Assert.Equal("FFFFFFFF" & Mid(earlier, 9), Channel(mem, 6))
        Assert.Equal(RuleTests.Record, Channel(mem, 9))
        Assert.Equal("FFFFFFFF", Channel(mem, 999).Substring(0, 8))
    End Sub

    <Fact>
    Public Sub WriteOfAnInvalidRowStopsBeforeSending()
        SetRow(7, "500.000000")
        Using r As New StandIn()
            Assert.Equal({"ERROR : CH007の1列目"}, Answering(Sub() f.WriteALLDataToolStripMenuItem.PerformClick()))
            ' The pause gives any command the program might send time to reach the log before it
            ' is checked.
            Threading.Thread.Sleep(300)
            Assert.DoesNotContain("AL~", r.Log.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub ReadWithoutAnswerShowsTheErrorAndKeepsTheGrid()
        SetRow(3, "145.000000", "x")
        Using r As New StandIn()
            r.Signal("STOP")
            Assert.Equal({"ERROR"}, Answering(Sub() f.btRead.PerformClick()))
            r.Signal("CONT")
        End Using
        Assert.Equal({"145.000000", "x", "", "", "", "FM", "OFF", " 20.00k"}, Row(3))
        Assert.True(f.btRead.Enabled)
    End Sub

    ' S3 records of 32 data bytes from adr, with their checksums.
    Private Shared Function S3File(adr As Integer, data As Byte()) As String
        Dim path As String = TempPath(".mot")
        Dim lines As New List(Of String)
        For i = 0 To data.Length - 1 Step 32
            ' The address comes first, big-endian, made by reversing the little-endian bytes from
            ' GetBytes.
            Dim rec As Byte() = BitConverter.GetBytes(adr + i).Reverse().Concat(data.Skip(i).Take(32)).ToArray()
            ' The count covers address, data and checksum: 4 + 32 + 1 = 37 for a full record, and
            ' 7 for two data bytes.
            rec = {CByte(rec.Length + 1)}.Concat(rec).ToArray()
            ' The checksum is the low byte of the one's complement of the sum of the count,
            ' address and data bytes.
            lines.Add("S3" & BitConverter.ToString(rec).Replace("-", "") & (Not rec.Sum(Function(b) CInt(b)) And &HFF).ToString("X2"))
        Next
        File.WriteAllLines(path, lines)
        Return path
    End Function

    <Fact>
    Public Sub FlashWritesTheFileIntoTheReceiversFlash()
        Dim data As Byte() = Enumerable.Range(0, 2400).Select(Function(i) CByte(i * 7 Mod 251)).ToArray()
        Dim cpu As New RX113_CPU()
        Assert.True(cpu.OpenBinFile(S3File(&HFFFC0300, data)))
        ' Data given at &HFFFC0300 is held under &HC0300, which is the range GetCS sums over here.
        Assert.Equal(data.Sum(Function(b) CLng(b)), cpu.GetCS(&HC0300, &HC0300 + data.Length - 1))
        Dim expected As Byte() = Blank().Take(&H80000).ToArray()
        data.CopyTo(expected, &H40300)
        Dim mem = Blank()
        ' The program writes nothing here; expecting FF at this byte shows that the block erase
        ' ran.
        mem(&HF0000) = 0
        Using r As New StandIn(mem)
            Assert.True(cpu.FlashMacro(False, New TextBox(), New ProgressBar()))
            Assert.Equal(expected, r.Memory().Skip(&H80000))
        End Using
    End Sub

    <Fact>
    Public Sub FlashFailsWhenTheReceiverStopsAnswering()
        Dim cpu As New RX113_CPU()
        Assert.True(cpu.OpenBinFile(S3File(&HFFFC0300, {1, 2})))
        Dim rcv(3) As Byte
        Using r As New StandIn()
            r.Signal("STOP")
            Assert.False(SerialIO.SioSendBinData(New Byte(1031) {}, rcv, 1032, 4, 100))
            Assert.False(CBool(Run(cpu, "FlashProgram", New TextBox(), New ProgressBar())))
            r.Signal("CONT")
        End Using
    End Sub

    <Fact>
    Public Sub OpenBinFileRefusesALineThatIsNotARecord()
        Dim cpu As New RX113_CPU()
        ' A good load comes first, so the failed load below is seen to clear it: byte &HC0000 goes
        ' back to FF.
        Assert.True(cpu.OpenBinFile(S3File(&HC0000, {1, 2})))
        Dim path As String = TempPath(".mot")
        File.WriteAllLines(path, {"S00600004844521B", "; comment"})
        Assert.False(cpu.OpenBinFile(path))
        Assert.False(cpu.MOT_LOADED)
        Assert.Equal(&HFF, cpu(&HC0000))
    End Sub
End Class
