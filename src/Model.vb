''' <summary>
''' On OK, stores one of two model strings in the shared strModel by checked radio button and
''' closes; otherwise stays open.
''' </summary>
Public Class Model


    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        If rdoModelS70.Checked Then

            strModel = "DJ-DPS70"
            Me.Close()

        ElseIf rdoModelBU70D.Checked Then

            strModel = "DJ-BU70D"
            Me.Close()

        Else

        End If
    End Sub
End Class
