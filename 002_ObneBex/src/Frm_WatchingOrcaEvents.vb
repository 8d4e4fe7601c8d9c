''' <summary>
''' Hidden form that Frm_Main.chkStartWatchingOrcaEvents shows beside the port and folder links.
''' </summary>
Public Class Frm_WatchingOrcaEvents

End Class
