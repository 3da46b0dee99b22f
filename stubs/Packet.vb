' Stand-in for the packet type of the packet-monitor host program that loads these plugins and
' hands them captured packets. That host is not rebuilt, and no member of Packet is called.
Namespace PackMon
    Public Class Packet
    End Class
End Namespace
