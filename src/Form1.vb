' Edits a 1000-channel memory table in a DataGridView and moves it to and from a radio over a
' serial link through SerialIO, or to and from a Shift-JIS text file. Each channel is kept as a
' record in hex text: ExpandCh decodes a record into a grid row, and MakeChData encodes a row back
' into a record, starting from a copy of the default record strChDef. Reading fetches two records
' per request and decodes both. Writing first encodes and checks every row, stopping at the first
' bad cell; only then does it send each record, merging in the bytes the grid does not edit from
' the radio's current copy. Multi-byte numbers are little-endian 32-bit values, and the grid shows
' them divided by 1,000,000.
Imports System.Text

Public Class Form1
    Private Const SETMODE_CONTROL_LAYOUT_PARAM As Integer = 40

    Private TITLE_FILE_NAME As String
    Private strRx As String
    Private strMode(12) As String
    ''' <summary>
    ''' Raw hex record for each channel 0 to 999. InitChData and btRead_Click fill it and ExpandCh
    ''' decodes it. Writing builds fresh records with MakeChData and does not update this array.
    ''' </summary>
    Private strCh(999) As String
    ''' <summary>
    ''' Template record. MakeChData overwrites its fields on a copy. ExpandCh uses its mode, step
    ''' and offset-switch bytes whenever a record's own byte is out of range.
    ''' </summary>
    Private Const strChDef As String = "FFFFFFFF000700000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000E4000000E400000000000000000000000180018001800180010000800100008001000080000080008000807B1700"

    ''' <summary>
    ''' The position of each item is the number stored in the record (after the mode remapping in
    ''' MakeChData and ExpandCh) and also the order of the grid's combo items. Reordering any of
    ''' these arrays changes the encoded values.
    ''' </summary>
    Public arMode As Array
    Public arStep As Array
    Public arOffOn As Array

    ''' <summary>
    ''' Used directly as grid column indexes, so the values must match the grid's column order. The
    ''' NG codes from MakeChData carry these numbers as their column part.
    ''' </summary>
    Public Enum cell As Integer
        freq = 0
        name = 1
        shift = 2
        lat = 3
        lon = 4
        mode = 5
        offsetStep = 6
        fStep = 7
    End Enum


    Public Sub New()
        arMode = New String() {"FM", "NFM", "AM", "NAM", "T98", "T102/B54", "DMR", "D-STAR", "C4FM(DN)", "AIS", "ACARS", "12kIF(W)", "12kIF(N)"}
        arStep = New String() {"  1.00k", "  5.00k", "  6.25k", "  8.33k", " 10.00k", " 12.50k", " 15.00k", " 20.00k", " 25.00k", " 30.00k", " 50.00k", "100.00k", "125.00k", "200.00k"}
        arOffOn = New String() {"OFF", "ON"}
        InitializeComponent()

    End Sub

    Private Sub Form1_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        ' Remembers the chosen serial port in the settings each time the form loses activation.
        My.Settings.comm = cmbCom.SelectedItem
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim strName As String
        For Each strName In My.Computer.Ports.SerialPortNames
            cmbCom.Items.Add(strName)
        Next
        If cmbCom.Items.Count > 0 Then
            cmbCom.SelectedIndex = 0
        End If
        ' The first listed port is selected by default, and the saved port replaces it when that
        ' port is listed.
        cmbCom.SelectedItem = My.Settings.comm
        SerialIO.COMM = cmbCom.SelectedItem

        dgv.TopLeftHeaderCell.Value = "CH"
        dgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        dgv.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        For Each strName In arMode
            mode.Items.Add(strName)
        Next

        For Each strName In arStep
            fStep.Items.Add(strName)
        Next

        For Each strName In arOffOn
            offsetStep.Items.Add(strName)
        Next

        Dim i As Integer
        dgv.Rows.Clear()
        ' Builds all 1000 rows up front with three-digit headers (e.g. 7 -> "007"). Each row is
        ' decoded from the default record, whose frequency field lies outside every band, so the
        ' row starts blank apart from mode, step and offset switch.
        For i = 0 To 999
            dgv.Rows.Add()
            dgv.Rows(i).HeaderCell.Value = i.ToString("D3")
            InitChData(i)
        Next

        dgv.Rows(0).HeaderCell.Value = "000(PRIO)"


        TabControl1.Height = 620
        cmbCom.Left = TabControl1.Left + TabControl1.Width + 10
        cmbCom.Top = 153
        btRead.Left = cmbCom.Left
        btRead.Top = 179

        btWrite.Left = cmbCom.Left


        Me.Width = TabControl1.Width + 120
        Me.Height = 715

        pbar.Width = TabControl1.Width - (pbar.Left - TabControl1.Left) - 100

        TabControl1.SelectedIndex = 0

        TITLE_FILE_NAME = ""
        SetTitleBar()

    End Sub

    Private Sub dgv_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles dgv.CellPainting
    End Sub
    Private Sub InitChData(ch As Integer)
        strCh(ch) = strChDef
        ExpandCh(ch)
    End Sub
    Private Sub SetControl(val As Boolean)
        WriteToolStripMenuItem.Enabled = val
        FileToolStripMenuItem.Enabled = val

        btRead.Enabled = val


        TabControl1.Enabled = val
        cmbCom.Enabled = val
    End Sub
    Private Function MakeChAdr(baseAdr As Long, ch As Integer) As String
        Dim tmp As String
        ' Address of a channel whose slots are 0x20 apart, padded to at least four hex digits;
        ' e.g. base &H100 and ch 3 give &H160 -> "0160".
        tmp = Hex(baseAdr + &H20 * ch)
        Do While tmp.Length < 4
            tmp = "0" & tmp
        Loop

        Return (tmp)
    End Function
    Private Sub btRead_Click(sender As Object, e As EventArgs) Handles btRead.Click


        Dim st As String
        Dim ch As Integer
        Dim chdata As String

        SetControl(False)

        'RXチェック(反応があればRXからデータを取得)
        st = SerialIO.SioSendData("AL~DJ-X100", 200)
        ' The handshake must reply exactly "OK". Nothing or anything else aborts before any
        ' channel is read.
        If String.IsNullOrEmpty(st) Then
            GoTo ERROR_EXIT
        ElseIf st <> "OK" Then
            GoTo ERROR_EXIT

        End If

        pbar.Value = 0
        ' Each loop pass adds a net 2, and there are 500 passes, so the final value is 1000. The
        ' extra 1 in the maximum keeps the temporary +3 legal on the last pass (998+3 = 1001).
        pbar.Maximum = 1000 + 1
        pbar.Visible = True


        ' Channel records are 0x80 bytes apart from &H20000 (131072); e.g. ch 2 gives
        ' "AL~F20100M". Because one reply carries two records, ch steps by 2.
        For ch = 0 To 999 Step 2
            chdata = "AL~F" & Hex(131072 + &H80 * ch) & "M"
            st = SerialIO.SioSendData(chdata, 200)
            ' A good reply is 0x200 hex characters: the first 0x100 is channel ch and the second
            ' is ch+1. Any other length ends the loop early with no message, and the channels
            ' already read keep their new values.
            If st.Length = &H200 Then
                strCh(ch) = Mid(st, 1, &H100)
                ExpandCh(ch)

                strCh(ch + 1) = Mid(st, &H101, &H100)
                ExpandCh(ch + 1)

            Else
                Exit For
            End If
            ' Pauses 100 ms whenever ch is a multiple of 50, which happens 20 times over the whole
            ' read.
            If (ch Mod 50) = 0 Then
                Threading.Thread.Sleep(100)
            End If


            ' Stepping past and back leaves a net gain of 2 per pass without ever exceeding the
            ' maximum of 1001.
            pbar.Value += 3
            pbar.Value -= 1

        Next
        ' After a full run the value is 1000 = Maximum - 1, so shrinking the maximum to 1000 shows
        ' the bar as full.
        If pbar.Value = pbar.Maximum - 1 Then
            pbar.Maximum -= 1
        End If


        ' The grid now reflects the radio rather than a file, so the file name is dropped from the
        ' title.
        TITLE_FILE_NAME = ""
        SetTitleBar()


        GoTo SUCCESS_EXIT

ERROR_EXIT:
        MsgBox("ERROR")

' Both the error path and the normal path close the port and re-enable the controls.
SUCCESS_EXIT:

        SerialIO.SioClose()

        pbar.Visible = False


        SetControl(True)

    End Sub
    Private Sub btWrite_Click(sender As Object, e As EventArgs) Handles btWrite.Click, WriteALLDataToolStripMenuItem.Click

        Dim ch As Integer
        Dim chdata As String

        SetControl(False)

        'チェック状態でエラーがあれば書込みは中止
        For ch = 0 To 999

            'データ作成
            chdata = MakeChData(ch)
            ' Any NG code stops the whole write before the radio is contacted. For example,
            ' "NG:012_2" yields chText "012" and col 2, and the message reports column 3 of CH012.
            If Mid(chdata, 1, 2) = "NG" Then
                Dim chText As String = System.Text.RegularExpressions.Regex.Replace(chdata, "(^NG:)(\d{3})(_)(\d)", "$2")
                Dim col As Integer = Val(System.Text.RegularExpressions.Regex.Replace(chdata, "(^NG:)(\d{3})(_)(\d)", "$4"))
                MsgBox("ERROR : CH" & chText & "の" & col + 1 & "列目")
                GoTo SUCCESS_EXIT

            End If

        Next


        'RXチェック(反応があればRXからデータを取得)
        strRx = SerialIO.SioSendData("AL~DJ-X100", 200)
        ' Same handshake rule as reading: only an exact "OK" lets the write proceed.
        If String.IsNullOrEmpty(strRx) Then
            GoTo ERROR_EXIT
        ElseIf strRx <> "OK" Then
            GoTo ERROR_EXIT

        End If

        SetTitleBar()

        pbar.Value = 0
        pbar.Maximum = 1000 + 1
        pbar.Visible = True


        For ch = 0 To 999
            Dim freq_data As Integer

            chdata = MakeChData(ch)
            ' For a row with no frequency, only the four frequency bytes are written, set to
            ' FFFFFFFF. ExpandCh later treats that value as out of range and shows the row as
            ' blank.
            If Mid(chdata, 1, 5) = "EMPTY" Then
                chdata = "AL~F" & Hex(131072 + &H80 * ch) & "WFFFFFFFF"
                strRx = SerialIO.SioSendData(chdata, 200)
                If strRx <> "OK" Then
                    GoTo ERROR_EXIT
                End If
            Else

                'RX_DATA=0が許容範囲の場合はRX_DATAを修正
                strRx = SerialIO.SioSendData("AL~F" & Hex(131072 + &H80 * ch) & "M", 200)
                ' Reads the radio's current copy of this channel. The first 0x100 characters of
                ' the reply are channel ch, even when ch is odd.
                If strRx.Length = &H200 Then
                    Dim rx As String
                    Dim rx分解 As String
                    rx = Mid(strRx, 1, &H100)
                    ' Reverses the four little-endian bytes; e.g. "4086A408" -> "&H08A48640" =
                    ' 145,000,000.
                    rx分解 = "&H" & Mid(rx, 7, 2) & Mid(rx, 5, 2) & Mid(rx, 3, 2) & Mid(rx, 1, 2)
                    freq_data = Val(rx分解)

                    If CheckFreqRange(freq_data) = 0 Then
                        ' When the radio's own frequency is valid, hex characters 33-86 and
                        ' 153-254 (bytes the grid never edits) are kept from the radio instead of
                        ' from strChDef.
                        Mid(chdata, 33, 54) = Mid(rx, 33, 54)
                        Mid(chdata, 153, 102) = Mid(rx, 153, 102)
                    End If
                Else
                    GoTo ERROR_EXIT
                End If


                ' The command is the address, then "W", then the full record text.
                chdata = "AL~F" & Hex(131072 + &H80 * ch) & "W" & chdata

                strRx = SerialIO.SioSendData(chdata, 200)
                If strRx <> "OK" Then
                    GoTo ERROR_EXIT
                End If
            End If

            ' One net step per channel, with the temporary +2 peaking at 1001 on the last channel,
            ' so the maximum is never exceeded.
            pbar.Value += 2
            pbar.Value -= 1

        Next
        ' After a full run the value is 1000, so trimming the maximum fills the bar. The restart
        ' command that follows gets a longer 500 timeout, and any reply other than "OK" counts as
        ' an error.
        If pbar.Value = pbar.Maximum - 1 Then
            pbar.Maximum -= 1
        End If

        'リスタート
        If SerialIO.SioSendData("AL~RESTART", 500) <> "OK" Then
            GoTo ERROR_EXIT
        End If


        GoTo SUCCESS_EXIT

ERROR_EXIT:
        MsgBox("ERROR")

SUCCESS_EXIT:

        SerialIO.SioClose()

        pbar.Visible = False

        SetControl(True)



    End Sub
    ''' <summary>
    ''' Turns a name into fixed-width hex. Each character's Asc code becomes at least two hex
    ''' digits, and a longer code contributes its last four digits. The result is padded with "0" or
    ''' cut to exactly 58 hex characters (29 bytes), so an empty name gives 58 zeros.
    ''' </summary>
    Private Function MakeCharacters2hex(strText As String) As String
        Dim i As Integer
        Dim st As String
        Dim tmp As String
        st = ""
        i = 0
        Do Until Len(strText) = 0
            tmp = Mid(strText, 1, 1)
            i = Asc(tmp)
            tmp = Hex(i)
            Do While Len(tmp) < 2
                tmp = "0" & tmp
            Loop

            If Len(tmp) = 2 Then
                st = st & tmp
            Else
                st = st & Mid(tmp, Len(tmp) - 3, 4)
            End If
            strText = Mid(strText, 2)
        Loop

        Do Until Len(st) >= 58
            st = st & "0"
        Loop

        MakeCharacters2hex = Mid(st, 1, 58)

    End Function

    ''' <summary>
    ''' Decodes the name bytes. A lead byte in 81-9F or E0-EF (Shift-JIS lead ranges) takes two
    ''' bytes as one character. Bytes 32-126 and 161-223 are single characters, 00 or FF ends the
    ''' name, and any other byte is skipped; e.g. "41420000" -&gt; "AB".
    ''' </summary>
    Private Function ExpandHex2characters(hexData As String) As String

        Dim hex As String
        Dim char1 As String
        Dim b1 As Integer

        hex = hexData
        char1 = ""

        Do Until hex = ""
            b1 = Val("&H" & Mid(hex, 1, 2))
            If (b1 >= &H81 And b1 <= &H9F) Or (b1 >= &HE0 And b1 <= &HEF) Then

                'OK.2バイト

                b1 = Val("&H" & Mid(hex, 1, 2) & Mid(hex, 3, 2))
                hex = Mid(hex, 1 + 4)

                char1 = char1 & Chr(b1)
            Else
                hex = Mid(hex, 1 + 2)

                If (b1 >= 32 And b1 <= 126) Or (b1 >= 161 And b1 <= 223) Then

                    'OK.1バイト
                    char1 = char1 & Chr(b1)
                ElseIf b1 = 0 Or b1 = 255 Then
                    hex = ""
                ElseIf b1 < 255 Then

                Else
                    '2バイト文字で使用不可能

                End If

            End If
        Loop

        ExpandHex2characters = char1
    End Function
    ''' <summary>
    ''' Fills one grid row from strCh(ch). The frequency sits at hex characters 1-8, mode at 9-10,
    ''' step at 11-12, offset switch at 13-14, position flag at 15-16, latitude at 17-24, longitude
    ''' at 25-32, name at 87-144 and offset at 145-152.
    ''' </summary>
    Private Sub ExpandCh(ch As Integer)

        '周波数
        Dim st As String
        Dim dat1 As Integer
        st = strCh(ch)
        ' Example: "4086A408" decodes to 145,000,000, which is shown as "145.000000".
        dat1 = Val("&H" & Mid(st, 7, 2) & Mid(st, 5, 2) & Mid(st, 3, 2) & Mid(st, 1, 2))
        Dim ok_ng As Boolean
        ok_ng = False
        '範囲チェック(周波数がおかしい場合は全てをデフォルトに修正）
        If (CheckFreqRange(dat1) = 0) Then
            dgv.Item(cell.freq, ch).Value = (dat1 / 1000000) _
                                             .ToString("F6")
            ok_ng = True
        Else
            dgv.Item(cell.freq, ch).Value = ""
            dgv.Item(cell.name, ch).Value = ""
            dgv.Item(cell.shift, ch).Value = ""
            ' An out-of-range frequency replaces the whole record with the default. Name and offset
            ' are cleared, mode and step below are decoded from strChDef, and the row counts as
            ' empty on write.
            st = strChDef   '全てのステータス(キャラクタ/オフセット値/TXモード/ステップ/オフセット周波数)をデフォルトに修正
            ok_ng = False
        End If


        If ok_ng = True Then

            'オフセット値
            dat1 = Val("&H" & Mid(st, 151, 2) & Mid(st, 149, 2) & Mid(st, 147, 2) & Mid(st, 145, 2))

            ' A zero offset is shown as an empty cell, and MakeChData writes an empty cell back as
            ' zero, so the two round-trip.
            If dat1 = 0 Then
                dgv.Item(cell.shift, ch).Value = ""
            ElseIf dat1 >= -99000000 And dat1 <= 99000000 Then
                dgv.Item(cell.shift, ch).Value = (dat1 / 1000000) _
                                                .ToString("F6")
            Else
                dgv.Item(cell.shift, ch).Value = ""

            End If

            'キャラクタ
            dgv.Item(cell.name, ch).Value = ExpandHex2characters(Mid(st, 87, 58))


        End If

        'TXモード
        dat1 = "&H" & Mid(st, 9, 2)
        ' Stored mode codes 0-6 map straight to arMode, 14-17 to items 7-10 and 19-20 to items
        ' 11-12; e.g. 16 -> 9 "AIS". Any other code falls back to the template's mode byte.
        If dat1 < 7 Then
            'OK
        ElseIf dat1 >= 14 And dat1 <= 17 Then
            dat1 = dat1 - 7
        ElseIf dat1 >= 19 And dat1 <= 20 Then
            dat1 = dat1 - 8
        Else
            dat1 = "&H" & Mid(strChDef, 9, 2)
        End If
        dgv.Item(cell.mode, ch).Value = arMode(dat1)

        'ステップ
        dat1 = "&H" & Mid(st, 11, 2)
        ' The step byte is an index into arStep. A value at or beyond its 14 items falls back to
        ' the template's step byte, and the same rule applies to the offset switch just below.
        If dat1 < arStep.Length Then
            'OK
        Else
            dat1 = "&H" & Mid(strChDef, 11, 2)
        End If
        dgv.Item(cell.fStep, ch).Value = arStep(dat1)

        'オフセット周波数
        dat1 = "&H" & Mid(st, 13, 2)
        If dat1 < arOffOn.Length Then
            'OK
        Else
            dat1 = "&H" & Mid(strChDef, 13, 2)
        End If
        dgv.Item(cell.offsetStep, ch).Value = arOffOn(dat1)

        ' Latitude and longitude are shown only when the flag byte is "01". Otherwise both cells
        ' are cleared, and MakeChData then writes the flag as "00".
        If Mid(st, 15, 2) = "01" Then
            'OK
            'LAT
            dat1 = Val("&H" & Mid(st, 23, 2) & Mid(st, 21, 2) & Mid(st, 19, 2) & Mid(st, 17, 2))
            ' The sign becomes a hemisphere letter (negative = S, negative longitude = W). Zero is
            ' shown as "0.000000" without a letter. Values beyond ±90 (or ±180 for longitude) are
            ' blanked.
            If dat1 = 0 Then
                dgv.Item(cell.lat, ch).Value = "0.000000"
            ElseIf dat1 >= -90000000 And dat1 <= 90000000 Then
                If dat1 < 0 Then
                    dgv.Item(cell.lat, ch).Value = "S" & (-dat1 / 1000000) _
                                        .ToString("F6")
                Else
                    dgv.Item(cell.lat, ch).Value = "N" & (dat1 / 1000000) _
                                                    .ToString("F6")
                End If
            Else
                dgv.Item(cell.lat, ch).Value = ""
            End If

            'LON
            dat1 = Val("&H" & Mid(st, 31, 2) & Mid(st, 29, 2) & Mid(st, 27, 2) & Mid(st, 25, 2))
            If dat1 = 0 Then
                dgv.Item(cell.lon, ch).Value = "0.000000"
            ElseIf dat1 >= -180000000 And dat1 <= 180000000 Then
                If dat1 < 0 Then
                    dgv.Item(cell.lon, ch).Value = "W" & (-dat1 / 1000000) _
                                        .ToString("F6")
                Else
                    dgv.Item(cell.lon, ch).Value = "E" & (dat1 / 1000000) _
                                        .ToString("F6")
                End If
            Else
                dgv.Item(cell.lon, ch).Value = ""
            End If

        Else
            dgv.Item(cell.lat, ch).Value = ""
            dgv.Item(cell.lon, ch).Value = ""
        End If

    End Sub
    ''' <summary>
    ''' Returns 0 when freq (in Hz) lies in one of the seven accepted bands and 1 otherwise; e.g.
    ''' 76,000,000 -&gt; 1, 470,000,000 -&gt; 0, 108,000,000 -&gt; 1.
    ''' </summary>
    Private Function CheckFreqRange(freq As Integer) As Integer

        Dim ret As Integer
        ret = 0
        If (freq >= 30000000 And freq <= 75999999) Then
        ElseIf (freq >= (108000001) And freq <= (253799999)) Then
        ElseIf (freq >= (255000000) And freq <= (261999999)) Then
        ElseIf (freq >= (266000000) And freq <= (270999999)) Then
        ElseIf (freq >= (275000000) And freq <= (380199999)) Then
        ElseIf (freq >= (381325000) And freq <= (411999999)) Then
        ElseIf (freq >= (414400000) And freq <= (470000000)) Then
        Else
            ret = 1
        End If

        CheckFreqRange = ret

    End Function

    ''' <summary>
    ''' Returns the encoded record, "EMPTY:nnn" for a row with no frequency, or "NG:nnn_c" where c
    ''' is the cell index of the first invalid field. Fields are checked in this order: frequency,
    ''' offset, name, mode, step, offset switch, position. Bytes not set here keep their strChDef
    ''' values.
    ''' </summary>
    Private Function MakeChData(ch As Integer) As String

        Dim chData As String
        Dim tmp As String

        Dim write_ok As Boolean

        chData = strChDef

        write_ok = True

        'ここでチェック
        '周波数
        If dgv.Item(cell.freq, ch).Value = "" Then
            MakeChData = "EMPTY:" & ch.ToString("D3")
            Exit Function       '周波数がなければすべてスキップ
        Else

            tmp = dgv.Item(cell.freq, ch).Value

            ' Accepts two or three integer digits with up to six decimals, e.g. "145", "145." or
            ' "145.125". Anything else is NG, and so is a value outside the bands.
            If System.Text.RegularExpressions.Regex.IsMatch(tmp, "^\d{2,3}\.?$") Or
               System.Text.RegularExpressions.Regex.IsMatch(tmp, "^\d{2,3}\.\d{1,6}$") Then
                Dim freq As Integer
                ' Example: "145" -> 145,000,000 -> "08A48640" -> stored as "4086A408".
                freq = Val(tmp) * 1000000
                If CheckFreqRange(freq) = 0 Then
                    tmp = freq.ToString("X8")
                    tmp = Mid(tmp, 7, 2) & Mid(tmp, 5, 2) & Mid(tmp, 3, 2) & Mid(tmp, 1, 2)

                Else
                    write_ok = False
                End If
            Else
                write_ok = False
            End If
        End If
        If write_ok = True Then
            Mid(chData, 1, 8) = tmp
        Else
            MakeChData = "NG:" & ch.ToString("D3") & "_" & cell.freq   '"周波数範囲除外 "
            '範囲不正(憶測)
            Exit Function
        End If

        'オフセット周波数
        If dgv.Item(cell.shift, ch).Value = "" Then
            ' An empty offset cell is written as zero. A filled cell must be a signed number of up
            ' to two integer digits within ±99,000,000 Hz.
            Mid(chData, 1 + 144, 8) = "00000000"
        Else
            tmp = dgv.Item(cell.shift, ch).Value
            If System.Text.RegularExpressions.Regex.IsMatch(tmp, "^-?\d{1,2}\.?$") Or
                  System.Text.RegularExpressions.Regex.IsMatch(tmp, "^-?\d{1,2}\.\d{1,6}$") Then
                Dim freq As Integer
                freq = Val(tmp) * 1000000
                If freq >= -99000000 And freq <= 99000000 Then
                    tmp = freq.ToString("X8")
                    tmp = Mid(tmp, 7, 2) & Mid(tmp, 5, 2) & Mid(tmp, 3, 2) & Mid(tmp, 1, 2)
                Else
                    write_ok = False
                End If
            Else
                write_ok = False
            End If
            If write_ok = True Then
                Mid(chData, 1 + 144, 8) = tmp
            Else
                MakeChData = "NG:" & ch.ToString("D3") & "_" & cell.shift   '"オフセット範囲除外
                '範囲不正(憶測)
                Exit Function
            End If
        End If

        'chara1
        tmp = MakeCharacters2hex(dgv.Item(cell.name, ch).Value)
        ' The name is not checked, so any text is encoded and cut to 29 bytes.
        Mid(chData, 1 + 86, 58) = tmp    '半角(ダメレベルのチェック無し


        Dim i As Integer
        ' When nothing matches, the loop leaves i equal to arMode.Length, and that is what marks
        ' the mode as NG below.
        For i = 0 To arMode.Length - 1
            If dgv.Item(cell.mode, ch).Value = arMode(i) Then Exit For
        Next


        ' The reverse of ExpandCh's mapping: items 0-6 are stored as is, 7-10 get +7 and 11-12 get
        ' +8; e.g. "D-STAR" (7) -> "0E".
        If i < arMode.Length Then
            If i < 7 Then
                'OK
            ElseIf i < 11 Then
                i = i + 7

            Else
                i = i + 8
            End If
            Mid(chData, 1 + 8, 2) = i.ToString("X2")
        Else
            MakeChData = "NG:" & ch.ToString("D3") & "_" & cell.mode   'モード
            '範囲不正(憶測)
            Exit Function
        End If

        'Step スルー
        For i = 0 To arStep.Length - 1
            If dgv.Item(cell.fStep, ch).Value = arStep(i) Then Exit For
        Next
        If (i < arStep.Length) Then
            Mid(chData, 1 + 10, 2) = i.ToString("X2")
        Else
            MakeChData = "NG:" & ch.ToString("D3") & "_" & cell.fStep    'ステップ
            '範囲不正(憶測)
            Exit Function
        End If

        'DUP スルー
        For i = 0 To arOffOn.Length - 1
            If dgv.Item(cell.offsetStep, ch).Value = arOffOn(i) Then Exit For
        Next
        If (i < arOffOn.Length) Then
            Mid(chData, 1 + 12, 2) = i.ToString("X2")
        Else
            MakeChData = "NG:" & ch.ToString("D3") & "_" & cell.offsetStep     'オフセット
            '範囲不正(憶測)
            Exit Function
        End If

        ' The flag starts as "00" and becomes "01" only after both coordinates have been encoded.
        Mid(chData, 1 + 14, 2) = "00"   'Lock out スルー


        ' If either coordinate is blank, neither is written and the flag stays "00".
        If dgv.Item(cell.lat, ch).Value = "" Or dgv.Item(cell.lon, ch).Value = "" Then
            'LAT LON スルー
        Else
            'LAT
            tmp = dgv.Item(cell.lat, ch).Value

            ' Any spelling of zero, such as "0", "0." or "0.000000", is written as eight zero
            ' digits.
            If System.Text.RegularExpressions.Regex.IsMatch(tmp, "^0\.?0*$") Then
                tmp = "00000000"
            ElseIf System.Text.RegularExpressions.Regex.IsMatch(tmp, "^[-NS+]?\d{1,2}\.?$") Or
                   System.Text.RegularExpressions.Regex.IsMatch(tmp, "^[-NS+]?\d{1,2}\.\d*$") Then
                Dim freq As Integer
                ' A leading sign letter is stripped before parsing, so the magnitude is never
                ' negative. S or "-" (W or "-" for longitude) then negates it; e.g. "N35.5" ->
                ' 35,500,000 -> "E0AF1D02".
                If System.Text.RegularExpressions.Regex.IsMatch(tmp, "^[-NS+]") Then
                    freq = Val(Mid(tmp, 2)) * 1000000
                Else
                    freq = Val(tmp) * 1000000

                End If
                If freq <= 90000000 Then
                    If System.Text.RegularExpressions.Regex.IsMatch(tmp, "^[-S]") Then
                        freq = -freq
                    End If
                    tmp = freq.ToString("X8")
                    tmp = Mid(tmp, 7, 2) & Mid(tmp, 5, 2) & Mid(tmp, 3, 2) & Mid(tmp, 1, 2)
                Else
                    write_ok = False
                End If
            Else
                write_ok = False
            End If
            If write_ok = True Then
                Mid(chData, 1 + 16, 8) = tmp
            Else
                MakeChData = "NG:" & ch.ToString("D3") & "_" & cell.lat   '"LAT範囲除外
                '範囲不正(憶測)
                Exit Function
            End If

            'LON
            tmp = dgv.Item(cell.lon, ch).Value

            If System.Text.RegularExpressions.Regex.IsMatch(tmp, "^0\.?0*$") Then
                tmp = "00000000"

            ElseIf System.Text.RegularExpressions.Regex.IsMatch(tmp, "^[-EW+]?\d{1,3}\.?$") Or
                     System.Text.RegularExpressions.Regex.IsMatch(tmp, "^[-EW+]?\d{1,3}\.\d*$") Then
                Dim freq As Integer
                If System.Text.RegularExpressions.Regex.IsMatch(tmp, "^[-EW+]") Then
                    freq = Val(Mid(tmp, 2)) * 1000000
                Else
                    freq = Val(tmp) * 1000000
                End If
                If freq <= 180000000 Then
                    If System.Text.RegularExpressions.Regex.IsMatch(tmp, "^[-W]") Then
                        freq = -freq
                    End If
                    tmp = freq.ToString("X8")
                    tmp = Mid(tmp, 7, 2) & Mid(tmp, 5, 2) & Mid(tmp, 3, 2) & Mid(tmp, 1, 2)
                Else
                    write_ok = False
                End If
            Else
                write_ok = False
            End If
            If write_ok = True Then
                Mid(chData, 1 + 24, 8) = tmp
            Else
                MakeChData = "NG:" & ch.ToString("D3") & "_" & cell.lon   '"LON範囲除外"
                '範囲不正(憶測)
                Exit Function
            End If

            Mid(chData, 1 + 14, 2) = "01"   'LAT LON 書込み
        End If


        MakeChData = chData

    End Function

    ''' <summary>
    ''' Because CheckFileExists is False, the returned path may name a missing file; the caller's
    ''' Try block catches the failed read. An empty string means the dialog was cancelled.
    ''' </summary>
    Private Function SelectOpenFile(filter As String) As String
        Dim [of] As OpenFileDialog
        Dim ret As String

        [of] = New OpenFileDialog()

        ret = ""
        If String.IsNullOrEmpty(filter) = False Then
            [of].Filter = filter
        End If
        [of].FilterIndex = 0
        [of].RestoreDirectory = True
        [of].CheckFileExists = False
        [of].CheckPathExists = True

        If [of].ShowDialog() = DialogResult.OK Then
            ret = [of].FileName
        End If

        SelectOpenFile = ret

    End Function

    Private Function SelectSaveFile(filter As String) As String

        Dim sf As SaveFileDialog
        Dim ret As String

        sf = New SaveFileDialog()

        ret = ""
        If String.IsNullOrEmpty(filter) = False Then
            sf.Filter = filter
        End If
        sf.FilterIndex = 0
        sf.RestoreDirectory = True
        sf.CheckFileExists = False
        sf.CheckPathExists = True

        If sf.ShowDialog() = DialogResult.OK Then
            ret = sf.FileName
        End If

        SelectSaveFile = ret

    End Function

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        ' Shift-JIS is used both for reading and for saving, so names in the file keep their
        ' double-byte characters.
        Dim enc As Encoding = Encoding.GetEncoding("shift_jis")
        Dim FileName As String
        FileName = SelectOpenFile("X100 files(*.X100)|*.X100")
        If String.IsNullOrEmpty(FileName) Then
            Exit Sub
        End If

        Dim textLines As String()
        Dim textField As String()
        Dim i As Integer
        Dim colNo As Integer
        Dim chNo As Integer

        dgv.Visible = False
        Try

            textLines = System.IO.File.ReadAllLines(FileName, enc)
            For i = 0 To textLines.Length - 1
                ' Splitting at the first ":" only keeps values that themselves contain ":" intact.
                textField = Split(textLines(i), ":", 2)
                If System.Text.RegularExpressions.Regex.IsMatch(textField(0), "^CH\d{3}_\d$") Then
                    chNo = System.Text.RegularExpressions.Regex.Replace(textField(0), "(^CH)(\d{3})(_)(\d)", "$2")
                    ' Lines that are not "CHnnn_c" (such as START and END) are ignored. Row and
                    ' column come from the key, so lines may appear in any order, and cells
                    ' missing from the file keep their current values.
                    colNo = System.Text.RegularExpressions.Regex.Replace(textField(0), "(^CH)(\d{3})(_)(\d)", "$4")

                    '順序を保証しているわけじゃないので

                    dgv(colNo, chNo).Value = textField(1)

                End If
            Next
            ' The title shows the file name only if every line was applied. On an exception the
            ' grid may be partly loaded, and the grid is made visible again either way.
            TITLE_FILE_NAME = " [" & FileName & "]"
            SetTitleBar()
        Catch
            MessageBox.Show(Err.Description, "ERROR")
        End Try
        dgv.Visible = True


    End Sub
    Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click
        Dim enc As Encoding = Encoding.GetEncoding("shift_jis")

        Dim FileName As String
        FileName = SelectSaveFile("X100 files(*.X100)|*.X100")
        If String.IsNullOrEmpty(FileName) Then
            Exit Sub
        End If


        Dim ch As Integer
        Dim col As Integer


        ' The file is "START:X100", then 8000 "CHnnn_c:value" lines (channel 000-999, grid column
        ' 0-7), then "END:". The column number is the grid column index, matching what
        ' OpenToolStripMenuItem_Click expects.
        System.IO.File.WriteAllText(FileName, "START:X100" & vbCrLf, enc)
        For ch = 0 To 999
            For col = 0 To 7

                System.IO.File.AppendAllText(FileName, "CH" & Format(ch, "000") & "_" & col & ":" & dgv(col, ch).Value & vbCrLf, enc)

            Next
        Next
        System.IO.File.AppendAllText(FileName, "END:" & vbCrLf, enc)

        TITLE_FILE_NAME = " [" & FileName & "]"
        SetTitleBar()


    End Sub
    ''' <summary>
    ''' Joins the eight cells with a trailing comma after each in enum order, so offsetStep comes
    ''' before fStep; e.g. "145.000000,ABC,,,,FM,OFF,  5.00k,".
    ''' </summary>
    Private Function MakeSaveChData(ch As Integer) As String
        Dim S As String

        S = dgv.Item(cell.freq, ch).Value & ","
        S = S & dgv.Item(cell.name, ch).Value & ","
        S = S & dgv.Item(cell.shift, ch).Value & ","
        S = S & dgv.Item(cell.lat, ch).Value & ","
        S = S & dgv.Item(cell.lon, ch).Value & ","
        S = S & dgv.Item(cell.mode, ch).Value & ","
        S = S & dgv.Item(cell.offsetStep, ch).Value & ","
        S = S & dgv.Item(cell.fStep, ch).Value & ","
        MakeSaveChData = S
    End Function

    Private Sub TabControl1_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles TabControl1.Selecting
        TabControl1.Focus()
    End Sub

    ''' <summary>
    ''' Rebuilds the port list each time the box is clicked. The previous choice is selected again
    ''' if that port is still listed.
    ''' </summary>
    Private Sub cmbCom_MouseDown(sender As Object, e As MouseEventArgs) Handles cmbCom.MouseDown
        Dim strName As String
        Dim tmp As ComboBox

        tmp = CType(sender, ComboBox)
        strName = tmp.SelectedItem
        tmp.Items.Clear()
        For Each strName1 As String In My.Computer.Ports.SerialPortNames
            tmp.Items.Add(strName1)
        Next
        tmp.SelectedItem = strName
    End Sub

    Private Sub cmbCom_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCom.SelectedIndexChanged
        SerialIO.COMM = cmbCom.SelectedItem

    End Sub

    Private Sub bt00_Click(sender As Object, e As EventArgs) Handles bt00.Click

    End Sub

    Private Sub txt1_KeyDown(sender As Object, e As KeyEventArgs) Handles txt1.KeyDown
        If e.KeyCode = Keys.Enter Then


        End If
    End Sub

    Private Sub HelpToolStripMenuItem1_Click(sender As Object, e As EventArgs)
        Model.ShowDialog()
    End Sub

    Private Sub dgv_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgv.CellEnter


        ' Only the three combo columns, identified by column name, get special handling; every
        ' other column returns here.
        If (sender.Columns(e.ColumnIndex).Name <> "mode" And
            sender.Columns(e.ColumnIndex).Name <> "fStep" And
            sender.Columns(e.ColumnIndex).Name <> "offsetStep") Then
            Exit Sub
        End If

        ' Sending F4 opens the combo's drop-down as soon as one of these cells is entered.
        SendKeys.Send("{F4}")


    End Sub
    Private Sub dgv_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgv.CellValueChanged


    End Sub

    Private Sub dgv_KeyDown(sender As Object, e As KeyEventArgs) Handles dgv.KeyDown

    End Sub

    Private Sub dgv_LostFocus(sender As Object, e As EventArgs) Handles dgv.LostFocus

    End Sub

    Private Sub dgv_MouseEnter(sender As Object, e As EventArgs) Handles dgv.MouseEnter
    End Sub

    Private Sub dgv_MouseUp(sender As Object, e As MouseEventArgs) Handles dgv.MouseUp
    End Sub

    Private Sub dgv_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles dgv.EditingControlShowing

        Dim comboBox As DataGridViewComboBoxEditingControl =
                TryCast(e.Control, DataGridViewComboBoxEditingControl)
        If comboBox IsNot Nothing Then

            ' The grid reuses its editing control, so the handler is removed before it is added.
            ' This keeps exactly one subscription no matter how often editing starts.
            RemoveHandler comboBox.DropDownClosed,
                    AddressOf dataGridViewComboBox_DropDownClosed
            AddHandler comboBox.DropDownClosed,
                    AddressOf dataGridViewComboBox_DropDownClosed
        End If
    End Sub

    ''' <summary>
    ''' Commits the chosen item the moment the list closes, so the cell value updates without the
    ''' user leaving the cell.
    ''' </summary>
    Private Sub dataGridViewComboBox_DropDownClosed(
            ByVal sender As Object, ByVal e As EventArgs)
        Dim comboBox As DataGridViewComboBoxEditingControl =
                CType(sender, DataGridViewComboBoxEditingControl)

        'Contextのセルを編集中にフォーカスは失われたことを通知
        comboBox.EditingControlDataGridView.NotifyCurrentCellDirty(True)
        '編集を終了
        comboBox.EditingControlDataGridView.EndEdit()
    End Sub
    Private Sub dgv_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgv.CellContentClick


    End Sub

    Private Sub SetTitleBar()

        ' The title is the assembly name cut to 29 characters, followed by the current file name
        ' in brackets (or nothing).
        Me.Text = Mid(Me.GetType().Assembly.GetName().Name, 1, 29) & " " & TITLE_FILE_NAME
    End Sub


End Class
