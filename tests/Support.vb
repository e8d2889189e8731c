Imports System.IO
Imports System.Reflection
Imports System.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets the program's own Form1 (My.Forms.Form1), loaded as the program shows it.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    Protected f As Form1 = ShowForm1()
    Protected Shared ReadOnly sjis As Encoding = Encoding.GetEncoding("shift_jis")

    Protected Shared Function ShowForm1() As Form1
        Dim form As Form1 = DPM60_win.My.Forms.Form1
        form.Show()
        Return form
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        f.Close()
    End Sub

    ''' <summary>Calls a private member of target.</summary>
    Protected Shared Function Run(target As Object, name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    ''' <summary>
    ''' Runs action and answers what it opens: a message box is read and closed, a file dialog is
    ''' given path and accepted. Returns the texts of the message boxes.
    ''' </summary>
    Protected Shared Function Answering(action As Action, Optional path As String = Nothing) As List(Of String)
        Dim boxes As New List(Of String)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick,
            Sub()
                For Each d As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    Dim text As FieldInfo = d.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If text IsNot Nothing Then
                        boxes.Add(text.GetValue(d))
                        d.Close()
                    ElseIf d.GetType().Name = "DialogForm" Then
                        d.ActiveControl.Text = path
                        CType(d.AcceptButton, Button).PerformClick()
                    End If
                Next
            End Sub
        t.Start()
        action()
        t.Stop()
        Return boxes
    End Function

    ''' <summary>The eight cells of a row, Nothing read as "".</summary>
    Protected Function Row(ch As Integer) As String()
        Return Enumerable.Range(0, 8).Select(Function(c) If(CStr(f.dgv(c, ch).Value), "")).ToArray()
    End Function

    Protected Sub SetRow(ch As Integer, ParamArray cells As String())
        For c = 0 To cells.Length - 1
            f.dgv(c, ch).Value = cells(c)
        Next
    End Sub

    Protected Shared Function TempPath(ext As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ext)
    End Function
End Class

''' <summary>
''' Starts the stand-in receiver (stubs/Receiver) on a memory image and points SerialIO at it.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Public ReadOnly Image As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".bin")
    Public ReadOnly Log As New StringBuilder
    Private ReadOnly proc As Process

    Public Sub New(Optional mem As Byte() = Nothing)
        If mem IsNot Nothing Then File.WriteAllBytes(Image, mem)
        Dim link As String = Path.Combine(Path.GetTempPath(), "dpm60win-tests-tty")
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Receiver.exe")
        Dim ready As New Threading.ManualResetEventSlim
        proc = New Process With {.StartInfo = New ProcessStartInfo("mono", $"""{exe}"" ""{Image}"" ""{link}""") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}}
        AddHandler proc.OutputDataReceived,
            Sub(s, e)
                SyncLock Log
                    Log.AppendLine(e.Data)
                End SyncLock
                If e.Data IsNot Nothing AndAlso e.Data.StartsWith("READY") Then ready.Set()
            End Sub
        proc.Start()
        proc.BeginOutputReadLine()
        Assert.True(ready.Wait(30000), "the stand-in receiver did not start")
        SerialIO.COMM = link
    End Sub

    ''' <summary>Sends a signal (STOP, CONT) to the stand-in.</summary>
    Public Sub Signal(name As String)
        Process.Start("kill", "-" & name & " " & proc.Id).WaitForExit()
    End Sub

    Public Function Memory() As Byte()
        Return File.ReadAllBytes(Image)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        proc.Kill()
        proc.WaitForExit()
    End Sub
End Class
