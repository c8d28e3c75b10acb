Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class LiveStreamTests
    Private Const BroadcastLine As String = "{""UpdateType"":""Broadcast"",""CurrentEvents"":[{""EventID"":7,""EventName"":""City Run"",""EventGUID"":""g7"",""CurrentClockTime"":1200,""RaceInfo"":[{""Distance"":""10km"",""Clock"":1150}]}],""Line"":""EOF""}"

    <Fact>
    Public Sub BroadcastSplitOverTwoWritesRaisesOnReceiveBroadcast()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim reader As New TCPDataReader
        Dim received As New BlockingCollection(Of StreamUpdateObject)
        AddHandler reader.OnReceiveBroadcast, Sub(pack) received.Add(pack)
        Try
            reader.Connect(IPAddress.Loopback.ToString, CType(listener.LocalEndpoint, IPEndPoint).Port)
            Using peer = listener.AcceptTcpClient()
                Dim bytes = Encoding.UTF8.GetBytes(BroadcastLine & vbLf)
                peer.GetStream().Write(bytes, 0, 60)
                Thread.Sleep(800)
                peer.GetStream().Write(bytes, 60, bytes.Length - 60)
                Dim pack As StreamUpdateObject = Nothing
                Assert.True(received.TryTake(pack, 10000))
                Dim evt = Assert.Single(pack.CurrentEvents)
                Assert.Equal("City Run", evt.EventName)
                Assert.Equal(1150, evt.RaceInfo(0).Clock)
            End Using
        Finally
            reader.Disconnect()
            listener.Stop()
        End Try
    End Sub
End Class
