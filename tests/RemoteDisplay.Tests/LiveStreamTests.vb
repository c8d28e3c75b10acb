Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class LiveStreamTests
    ''' <summary>
    ''' One complete broadcast for event 7 with one distance; CurrentClockTime (1200) and the
    ''' distance clock (1150) differ, so the assertion on 1150 proves the value was read from
    ''' RaceInfo rather than from the event.
    ''' </summary>
    Private Const BroadcastLine As String = "{""UpdateType"":""Broadcast"",""CurrentEvents"":[{""EventID"":7,""EventName"":""City Run"",""EventGUID"":""g7"",""CurrentClockTime"":1200,""RaceInfo"":[{""Distance"":""10km"",""Clock"":1150}]}],""Line"":""EOF""}"

    ''' <summary>
    ''' States are spelled "dq", "Dnf", "dns" and "Finished", only bib 1 has a "Start" checkpoint
    ''' (bib 4's is "start"), and bibs 2 and 3 lack most fields, so the assertions below pin how
    ''' each of these is read.
    ''' </summary>
    Private Const ContestantLine As String = "{""UpdateType"":""ContestantUpdate"",""ContestantUpdates"":[" &
        "{""BibNumber"":1,""FirstName"":""Ann"",""LastName"":""Smit"",""FullName"":""Ann Smit"",""Distance"":""10km"",""ContestantState"":""dq"",""LastCheckpointName"":""5km"",""LastCheckpointTime"":""0:20:00"",""Checkpoints"":[{""CheckpointName"":""Start"",""CheckpointResult"":""0:00:05"",""LapTimeString"":""0:00:05""},{""CheckpointName"":""5km"",""CheckpointResult"":""0:20:00"",""LapTimeString"":""0:19:55""}]}," &
        "{""BibNumber"":2,""ContestantState"":""Dnf"",""Checkpoints"":[{""CheckpointName"":""5km"",""CheckpointResult"":""0:21:00""}]}," &
        "{""BibNumber"":3,""ContestantState"":""dns"",""Checkpoints"":[]}," &
        "{""BibNumber"":4,""ContestantState"":""Finished"",""LastCheckpointName"":""Finish"",""LastCheckpointTime"":""0:41:00"",""Checkpoints"":[{""CheckpointName"":""start"",""CheckpointResult"":""0:00:07""}]}" &
        "],""EventID"":7,""EventGUID"":""g7"",""Line"":""EOF""}"

    ''' <summary>
    ''' Connects a TCPDataReader to a listener on this machine, hands both to the test and
    ''' disconnects the reader afterwards, so its worker thread ends.
    ''' </summary>
    Private Sub WithReader(test As Action(Of TCPDataReader, TcpListener, Func(Of TcpClient)))
        ' Port 0 lets the system pick a free port, which the connect function reads back from
        ' LocalEndpoint, so no test depends on a fixed port being free.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim reader As New TCPDataReader
        Try
            test(reader, listener, Function()
                                       reader.Connect(IPAddress.Loopback.ToString, CType(listener.LocalEndpoint, IPEndPoint).Port)
                                       Return listener.AcceptTcpClient()
                                   End Function)
        Finally
            reader.Disconnect()
            listener.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the text as it is, with no line end; callers add vbLf where a message ends, which
    ''' lets a test split one message over two writes.
    ''' </summary>
    Private Shared Sub Send(peer As TcpClient, text As String)
        Dim bytes = Encoding.UTF8.GetBytes(text)
        peer.GetStream().Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>
    ''' Cut 5 splits inside the "UpdateType" key, before the message type can be read; cut 60 splits
    ''' inside the first event's "EventName" key, after the type is complete.
    ''' </summary>
    <Theory>
    <InlineData(60)>
    <InlineData(5)>
    Public Sub BroadcastSplitOverTwoWritesRaisesOnReceiveBroadcast(cut As Integer)
        WithReader(Sub(reader, listener, connect)
                       Dim received As New BlockingCollection(Of StreamUpdateObject)
                       AddHandler reader.OnReceiveBroadcast, Sub(pack) received.Add(pack)
                       Using peer = connect()
                           Send(peer, BroadcastLine.Substring(0, cut))
                           ' The pause lets the reader receive the first part on its own, so a
                           ' line arriving in pieces is what gets tested.
                           Thread.Sleep(800)
                           Send(peer, BroadcastLine.Substring(cut) & vbLf)
                           Dim pack As StreamUpdateObject = Nothing
                           ' The collection carries the event over from the reader's thread, and
                           ' the timeout turns a missing event into a failure instead of a hang.
                           Assert.True(received.TryTake(pack, 10000))
                           Dim evt = Assert.Single(pack.CurrentEvents)
                           Assert.Equal("City Run", evt.EventName)
                           Assert.Equal(1150, evt.RaceInfo(0).Clock)
                       End Using
                   End Sub)
    End Sub

    <Fact>
    Public Sub ContestantUpdateBecomesContestantsWithStateNettoAndCheckpoints()
        WithReader(Sub(reader, listener, connect)
                       Dim received As New BlockingCollection(Of StreamUpdateContestantObject)
                       AddHandler reader.OnReveiceContestant, Sub(pack) received.Add(pack)
                       Using peer = connect()
                           Send(peer, ContestantLine & vbLf)
                           Dim pack As StreamUpdateContestantObject = Nothing
                           Assert.True(received.TryTake(pack, 10000))
                           Assert.Equal(7, pack.EventID)
                           Dim rows = pack.ContestantUpdates.Select(Function(c) New mContestantObject(Nothing, c)).ToList()

                           ' Case is expected not to matter, and the unknown state "Finished" is
                           ' expected as Normal.
                           Assert.Equal("DQ DNF DNS Normal", String.Join(" ", rows.Select(Function(r) r.ContestantState.ToString)))
                           ' Only bib 1, the one with a "Start" checkpoint, is expected as netto;
                           ' its DQ state doesn't change that, and bib 4's lower-case "start" is
                           ' expected not to count.
                           Assert.Equal({True, False, False, False}, rows.Select(Function(r) r.IsNetto))
                           Assert.Equal({"Start", "5km"}, rows(0).Checkpoints.Select(Function(c) c.CheckpointName))
                           Assert.Equal("0:19:55", rows(0).Checkpoints(1).CheckpointLapTime)
                           Assert.Equal("Ann Smit", rows(0).FullName)
                           ' Bib 4's only checkpoint is "start", so "Finish" here must come from
                           ' the message's own LastCheckpointName field.
                           Assert.Equal("Finish", rows(3).LastCheckpointName)
                       End Using
                   End Sub)
    End Sub

    <Fact>
    Public Sub KeepAliveAndHeaderlessLinesRaiseTheirEvents()
        WithReader(Sub(reader, listener, connect)
                       Dim keepAlives As New BlockingCollection(Of Boolean)
                       Dim errors As New BlockingCollection(Of String)
                       AddHandler reader.OnReceiveKeepAlive, Sub() keepAlives.Add(True)
                       AddHandler reader.OnError, Sub(message, body) errors.Add(body)
                       Using peer = connect()
                           ' Both lines go in one write: a line holding only a Timestamp is
                           ' expected as a keep-alive, and a line with neither UpdateType nor
                           ' Timestamp as an error.
                           Send(peer, "{""Timestamp"":""2026-12-15T10:00:00""}" & vbLf & "{""Something"":1}" & vbLf)
                           Dim alive As Boolean
                           Assert.True(keepAlives.TryTake(alive, 10000))
                           Dim body As String = Nothing
                           Assert.True(errors.TryTake(body, 10000))
                           Assert.Equal("[{""Something"":1}]", body)
                       End Using
                   End Sub)
    End Sub

    <Fact>
    Public Sub ReaderConnectsAgainAfterTheServerDropsTheConnection()
        WithReader(Sub(reader, listener, connect)
                       ' The server side closes the first connection at once; the reader is
                       ' expected to connect again by itself within 15 seconds, with no call from
                       ' the test.
                       connect().Close()
                       Dim again = listener.AcceptTcpClientAsync()
                       Assert.True(again.Wait(15000))
                       again.Result.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub ReaderStaysDisconnectedAfterDisconnectDuringARead()
        WithReader(Sub(reader, listener, connect)
                       Using peer = connect()
                           ' Disconnect comes while the reader waits for data; no reconnect is
                           ' expected within 3 seconds, and the second Disconnect in WithReader's
                           ' Finally must not throw.
                           reader.Disconnect()
                           Dim again = listener.AcceptTcpClientAsync()
                           Assert.False(again.Wait(3000))
                       End Using
                   End Sub)
    End Sub
End Class
