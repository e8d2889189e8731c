' Keeps a 1 MB byte image of the target's flash, fills it from an S-record text file, and writes
' it to the device over the serial link. OpenBinFile resets the image to &HFF from ADR_TOP upward,
' copies each S3 record's data in by address, and then marks which of the ten blocks are blank.
' FlashMacro runs connect, erase, program and disconnect in that order. The erase, program and end
' steps each exchange 1032-byte frames and call SioClose afterwards. The erase information and the
' programmed address range both depend on ROM_SIZE, INCLUDE_OS, SKIP_FONT and whether
' &HA0000-&HBFFFF holds data, so these must be set before FlashMacro runs.
Imports System.IO
Imports System.Threading
Imports System.Text.Encoding

Public Class RX113_CPU

    ''' <summary>
    ''' Start of the part of the image that InitROM fills with &amp;HFF; bytes below this address
    ''' are not reset.
    ''' </summary>
    Private Const ADR_TOP As Long = &H80000
    Public Property MOT_LOADED As Boolean = False
    Dim strTargetBlock As String
    ''' <summary>
    ''' Indexed directly by target address, 0 to &amp;HFFFFF. An &amp;HFF byte counts as erased
    ''' everywhere in this class.
    ''' </summary>
    Dim intRom(&HFFFFF) As Byte
    Dim blBlankBlock(9) As Boolean
    Dim blTargetBlock(9) As Boolean
    Dim blIncludeOS As Boolean
    Dim blSkipFont As Boolean
    Dim intRomSize As Integer
    Dim arTopAdr As Array
    Dim arBtmAdr As Array

    Public Sub New()

        ' Paired by index with arBtmAdr. Block 0 is &HF8000-&HFFFFF and the list runs downward: 32
        ' KB blocks from &HE0000 up and 64 KB blocks below that. CheckBlank parses these strings
        ' as hex.
        arTopAdr = New String(9) {"000F8000", "000F0000", "000E8000", "000E0000", "000D0000", "000C0000", "000B0000", "000A0000", "00090000", "00080000"}
        arBtmAdr = New String(9) {"000FFFFF", "000F7FFF", "000EFFFF", "000E7FFF", "000DFFFF", "000CFFFF", "000BFFFF", "000AFFFF", "0009FFFF", "0008FFFF"}
        InitROM()

    End Sub

    Public Property ROM_SIZE As Integer
        Get
            Return intRomSize
        End Get
        Set(ByVal value As Integer)
            intRomSize = value
        End Set
    End Property

    ''' <summary>
    ''' Default property, so an instance can be indexed as cpu(adr); an index past &amp;HFFFFF
    ''' throws.
    ''' </summary>
    Default Public Property ROM(ByVal ix As Long) As Byte
        Get
            Return intRom(ix)
        End Get
        Set(ByVal value As Byte)
            intRom(ix) = value
        End Set
    End Property

    Public Property INCLUDE_OS As Boolean
        Get
            Return blIncludeOS
        End Get
        Set(ByVal value As Boolean)
            blIncludeOS = value
        End Set
    End Property

    Public Property SKIP_FONT As Boolean
        Get
            Return blSkipFont
        End Get
        Set(ByVal value As Boolean)
            blSkipFont = value
        End Set
    End Property

    Public Property TARGET_BLOCK(ByVal ix As Int32) As Boolean
        Get
            Return blTargetBlock(ix)
        End Get
        Set(ByVal value As Boolean)
            blTargetBlock(ix) = value
        End Set
    End Property

    Private Property BLANK_BLOCK(ByVal ix As Int32) As Boolean
        Get
            Return blBlankBlock(ix)
        End Get
        Set(ByVal value As Boolean)
            blBlankBlock(ix) = value
        End Set
    End Property

    Private Sub InitROM()

        '-----------------------------------------------
        'ROMイメージの初期化
        For i = ADR_TOP To &HFFFFF
            intRom(i) = &HFF
        Next
        For i As Long = 0 To 9
            blBlankBlock(i) = True
        Next

        ' Clearing the flag here means any OpenBinFile that fails leaves MOT_LOADED False.
        MOT_LOADED = False

    End Sub


    ''' <summary>
    ''' Scans one block's range and stops at the first non-&amp;HFF byte, so the block counts as
    ''' blank only if every byte in it is &amp;HFF.
    ''' </summary>
    Private Sub CheckBlank(ByVal block As Int32)

        Dim top As Long = Val("&H" & arTopAdr(block))
        Dim Btm As Long = Val("&H" & arBtmAdr(block))

        '消去実行(Flashメモリ) 結果判定エリア
        blBlankBlock(block) = True
        For adr = top To Btm
            If intRom(adr) <> &HFF Then
                blBlankBlock(block) = False '消去失敗
                Exit For '次のブロック
            End If
        Next

    End Sub

    ''' <summary>
    ''' Plain sum of the bytes in the inclusive range, with no truncation; for example, bytes
    ''' &amp;HFF and &amp;H01 give &amp;H100.
    ''' </summary>
    Public Function GetCS(ByVal adrStart As Long, ByVal adrEnd As Long) As Long
        Dim cs As Long = 0

        For adr = adrStart To adrEnd
            cs += intRom(adr)
        Next

        Return cs

    End Function


    '------------------------------------------------------------------------
    'Programモードに書き込み対象とするアドレスの総数(1024バイト単位)を返す
    Private Function GetWriteCount(ByVal adrStart As Long, ByVal adrEnd As Long) As Long

        Dim lngCount As Long = 0

        ' Counts pages, not bytes. Each 1024-byte page from adrStart is scanned only until its
        ' first non-&HFF byte; for example, &HA0000-&HBFFFF gives at most 128. The inner loop
        ' reads 1023 bytes past the last page start.
        For top As Long = adrStart To adrEnd Step 1024
            For i As Integer = 0 To 1024 - 1
                If intRom(top + i) <> &HFF Then
                    lngCount += 1
                    Exit For
                End If
            Next
        Next

        Return lngCount

    End Function


    Public Function FlashMacro(ByVal blAuto As Boolean, ByVal txt As TextBox, ByVal pbar As ProgressBar) As Boolean

        txt.Text = "Connect"
        ' Only an "OK" reply to this probe leads to FlashConnect, and FlashConnect's result is not
        ' checked. Either way the sequence goes on to erase, and any later step returning False
        ' ends FlashMacro with txt showing that step.
        If SerialIO.SioSendData("AL", 100) = "OK" Then
            FlashConnect()
        End If

        txt.Text = "Erase"
        If FlashErase() = False Then
            Return False
        End If

        pbar.Value = 0
        pbar.Visible = True

        If FlashProgram(txt, pbar) = False Then
            Return False
        End If

        txt.Text = "Disconnect"
        If FlashDisconnect() = False Then
            Return False
        End If

        Return True

    End Function

    Private Function FlashConnect() As Boolean

        Dim blRes As Boolean = False

        If SerialIO.SioSendData("AL~FLASH", 500) = "CT" Then
            blRes = True
        End If

        ' SioClose is called whatever the reply, so each step starts its own exchange.
        SerialIO.SioClose()

        Return blRes

    End Function


    '------------------------------------------
    '消去処理
    Private Function FlashErase() As Boolean

        Dim buff(1032 - 1) As Byte
        Dim rcv(4 - 1) As Byte
        Dim blRes As Boolean = False

        'FLASHモードに移行（消去コマンド）
        SetFlashModeEraseCommand(buff)


        If SerialIO.SioSendBinData(buff, rcv, 1032, 4, 3000) = True Then
            ' Success requires the reply to echo the command bytes buff(2) and buff(3), followed
            ' by &HD &HA.
            If rcv(0) = &H42 And rcv(1) = &H45 And rcv(2) = &HD And rcv(3) = &HA Then
                blRes = True
            End If
        End If

        SerialIO.SioClose()

        Return blRes

    End Function

    '-------------------------------------------------------
    '書き込み処理
    Private Function FlashProgram(ByVal txt As TextBox, ByVal pbar As ProgressBar) As Boolean

        Dim blRes As Boolean = True

        pbar.Value = 0
        pbar.Maximum = 0
        pbar.Maximum += GetWriteCount(&HA_0000, &HB_FFFF)

        ' These ranges repeat the end-address choice in FlashProgramSub, so the count matches the
        ' pages it will send.
        If INCLUDE_OS = True Then
            pbar.Maximum += GetWriteCount(&HC_0000, &HF_FFFF)
        Else
            If SKIP_FONT = True Then
                pbar.Maximum += GetWriteCount(&HC_0000, &HD_FFFF)
            Else
                pbar.Maximum += GetWriteCount(&HC_0000, &HF_7FFF)
            End If
        End If

        ' Each written page later adds 2 and then takes away 1. The extra one keeps the momentary
        ' +2 on the last page within Maximum; for example, 5 pages give Maximum 6, and the last
        ' step reaches 6 before dropping to 5.
        pbar.Maximum += 1

        blRes = FlashProgramSub(0, txt, pbar)
        If blRes = False Then
            Return blRes
        End If

        If pbar.Maximum > 1 Then
            pbar.Maximum -= 2
        End If

        Return blRes

    End Function

    Private Function FlashProgramSub(ByVal block As Integer, ByVal txt As TextBox, ByVal pbar As ProgressBar) As Boolean

        Dim cmd(1032 - 1) As Byte
        Dim rcv(4 - 1) As Byte
        Dim adr As Long
        Dim blRes As Boolean
        Dim topAdr As Long
        Dim btmAdr As Long

        '書き込み、タグアドレス
        If ROM_SIZE = &H80 Then '512k
            ' A ROM_SIZE of &H80 starts at &HE0000. Otherwise &HA0000 is the start only when that
            ' region holds data, matching the choice of buff(8) in SetFlashModeEraseCommand.
            topAdr = &HE_0000
        Else
            If GetWriteCount(&HA_0000, &HB_FFFF) <> 0 Then
                topAdr = &HA_0000
            Else
                topAdr = &HC_0000
            End If
        End If

        If INCLUDE_OS Then
            btmAdr = &HF_FFFF
        ElseIf SKIP_FONT Then
            btmAdr = &HD_FFFF
        Else
            btmAdr = &HF_7FFF
        End If

        blRes = True

        ' Walks the range in 1024-byte pages. An all-&HFF page gets no exchange and no progress
        ' step.
        For adr = topAdr To btmAdr Step 1024

            Dim err_cnt As Integer = 0
            '書き込みコマンドセット
            If SetFlashWriteCommand(cmd, adr) = False Then
                Continue For
            End If

            txt.Text = Hex(adr)

            Do

                ' A failed send, or any reply other than the echoed command bytes plus &HD &HA,
                ' jumps to L1, so SioClose still runs and False is returned.
                If SerialIO.SioSendBinData(cmd, rcv, 1032, 4, 1000) = False Then
                    blRes = False
                    GoTo L1
                End If

                If rcv(0) = &H50 And rcv(1) = &H47 And rcv(2) = &HD And rcv(3) = &HA Then
                    Exit Do
                End If

                err_cnt += 1

                If err_cnt > 0 Then
                    blRes = False
                    GoTo L1
                End If

            Loop

            '書き込み成功
            pbar.Value += 2

            'Windows 10に更新してから、タグセル部分のデータが、256となるため強制的に調整-2016.09.30
            pbar.Value -= 1 '幅を減らす


            Thread.Sleep(20)
        Next

