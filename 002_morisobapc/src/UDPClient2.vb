Imports System.Net
Imports System.Net.Sockets

Public Class UDPClient2
    Inherits UdpClient

    Sub New(ByVal port As Integer)
        MyBase.New()
        'Mono はソケットを既定で再利用可にするので、使用中のポートでも開けてしまう
        MyBase.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, False)
        MyBase.Client.Bind(New IPEndPoint(IPAddress.Any, port))
    End Sub

    Public Overloads Function Receive(ByRef remoteEP As IPEndPoint) As Byte()
        If MyBase.Client.Poll(0, SelectMode.SelectRead) Then Return MyBase.Receive(remoteEP)
        Return Nothing
    End Function

End Class
