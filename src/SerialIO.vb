''' <summary>
''' Drives one shared SerialPort and one WinForms Timer to send text or binary requests and poll for
''' replies until a completion test passes or the timeout elapses. Each send first calls SioOpen,
''' which reuses an open port whose baud rate and name still match the public properties and reopens
''' it otherwise. The Tick handler only stops the timer, and the send loops call
''' Application.DoEvents so Tick can run, treating tm.Enabled turning false as either completion or
''' timeout. ECHO, CRLF and NO_CR control how requests are terminated and how echoed data is
''' stripped from replies.
''' </summary>
Module SerialIO
    '類似品。18年12月 DPM10_win02から機能をゲット。

    'シリアルポートオブジェクトの作成
    Dim port As New IO.Ports.SerialPort

    '接続先ポートのデフォルト値を設定
    Public Property COMM As String = "COM1"
    Public Property BAUD_RATE As Long = 115200
    ''' <summary>
    ''' When True, both send functions treat the start of the reply as an echo of the request and
    ''' remove that many characters or bytes.
    ''' </summary>
    Public Property ECHO As Boolean = False
    Public Property CRLF As Boolean = False
    Public Property NO_CR As Boolean = False

    'タイマーオブジェクトの作成
    Private WithEvents tm As New Timer

    Private Event Tick As System.EventHandler

    '初期処理
    Sub New()
        'シリアルポートをクローズする
        SioClose()
    End Sub


    'タイマーのTickイベント
    Private Sub tm_Tick(sender As Object, e As System.EventArgs) Handles tm.Tick
        'タイマーを停止する
        tm.Stop()
    End Sub

    'シリアルポートオープン関数
    '戻り値：シリアルポートオープンの結果
    Public Function SioOpen() As Boolean

        'エラー発生に備える
        Try
            'すでにシリアルポートを開いているかを確認
            If port.IsOpen Then
                'シリアルポートのパラメーターが必要な設定と同じかどうかを確認
                If port.BaudRate = BAUD_RATE AndAlso port.PortName = COMM Then
                    'そのまま関数を抜ける
                    Return True
                Else
                    'もう一度、シリアルポートを開き直す
                    port.Close()
                End If
            End If

            'シリアルポートのパラメータを指定する
            port.BaudRate = BAUD_RATE
            ' SerialPort refuses a PortName change while open, which is why a mismatched open port
            ' is closed above first.
            port.PortName = COMM

            'RTSを＋１２Ｖに、DTRを＋１２Ｄにする
            port.DtrEnable = True
            port.RtsEnable = True

            'シリアルポートをオープンする
            port.Open()

            'オープン成功
            Return True
        Catch
            'シリアルポートオープン時のエラーの時
            MessageBox.Show(Err.Description, "ERROR")

            'オープン失敗
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Called from the module constructor so the port starts closed; errors are shown in a message
    ''' box rather than raised to the caller.
    ''' </summary>
    Public Sub SioClose()
        Try
            'すでにシリアルポートを開いているかを確認
            If port.IsOpen Then
                'シリアルポートをクローズする
                port.Close()
            End If
        Catch
            'シリアルポートクローズ時のエラーの時
            MessageBox.Show(Err.Description, "ERROR")
        End Try
    End Sub



    '関数名：SioSendData
    '機能  ：多くの機器に対して送受信を行う
    '戻り値：受信データ（エラーの場合「」）
    '第1引数：strTx　　　送信データ。改行コードは自動的に付加される。
    '第2引数：intTimeOut　タイムアウト時間(msec)
    Public Function SioSendData(ByVal strTx As String, ByVal intTimeOut As Integer) As String

        Dim strRx As String     '受信文字列
        Dim intLen As Integer   '送信文字列長

        'シリアルポートのオープンに失敗した場合
        If SioOpen() = False Then
            'エラー終了
            Return ""
        End If

        ' NO_CR sends strTx unchanged; otherwise CRLF appends CR LF, and the default appends a
        ' lone CR.
        If NO_CR Then
            '改行コードを付加しない
        ElseIf CRLF Then
            strTx = strTx & vbCrLf
        Else
            strTx = strTx & Chr(13)
        End If
        ' The length includes the appended terminator, so the echo strip further down removes the
        ' request together with its line ending.
        intLen = Len(strTx)

        '前回の受信データが残っている可能性があるため受信バッファのクリアを行う
        If port.BytesToRead > 0 Then strRx = port.ReadExisting()
        '送信
        port.Write(strTx)

        '応答を待つ
        'タイムアウト時間をセットする
        tm.Interval = intTimeOut
        'タイマーをスタートさせる
        tm.Start()

        strRx = ""
        ' Exits when Tick stops the timer after intTimeOut ms or a branch below disables it; a
        ' bare "CT" reply, with or without the echoed prefix, returns "CT" at once.
        Do While tm.Enabled
            'タイマーの作動中は応答を待つ

            '他の処理を優先
            Application.DoEvents()

            '受信データを追加する
            If port.BytesToRead > 0 Then strRx = strRx + port.ReadExisting()

            ' Completes once a CR LF is later followed by another CR LF, for example
            ' "OK\r\n12\r\n"; a single reply line keeps waiting until timeout.
            If System.Text.RegularExpressions.Regex.IsMatch(strRx, "\x0d\x0a.*\x0d\x0a") Then
                'データが２組以上ある場合
                'タイマーを停止
                tm.Enabled = False

            ElseIf ECHO = True AndAlso strRx = "AL~FLASH" & vbCr & "CT" & vbCrLf Then
                'タイマーを停止
                tm.Enabled = False

                'エコーがONで、データがCTの場合
                Return "CT"
            ElseIf ECHO = False AndAlso strRx = "CT" & vbCrLf Then
                'タイマーを停止
                tm.Enabled = False

                'エコーがOFFで、データがCTの場合
                Return "CT"
            End If


        Loop
        'タイムアウト時（受信データ無し or 不十分時）
        'タイマーが停止中
        If strRx = "" Then
            'データを受信していない場合
            'エラー終了
            Return ""
        End If


        ' For example, sending "ABC" with a CR gives intLen 4, so Mid from position 5 drops the
        ' echoed "ABC\r".
        If ECHO Then
            '行頭のエコーバック分を削除
            strRx = Mid(strRx, intLen + 1)
        End If

        '制御文字の削除
        strRx = System.Text.RegularExpressions.Regex.Replace(strRx, "\x0d\x0a", "")

        '終了
        Return strRx

    End Function

    '関数名：SioSendBinData
    '機能  ：主にAPCとの２進データの送受信を行う
    '戻り値：True:正常終了　False:異常終了
    '第1引数:byte(pTxBuff)を指定。
    '第2引数:byte(pRxBuff())を指定。
    '第3引数:送信バイト数
    '第4引数:受信データのバイト数
    '第5引数:受信タイムアウト
    Public Function SioSendBinData(ByVal TxBuff() As Byte, ByRef RxBuff() As Byte, ByVal intTxCount As Integer, ByVal intRxCount As Integer, ByVal intTimeOut As Integer) As Boolean

        Dim intRxRet As Integer  '受信データの数
        Dim intRxNum As Integer  '一時保存用
        Dim i As Integer         '汎用カウンタ
        Dim bRx() As Byte        '一時使用用データ領域


        '関数戻り値の初期化
        For i = 0 To intRxCount - 1
            ' RxBuff must already hold at least intRxCount elements.
            RxBuff(i) = &HFE
        Next

        'シリアルポートのオープンに失敗した場合
        If SioOpen() = False Then
            'エラー終了
            Return False
        End If


        '一時使用用データ領域の大きさをセット
        If ECHO Then
            ' Echoed request bytes arrive before the reply, so 3 sent and 5 expected means waiting
            ' for 8 bytes.
            intRxNum = intTxCount + intRxCount
        Else
            intRxNum = intRxCount
        End If

        'データ領域を再定義
        ReDim bRx(intRxNum - 1)

        '送信
        port.Write(TxBuff, 0, intTxCount)

        'タイムアウト時間をセットする
        tm.Interval = intTimeOut
        'タイマーをスタートさせる
        tm.Start()

        Do While tm.Enabled
            'タイマーの作動中は応答の受信を試みて行く

            '他の処理を優先
            Application.DoEvents()

            '受信予定データ数と現在のデータ数を比較して打ち切り判定を行う
            intRxRet = port.BytesToRead
            ' Reads only after the full expected count is buffered, then disables the timer to
            ' leave the loop.
            If intRxRet >= intRxNum Then
                intRxRet = port.Read(bRx, 0, intRxNum)
                tm.Enabled = False
            End If
        Loop
        ' On timeout intRxRet still holds the last short BytesToRead count, so the call fails and
        ' RxBuff keeps its &HFE fill.
        If intRxRet < intRxNum Then Return False

        If ECHO Then
            'エコーあり
            'エコーバック部分の削除を行う
            For i = 0 To intRxCount - 1
                ' The reply begins at index intTxCount of bRx, after the echoed request bytes.
                RxBuff(i) = bRx(intTxCount + i)
            Next

        Else
            'エコーなし
            For i = 0 To intRxCount - 1
                RxBuff(i) = bRx(i)
            Next

        End If


        Return True
    End Function

End Module