L1:
        SerialIO.SioClose()

        Return blRes

    End Function

    '-----------------------------------------------------------
    'Flash書込みモードからの復帰（Command送信）
    Private Function FlashDisconnect() As Boolean

        ' The end frame carries no data, only &HFF padding and the checksum.
        Dim cmd(1032 - 1) As Byte
        Dim rcv(4 - 1) As Byte
        Dim blRes As Boolean = False

        'FLASHモードから本来のfunction modeへ復帰
        SetFlashModeEndCommand(cmd)
        If SerialIO.SioSendBinData(cmd, rcv, 1032, 4, 1000) = True Then
            If rcv(0) = &H45 And rcv(1) = &H44 And rcv(2) = &HD And rcv(3) = &HA Then
                blRes = True
            End If
        End If

        SerialIO.SioClose()

        Return blRes

    End Function

    Private Sub SetFlashModeEraseCommand(ByRef buff() As Byte)

        '消去コマンド
        '&HFFFE &H4245 &HFFFFFF(Fix)
        '&HFFFEFC0000 消去ブロック情報
        '&HFFFF(32KB ROM例)
        '&HFFFFFF
        '&HFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF 0-1023Byte
        '&HFF??
        'Checksum &H??

        buff(0) = &HFF
        buff(1) = &HFE
        buff(2) = &H42
        buff(3) = &H45
        buff(4) = &HFF
        buff(5) = &HFF
        buff(6) = &HFF

        ' Bytes 7-10 and 11-14 carry the erase block information. The three cases here line up
        ' with the start address that FlashProgramSub picks.
        If ROM_SIZE = &H80 Then '512Kbyte
            buff(7) = &HFF
            buff(8) = &HFE
            buff(9) = &H0
            buff(10) = &H0
        Else
            If GetWriteCount(&HA_0000, &HB_FFFF) <> 0 Then
                buff(7) = &HFF
                buff(8) = &HFA
                buff(9) = &H0
                buff(10) = &H0
            Else
                buff(7) = &HFF
                buff(8) = &HFC
                buff(9) = &H0
                buff(10) = &H0
            End If
        End If

        If INCLUDE_OS = True Then
            buff(11) = &HFF '256Kbyte, fontN.bin, OS
            buff(12) = &HFF
            buff(13) = &HFF
            buff(14) = &HFF
        Else
            If SKIP_FONT = True Then
                buff(11) = &HFF '128Kbyte, OSのみ

                buff(12) = &HFD
                buff(13) = &HFF
                buff(14) = &HFF
            Else
                buff(11) = &HFF
                buff(12) = &HFF
                buff(13) = &H7F
                buff(14) = &HFF
            End If
        End If

        For i = 15 To 1030
            buff(i) = &HFF
        Next

        Dim sum As Integer = 0

        ' The checksum is the low byte of the sum of bytes 2 to 1030, so the &HFF &HFE header is
        ' excluded; for example, a sum of &H1F3A stores &H3A in buff(1031).
        For i = 2 To 1031 - 1
            sum += buff(i)
        Next

        buff(1031) = sum And &HFF


    End Sub

    '書き込みデータ配列を生成
    Private Function SetFlashWriteCommand(ByRef buff() As Byte, ByVal adr As Long) As Boolean

        '書込みデータフォーマット
        '&HFF &HFE &H5047 &H??0000 &HFF &HFF &H... 255 &H?? &H?? &H??
        'Checksum &H??

        buff(0) = &HFF
        buff(1) = &HFE
        buff(2) = &H50
        buff(3) = &H47

        Dim i As Integer = 4
        Dim sum As Integer

        ' The address is zero-padded to six hex digits and sent as three bytes, high byte first;
        ' for example, &HA0000 becomes "0A0000" and then bytes &H0A, &H00, &H00. The trailing "&"
        ' makes Val read the hex as Long.
        Dim adr_str As String = Hex(adr)
        Do Until Len(adr_str) >= 6 '3byte
            adr_str = "0" & adr_str
        Loop
        buff(4) = Val("&H" & Mid(adr_str, 1, 2) & "&")
        buff(5) = Val("&H" & Mid(adr_str, 3, 2) & "&")
        buff(6) = Val("&H" & Mid(adr_str, 5, 2) & "&")

        Dim blWrite As Boolean = False

        '書き込み値設定
        For i = 7 To 1030
            ' Copies bytes adr to adr+1023 into buff(7) to buff(1030). Because adr is ByVal, the
            ' caller's page address is not advanced.
            buff(i) = intRom(adr)
            If buff(i) <> &HFF Then
                blWrite = True
            End If
            adr += 1
        Next

        If blWrite Then
            '書き込み値があったら
            'Checksum計算-----------
            sum = 0

            For i = 2 To 1031 - 1
                sum += buff(i)
            Next

            buff(1031) = sum And &HFF
        End If

        ' For an all-&HFF page the checksum is left uncomputed, and False makes FlashProgramSub
        ' skip the page.
        Return blWrite

    End Function


    Private Sub SetFlashModeEndCommand(ByRef buff() As Byte)

        '終了コマンド
        '&HFFFE &H4544 &HFF... 255(Fix), Checksum 
        buff(0) = &HFF
        buff(1) = &HFE
        buff(2) = &H45
        buff(3) = &H44

        Dim i As Integer = 4
        Dim sum As Integer

        For i = 4 To 1030
            buff(i) = &HFF
        Next

        'Checksum計算
        sum = 0

        For i = 2 To 1031 - 1
            sum += buff(i)
        Next

        buff(1031) = sum And &HFF

    End Sub


    Public Function OpenBinFile(ByVal strFile As String) As Boolean
        '読込みファイルをオープン（SJIS)
        Dim myEncoding As System.Text.Encoding
        myEncoding = GetEncoding("shift_jis")

        InitROM()

        Try

            Dim textAllLines = IO.File.ReadAllLines(strFile, myEncoding)

            For i As Long = 0 To textAllLines.Length - 1

                ' A line not starting with "S", including an empty line, returns False with the
                ' image partly filled. Results 2 and 3 from SetMotData just skip that line.
                If SetMotData(textAllLines(i)) = 1 Then
                    Return False
                End If

            Next

        Catch
            ' Any exception while reading or parsing, such as data running past &HFFFFF, is shown
            ' and returns False with MOT_LOADED still False.
            MessageBox.Show(Err.Description, "ERROR")
            Return False

        End Try

        MOT_LOADED = True

        ' Blank flags are refreshed only after a complete load.
        For i As Long = 0 To 9
            CheckBlank(i)
        Next

        Return True

    End Function

    'MOTデータを分類
    Private Function SetMotData(ByVal strLine As String) As Integer

        ' Returns 0 for a loaded record, 1 for a line that is not a record, and 2 or 3 for record
        ' types that are not loaded. Only S3 data reaches the image.
        If Mid(strLine, 1, 1) <> "S" Then
            Return 1
        End If

        Dim byte_count As Long
        Dim adr_str As String = ""
        Dim dat_str As String
        Dim dat As Integer
        Dim adr As Long

        Dim S_TYPE As Integer = Val(Mid(strLine, 2, 1))
        Dim count_str As String
        Dim start As Long
        Dim fin As Long

        If S_TYPE = 1 Then
            'S1ファイル
            Return 2

        ElseIf S_TYPE = 2 Then
            'S2ファイル
            Return 2

        ElseIf S_TYPE = 3 Then
            'S3ファイル

        Else
            Return 3
        End If

        count_str = Mid(strLine, 3, 2)
        byte_count = Val("&H" & count_str)

        Select Case S_TYPE
            Case 1
                start = 9
                fin = ((byte_count - 3) * 2) + 9 - 1
                adr_str = Mid(strLine, 5, 4)    '開始番地
            Case 2
                start = 11
                fin = ((byte_count - 4) * 2) + 11 - 1
                adr_str = Mid(strLine, 5, 6)    '開始番地
            Case 3
                start = 13
                ' An S3 byte count covers 4 address bytes, the data and 1 checksum byte, so the
                ' data is byte_count-5 bytes starting at character 13; for example, count &H15
                ' gives 16 bytes and fin 44. The record checksum is not verified.
                fin = ((byte_count - 5) * 2) + 13 - 1
                adr_str = Mid(strLine, 5, 8)
                ' Keeps the last five of the eight address digits, so the start address falls in 0
                ' to &HFFFFF; for example, "00FA1234" becomes "A1234".
                adr_str = Mid(adr_str, 4)       '開始番地

        End Select

        adr = Val("&H" & adr_str & "&")

        For i As Long = start To fin Step 2
            dat_str = Mid(strLine, i, 2)  '2Byteづつ取り出し
            dat = Val("&H" & dat_str)
            ' Data bytes go to consecutive addresses; a run past &HFFFFF throws, and OpenBinFile
            ' catches it.
            intRom(adr) = dat
            adr += 1

        Next


        Return 0

    End Function


End Class
