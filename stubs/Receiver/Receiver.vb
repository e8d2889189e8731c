' Stand-in receiver: a plain stand-in for the device, not a part of the program.
' It answers what Form1, SerialIO and RX113_CPU send, over a pseudo-terminal linked under a
' name of the port list, and keeps the receiver's 1 MB address space (channels from &H20000,
' &H80 bytes each; flash from &H80000) in a file, all FF when new, written back on each change.
' Usage: mono Receiver.exe IMAGE [LINK]   (LINK: /dev/ttyUSB0 by default)
' Each command it receives is printed on a line of its own.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

Module Receiver
    <DllImport("libc")> Private Function posix_openpt(flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function grantpt(fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function unlockpt(fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function ptsname(fd As Integer) As IntPtr
    End Function
    <DllImport("libc")> Private Function open(path As String, flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function read(fd As Integer, buf As Byte(), count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Function write(fd As Integer, buf As Byte(), count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Function tcgetattr(fd As Integer, termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Sub cfmakeraw(termios As Byte())
    End Sub
    <DllImport("libc")> Private Function tcsetattr(fd As Integer, action As Integer, termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Function symlink(target As String, link As String) As Integer
    End Function
    <DllImport("libc")> Private Function unlink(path As String) As Integer
    End Function

    Private Const O_RDWR As Integer = 2
    Private Const O_NOCTTY As Integer = &H100
    Private Const FRAME As Integer = 1032

    Private mem(&HFFFFF) As Byte
    Private image As FileStream
    Private master As Integer
    Private flashMode As Boolean

    Sub Main(args As String())
        Dim link As String = If(args.Length > 1, args(1), "/dev/ttyUSB0")
        If File.Exists(args(0)) Then
            mem = File.ReadAllBytes(args(0))
        Else
            For i = 0 To mem.Length - 1
                mem(i) = &HFF
            Next
        End If
        image = New FileStream(args(0), FileMode.OpenOrCreate, FileAccess.ReadWrite)
        If image.Length = 0 Then Store(0, mem.Length)

        master = posix_openpt(O_RDWR Or O_NOCTTY)
        If master < 0 OrElse grantpt(master) <> 0 OrElse unlockpt(master) <> 0 Then
            Throw New IOException("no pseudo-terminal")
        End If
        Dim slave As String = Marshal.PtrToStringAnsi(ptsname(master))
        ' Raw, as a real port is, and the other end held open, so that the program may close and
        ' reopen the port without the terminal hanging up.
        Dim termios(255) As Byte
        tcgetattr(master, termios)
        cfmakeraw(termios)
        tcsetattr(master, 0, termios)
        open(slave, O_RDWR Or O_NOCTTY)
        unlink(link)
        If symlink(slave, link) <> 0 Then Throw New IOException("cannot link " & link)
        Console.WriteLine("READY " & link & " -> " & slave)

        Dim pending As New List(Of Byte)
        Dim buf(4095) As Byte
        Do
            Dim n As Integer = read(master, buf, New IntPtr(buf.Length)).ToInt32()
            If n <= 0 Then Exit Do
            pending.AddRange(buf.Take(n))
            Do
                If flashMode Then
                    If pending.Count < FRAME Then Exit Do
                    Flash(pending.GetRange(0, FRAME).ToArray())
                    pending.RemoveRange(0, FRAME)
                Else
                    Dim cr As Integer = pending.IndexOf(13)
                    If cr < 0 Then Exit Do
                    Command(Encoding.ASCII.GetString(pending.ToArray(), 0, cr).Trim(ChrW(10)))
                    pending.RemoveRange(0, cr + 1)
                End If
            Loop
        Loop
    End Sub

    Private Sub Command(line As String)
        Console.WriteLine(line)
        Dim m As Match = Regex.Match(line, "^AL~F([0-9A-F]+)([MW])([0-9A-F]*)$")
        If line = "AL" OrElse line = "AL~DJ-X100" OrElse line = "AL~RESTART" Then
            Reply("OK")
        ElseIf line = "AL~FLASH" Then
            flashMode = True
            Reply("CT")
        ElseIf m.Success AndAlso m.Groups(2).Value = "M" Then
            Dim adr As Integer = Convert.ToInt32(m.Groups(1).Value, 16)
            Reply(BitConverter.ToString(mem, adr, 256).Replace("-", ""))
        ElseIf m.Success Then
            Dim adr As Integer = Convert.ToInt32(m.Groups(1).Value, 16)
            Dim data As String = m.Groups(3).Value
            For i = 0 To data.Length \ 2 - 1
                mem(adr + i) = Convert.ToByte(data.Substring(i * 2, 2), 16)
            Next
            Store(adr, data.Length \ 2)
            Reply("OK")
        End If
    End Sub

    ' Bytes 0-1 FF FE, 2-3 the command, 4-6 the address (big-endian), 7-1030 data, 1031 the low
    ' byte of the sum of bytes 2-1030. A frame with a bad sum gets no answer.
    Private Sub Flash(f As Byte())
        Dim sum As Integer = 0
        For i = 2 To FRAME - 2
            sum += f(i)
        Next
        Dim cmd As String = Encoding.ASCII.GetString(f, 2, 2)
        Console.WriteLine("FRAME " & cmd)
        If (sum And &HFF) <> f(FRAME - 1) Then Return
        If cmd = "BE" Then
            For i = &H80000 To &HFFFFF
                mem(i) = &HFF
            Next
            Store(&H80000, &H80000)
        ElseIf cmd = "PG" Then
            Dim adr As Integer = f(4) * &H10000 + f(5) * &H100 + f(6)
            Array.Copy(f, 7, mem, adr, 1024)
            Store(adr, 1024)
        ElseIf cmd = "ED" Then
            flashMode = False
        End If
        Reply(cmd)
    End Sub

    Private Sub Store(adr As Integer, count As Integer)
        image.Seek(adr, SeekOrigin.Begin)
        image.Write(mem, adr, count)
        image.Flush()
    End Sub

    Private Sub Reply(text As String)
        Dim b As Byte() = Encoding.ASCII.GetBytes(text & vbCrLf)
        write(master, b, New IntPtr(b.Length))
    End Sub
End Module
