''' <summary>
''' Closes the version form when its Close button is pressed, and shows any error raised while
''' closing.
''' </summary>
Public Class Frm_Version

    Private Sub Cmd_Close_Click(sender As Object, e As EventArgs) Handles Cmd_Close.Click
        '
        On Error GoTo Cmd_Close_Click_Err
        '
        Me.Close()
        '
        Exit Sub
Cmd_Close_Click_Err:
        '
        Call ShowMsg_OnError(Err.Number, Err.Description, "Cmd_Close_Click")
        '
    End Sub

End Class
