Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class ReceiverTests
    <Fact>
    Public Sub DatagramOnPort9091RaisesReceiveMessage()
        Dim receiver As New mReceiver
        Dim messages As New BlockingCollection(Of String)
        AddHandler receiver.ReceiveMessage, Sub(message) messages.Add(message)
        ' The datagram goes out only after StartListening, since UDP drops a datagram that reaches
        ' port 9091 before a socket is bound there.
        receiver.StartListening()
        Using sender As New UdpClient
            Dim bytes = Encoding.ASCII.GetBytes("UPDATE=101=timing-host")
            sender.Send(bytes, bytes.Length, New IPEndPoint(IPAddress.Loopback, 9091))
        End Using
        Dim received As String = Nothing
        ' The message arrives on another thread; the timeout makes a missing one fail rather than
        ' hang.
        Assert.True(messages.TryTake(received, 10000))
        Assert.Equal("UPDATE=101=timing-host", received)
    End Sub
End Class
