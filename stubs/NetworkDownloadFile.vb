' Stand-in for one member of Mono's Visual Basic run-time, compiled into ObneBex only where the build
' does not run on Windows (see ObneBex.vbproj): My.Computer.Network.DownloadFile with showUI True
' fails there, since the constructor of its progress dialog throws before the download starts. This
' DownloadFile downloads the same way without the progress dialog; the callers stay as they are.
Namespace My

    Partial Friend Class MyComputer
        Private ReadOnly clsNetwork As New NetworkWithoutProgressDialog

        Public Shadows ReadOnly Property Network As NetworkWithoutProgressDialog
            Get
                Return clsNetwork
            End Get
        End Property
    End Class

    Friend Class NetworkWithoutProgressDialog
        Inherits Microsoft.VisualBasic.Devices.Network

        Public Overloads Sub DownloadFile(address As String, destinationFileName As String, userName As String, password As String,
                                          showUI As Boolean, connectionTimeout As Integer, overwrite As Boolean,
                                          onUserCancel As Microsoft.VisualBasic.FileIO.UICancelOption)
            MyBase.DownloadFile(address, destinationFileName, userName, password, False, connectionTimeout, overwrite, onUserCancel)
        End Sub
    End Class

End Namespace
