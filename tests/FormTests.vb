Imports System.Reflection

Public Class FormTests
    Inherits FormTest

    <Fact>
    Public Sub StartOpensForm1WithItsDefaultGrid()
        ' OnCreateMainForm is protected, so Run calls it, and the MainForm it sets must be the
        ' same My.Forms instance that the fixture already showed.
        Dim app As Object = DPM60_win.My.Application
        Run(app, "OnCreateMainForm")
        Assert.Same(f, app.GetType().GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(app))
        Assert.Equal(1000, f.dgv.RowCount)
        ' Row headers are the three-digit channel number, and channel 0 adds (PRIO).
        Assert.Equal("000(PRIO)", f.dgv.Rows(0).HeaderCell.Value)
        Assert.Equal("001", f.dgv.Rows(1).HeaderCell.Value)
        Assert.Equal("999", f.dgv.Rows(999).HeaderCell.Value)
        For ch = 0 To 999
            Assert.Equal({"", "", "", "", "", "FM", "OFF", " 20.00k"}, Row(ch))
        Next
        ' The title is trimmed because only the name matters here; with a file open it reads
        ' DPM60win, two spaces, then the path in brackets.
        Assert.Equal("DPM60win", f.Text.Trim())
    End Sub

    <Fact>
    Public Sub ChosenPortReachesSerialIOAndSettings()
        f.cmbCom.Items.Add("/dev/ttyTEST")
        ' Selecting the item is enough to set SerialIO.COMM, but the setting is checked only after
        ' OnDeactivate, which the test raises by hand.
        f.cmbCom.SelectedItem = "/dev/ttyTEST"
        Assert.Equal("/dev/ttyTEST", SerialIO.COMM)
        Run(f, "OnDeactivate", EventArgs.Empty)
        Assert.Equal("/dev/ttyTEST", DPM60_win.My.Settings.comm)
    End Sub

    <Fact>
    Public Sub ListCellCommitsTheChoiceWhenItsListCloses()
        ' Closing the mode combo's list must end the edit and commit AM, with no key press or
        ' focus change.
        f.dgv.CurrentCell = f.dgv(Form1.cell.mode, 3)
        f.dgv.BeginEdit(True)
        Dim list = CType(f.dgv.EditingControl, DataGridViewComboBoxEditingControl)
        list.DroppedDown = True
        list.SelectedItem = "AM"
        list.DroppedDown = False
        Assert.False(f.dgv.IsCurrentCellInEditMode)
        Assert.Equal("AM", f.dgv(Form1.cell.mode, 3).Value)
    End Sub

    <Fact>
    Public Sub OpenFillsTheCellsOfItsLines()
        Dim file As String = TempPath(".X100")
        ' CH5_0 and the note line do not match CHnnn_c:value and change nothing; CH005_1 keeps the
        ' colon inside its value, so only the first colon splits a line.
        IO.File.WriteAllLines(file, {"START:X100", "CH005_0:145.500000", "CH005_1:名前:ｱ", "CH005_5:AM", "CH5_0:1", "note", "END:"}, sjis)
        ' A cell the file does not name keeps its value, so this shift is still there after the
        ' open.
        f.dgv(Form1.cell.shift, 5).Value = "-1.000000"
        Assert.Empty(Answering(Sub() f.OpenToolStripMenuItem.PerformClick(), file))
        Assert.Equal({"145.500000", "名前:ｱ", "-1.000000", "", "", "AM", "OFF", " 20.00k"}, Row(5))
        Assert.Equal({"", "", "", "", "", "FM", "OFF", " 20.00k"}, Row(6))
        Assert.Equal("DPM60win  [" & file & "]", f.Text)
    End Sub

    <Fact>
    Public Sub OpenShowsTheErrorOfALineWithoutValueAndKeepsTheGrid()
        Dim file As String = TempPath(".X100")
        ' CH002_0 has no colon; CH001_0 before it stays applied, so lines take effect as they are
        ' read and the error undoes none of them.
        IO.File.WriteAllLines(file, {"CH001_0:145.000000", "CH002_0"}, sjis)
        Dim boxes = Answering(Sub() f.OpenToolStripMenuItem.PerformClick(), file)
        Assert.Equal(1, boxes.Count)
        Assert.True(f.dgv.Visible)
        Assert.Equal("145.000000", f.dgv(0, 1).Value)
        Assert.DoesNotContain(file, f.Text)
    End Sub

    <Fact>
    Public Sub SaveWritesEveryCellInShiftJisAndOpensToTheSameGrid()
        SetRow(7, "430.000000", "テストｱ", "-5", "N1", "E2", "AM", "ON", " 25.00k")
        Dim file As String = TempPath(".X100")
        Assert.Empty(Answering(Sub() f.SaveToolStripMenuItem.PerformClick(), file))
        Dim lines As String() = IO.File.ReadAllLines(file, sjis)
        Assert.Equal(8002, lines.Length)
        Assert.Equal("START:X100", lines(0))
        Assert.Equal("CH000_0:", lines(1))
        Assert.Equal("CH007_1:テストｱ", lines(1 + 7 * 8 + 1))
        Assert.Equal("CH999_7: 20.00k", lines(8000))
        Assert.Equal("END:", lines(8001))
        ' Comparing bytes checks the Shift JIS encoding and a CRLF after every line, the last one
        ' included.
        Assert.Equal(sjis.GetBytes(String.Join(vbCrLf, lines) & vbCrLf), IO.File.ReadAllBytes(file))

        Dim saved = Enumerable.Range(0, 1000).Select(AddressOf Row).ToArray()
        ' Closing disposes the default instance, so ShowForm1 gives a fresh grid; equal rows prove
        ' that the saved file reads back unchanged.
        f.Close()
        f = ShowForm1()
        Assert.Empty(Answering(Sub() f.OpenToolStripMenuItem.PerformClick(), file))
        Assert.Equal(saved, Enumerable.Range(0, 1000).Select(AddressOf Row).ToArray())
    End Sub

    <Fact>
    Public Sub SelectModelOkSetsTheCheckedModelAndCloses()
        Dim m As Model = DPM60_win.My.Forms.Model
        Dim stayedOpen As Boolean
        AddHandler m.Shown,
            Sub()
                ' This first OK comes before the handler checks a model, and it must leave the
                ' dialog open.
                m.btOK.PerformClick()
                stayedOpen = m.Visible
                m.rdoModelBU70D.Checked = True
                m.btOK.PerformClick()
            End Sub
        Module1.strModel = "none"
        Run(f, "HelpToolStripMenuItem1_Click", f, EventArgs.Empty)
        Assert.True(stayedOpen)
        Assert.Equal("DJ-BU70D", Module1.strModel)
        Assert.False(m.Visible)
    End Sub
End Class
