' Stand-in for one behaviour of Mono's Windows Forms, compiled into ObneBex only where the build does
' not run on Windows (see ObneBex.vbproj): there the NotifyIcon constructor does not add the icon to
' the form's components, so disposing Frm_Main leaves NotifyIcon1 undisposed, and its finalizer then
' hangs or crashes the process at exit (tray menu 終了). Frm_Main disposes the icon itself.
Partial Class Frm_Main

    Private Sub Frm_Main_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        NotifyIcon1.Dispose()
    End Sub

End Class
