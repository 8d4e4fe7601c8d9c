''' <summary>
''' AHIS URL scheme. Cls_UdpRcvCmd holds one and calls no member.
''' </summary>
Public Class Cls_BellatraUrlSchema

End Class
