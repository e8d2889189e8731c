''' <summary>
''' Holds the shared model string and left-pads Hex output with zeros, so HexFix(10, 4) returns
''' "000A"; longer output is never truncated.
''' </summary>
Module Module1
    Public strModel As String 

    '値を指定桁数の16進文字列に変換する（上位桁は0で埋める）
    Public Function HexFix(ByVal val As Integer, ByVal digit As Integer) As String
        Dim strHex As String = Hex(val)
        Do While Len(strHex) < digit
            strHex = "0" & strHex
        Loop
        Return strHex
    End Function

End Module
