''' <summary>
''' Passes message &amp;H80FD to Form1.Check, which Form1 registers this window to receive, once
''' SetFormStyle(True) turns on notify-message delivery.
''' </summary>
Public Class Form2

    Sub SetFormStyle(ByVal val As Boolean)

        Me.SetStyle(ControlStyles.EnableNotifyMessage, val)

    End Sub

    Protected Overrides Sub OnNotifyMessage(ByVal m As Message)

        If m.Msg = &H80FD Then
            ' Check handles only the first message until the next print resets bErrorHandled.
            Form1.Check()
        End If

        MyBase.OnNotifyMessage(m)

    End Sub

End Class
