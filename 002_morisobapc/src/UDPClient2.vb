Imports System.Net
Imports System.Net.Sockets

Public Class UDPClient2
    Inherits UdpClient

    Sub New(ByVal port As Integer)
        MyBase.New(port)
    End Sub

    Public Overloads Function Receive(ByRef remoteEP As IPEndPoint) As Byte()
        If MyBase.Client.Available <> 0 Then Return MyBase.Receive(remoteEP)
        Return Nothing
    End Function

End Class
