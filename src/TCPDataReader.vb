' Receives a line-delimited JSON feed over TCP and turns it into typed update events. Connect
' opens the socket and ListenASync starts a chain of asynchronous reads; each ReadASync callback
' decodes its bytes as UTF-8, queues the text in IncommingBuffer and starts the next read. A
' worker thread started by the constructor drains that queue, splits the text on line feeds, keeps
' any unfinished tail in ParseBuffer and deserializes finished lines with Newtonsoft.Json. A
' dropped connection goes through Resetconnection, whose timer calls Connect again, until
' Disconnect sets ClosingDown, which also ends the worker loop. Events are raised on the read
' callback, timer and worker threads, not on the caller's thread.
Imports System.Net.Sockets
Imports System.IO
Imports System.Text

Public Class TCPDataReader

    ''' <summary>
    ''' A buffer for reading data
    ''' </summary>
    Private Const DATA_BUFFER_SIZE As Integer = 10240

    ''' <summary>
    ''' Event raised when new data is received
    ''' </summary>
    Public Event OnReceiveBroadcast(ByVal UpdatePack As StreamUpdateObject)
    Public Event OnReveiceContestant(ByVal UpdatePack As StreamUpdateContestantObject)
    Public Event OnError(ByVal Message As String, ByVal Body As String)
    Public Event OnInfo(ByVal Message As String)
    Public Event DumpData(ByVal Message As String)
    Public Event OnReceiveKeepAlive()

    ''' <summary>
    ''' The network client that contains the data
    ''' </summary>
    Public Client As TcpClient
    ''' <summary>
    ''' Defaults only; Connect overwrites both with its arguments, and OnTimer reconnects with
    ''' whatever they then hold.
    ''' </summary>
    Public Property Server As String = "feed.racetiming.example"
    Public Property Port As Integer = 11112

    Private DataBuffer As Byte()

    Private MyStream As Stream
    ''' <summary>
    ''' Holds text carried between worker passes: an update line still missing its EOF marker, or
    ''' the unterminated last piece of a split. Only the worker thread reads or writes it.
    ''' </summary>
    Private ParseBuffer As String = ""
    ''' <summary>
    ''' Recreated on every ListenASync, so a partial character left from a dropped connection is not
    ''' joined to bytes of the new one.
    ''' </summary>
    Private Utf8Decoder As Decoder

    Private tmrReconnect As Threading.Timer
    Private TimerDelegate As System.Threading.TimerCallback
    ''' <summary>
    ''' Shared by Connect, ListenASync and the read callback; while it is True, Connect does not
    ''' report a failed attempt, so a run of failing reconnects reports only its first failure until
    ''' a connect succeeds and clears it.
    ''' </summary>
    Private HasError As Boolean = False

    ''' <summary>
    ''' Hands decoded chunks from the read callback thread to the worker thread; chunks keep read
    ''' order because each read starts only after the previous one has ended.
    ''' </summary>
    Private IncommingBuffer As New System.Collections.Concurrent.BlockingCollection(Of String)

    Private MyWorkerThread As Threading.Thread

    ''' <summary>
    ''' Only read here, in the DumpData message built by ReadASync.
    ''' </summary>
    Private _lMsgNr As Int64
    Public Property lMsgNr As Long
        Get
            Return _lMsgNr
        End Get
        Set(value As Long)
            _lMsgNr = value
        End Set
    End Property

    ''' <summary>
    ''' Checked by the worker loop and by Resetconnection; once True, neither continues.
    ''' </summary>
    Private _ClosingDown As Boolean = False
    Public Property ClosingDown As Boolean
        Get
            Return _ClosingDown
        End Get
        Set(value As Boolean)
            _ClosingDown = value
        End Set
    End Property

    ''' <summary>
    ''' Connect to the data stream
    ''' </summary>
    ''' <param name="sServer"></param>
    ''' <param name="iPort"></param>
    Sub Connect(ByVal sServer As String, ByVal iPort As Integer)

        Server = sServer
        Port = iPort

        Try

            ' The TcpClient constructor resolves the host and connects synchronously, so Connect
            ' blocks its caller, including the timer thread on a reconnect, until it succeeds or
            ' throws. Exception types other than the two caught below propagate to the caller.
            Client = New TcpClient(Server, Port)

            Client.ReceiveTimeout = 5000

            RaiseEvent OnInfo("Connected to host.")

            HasError = False
            ListenASync()

        Catch ex As ArgumentNullException
            If HasError = False Then
                RaiseEvent OnError("TCPDataReader.ArgumentNullException:", ex.Message)
                HasError = True
            End If
            Resetconnection()

        Catch ex As SocketException
            If HasError = False Then
                RaiseEvent OnError("TCPDataReader.SocketException:", ex.Message)
                HasError = True
            End If
            Resetconnection()
        End Try

    End Sub

    ''' <summary>
    ''' End the Connection
    ''' </summary>
    Sub Disconnect()

        ' This stops the worker loop and any reconnect, scheduled or still to come.
        ClosingDown = True

        Try
            ' tmrReconnect is Nothing if no reconnect was ever scheduled; the empty catches let
            ' Disconnect run to the end in that case and when Client is already Nothing.
            tmrReconnect.Dispose()
            tmrReconnect = Nothing
        Catch ex As Exception

        End Try

        Try
            ' Dropping the reference does not stop the thread; the worker leaves its loop on its
            ' next check of ClosingDown, within about 500 ms when idle.
            MyWorkerThread = Nothing
        Catch ex As Exception

        End Try


        Try
            ' Closing ends a pending read, and the callback's Resetconnection then returns at once
            ' because ClosingDown was set first.
            Client.Close()
        Catch ex As Exception
        End Try

        Try
            Client = Nothing
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Resetconnection()
        ' After Disconnect a failing read or connect must not bring the connection back.
        If ClosingDown Then Exit Sub

        RaiseEvent OnError("TCPDataReader.JSON Reader :: Connection dropped, retrying in 1 second...", "")

        TimerDelegate = New System.Threading.TimerCallback(AddressOf OnTimer)
        ' Due in 1000 ms with a 10000 ms period, but OnTimer disposes the timer on its first tick,
        ' so each scheduled attempt runs once; a failed Connect calls Resetconnection again and
        ' creates a fresh timer.
        tmrReconnect = New System.Threading.Timer(TimerDelegate, Nothing, 1000, 10000)

    End Sub

    Private Sub OnTimer(state As Object)

        Try
            tmrReconnect.Dispose()
        Catch ex As Exception

        End Try
        Try
            ' Client may be Nothing here, in which case the empty catch skips the assignment,
            ' which is then not needed.
            Client.Close()
            Client = Nothing
        Catch ex As Exception

        End Try

        Try
            MyStream = Nothing
        Catch ex As Exception

        End Try

        ' Reuses the Server and Port stored by the previous Connect call.
        Connect(Server, Port)


    End Sub

    ''' <summary>
    ''' Start listening to the stream.
    ''' </summary>
    Private Sub ListenASync()

        Try
            MyStream = Client.GetStream()
            Utf8Decoder = Encoding.UTF8.GetDecoder()

            ' DATA_BUFFER_SIZE is the upper bound, not the length, so each buffer holds 10241
            ' bytes.
            DataBuffer = New Byte(DATA_BUFFER_SIZE) {}
            ' The buffer is passed as the async state so ReadASync can recover it and reuse it for
            ' the next read.
            MyStream.BeginRead(DataBuffer, 0, DataBuffer.Length, New AsyncCallback(AddressOf ReadASync), DataBuffer)
        Catch ex As Exception
            RaiseEvent OnError("TCPDataReader.ListenASync:", ex.ToString + vbCrLf + ex.Message)
            HasError = True
            Resetconnection()
        End Try

    End Sub

    ''' <summary>
    ''' Callback subroutine for async reading
    ''' </summary>
    ''' <param name="ar"></param>
    ''' <remarks></remarks>
    Private Sub ReadASync(ByVal ar As IAsyncResult)
        Dim DataBuffer As Byte()
        Dim bytesRead As Integer

        Try
            DataBuffer = TryCast(ar.AsyncState, Byte())
            ' EndRead returns 0 once the remote side has closed; that chunk still passes through
            ' the decode step, queues an empty string that adds nothing to ParseBuffer, and then
            ' leads to a reset.
            bytesRead = MyStream.EndRead(ar)

            ' The remote side closed the connection
            If bytesRead = 0 Then
                HasError = True
            End If

            Dim DataLine As String

            ' The decoder keeps the first bytes of a character that the next read completes.
            Dim DataChars(Utf8Decoder.GetCharCount(DataBuffer, 0, bytesRead) - 1) As Char
            ' The array above is sized by GetCharCount to fit exactly, and with zero bytes its
            ' upper bound is -1, so it is empty. For example, if a read ends after two bytes of a
            ' three-byte character, neither byte is counted now and the character opens the next
            ' chunk.
            Utf8Decoder.GetChars(DataBuffer, 0, bytesRead, DataChars, 0)
            DataLine = New String(DataChars)
            IncommingBuffer.Add(DataLine)

            ' Raised once per chunk, not per message; it carries the UTC time and lMsgNr, not the
            ' received text.
            RaiseEvent DumpData(Format(Now.ToUniversalTime, "dd-MM-yy HH:mm:ss.fff") + " OUT:" & lMsgNr & vbCrLf)

        Catch ex As Exception
            RaiseEvent OnError("TCPDataReader.ReadASync :: Unable to parse data:", ex.ToString + vbCrLf + ex.Message)
            DataBuffer = New Byte(DATA_BUFFER_SIZE) {}
            HasError = True
        End Try

        ' The next read is started only here, after the current chunk is queued, so at most one
        ' read is outstanding per connection.
        If HasError = False Then
            Try
                MyStream.BeginRead(DataBuffer, 0, DataBuffer.Length, New AsyncCallback(AddressOf ReadASync), DataBuffer)
            Catch ex As Exception
                RaiseEvent OnError("TCPDataReader.ReadASync :: Unable to reconnect to stream:", ex.ToString + vbCrLf + ex.Message)
                DataBuffer = New Byte(DATA_BUFFER_SIZE) {}
                HasError = True
            End Try
        Else
            Resetconnection()
        End If
    End Sub

    Private Sub threadProcWorkLoad()

        Dim count As Integer = 0
        Dim iMsg As Long = 0

        RaiseEvent OnInfo("TCPDataReader.threadProcWorkLoad :: Starting up.")

        ' Runs from construction, before Connect is called, polling the queue and sleeping 500 ms
        ' whenever it is empty.
        Do While ClosingDown = False
            If IncommingBuffer.Count > 0 Then

                Do While IncommingBuffer.Count > 0
                    Dim DataLine As String
                    ' TryTake without a timeout does not block; this loop joins every chunk queued
                    ' so far onto any text left from the previous pass.
                    Do While (IncommingBuffer.Count > 0)
                        If IncommingBuffer.TryTake(DataLine) Then
                            ParseBuffer &= DataLine
                        Else
                            ' Do Niks .... Work with what you have
                        End If

                    Loop

                    If ParseBuffer <> "" Then
                        ' Haal alle complete regels uit de ParseBuffer
                        Dim LineList As List(Of String)

                        ' The text after the last line feed becomes the last element: "A" & vbLf &
                        ' "{""UpdateType"":""Bro" splits into A and the partial update, while text
                        ' ending in a line feed ends with "" and that piece is skipped.
                        LineList = ParseBuffer.Split(vbLf).ToList
                        ' Cleared before the loop so that only the pieces the loop puts back
                        ' survive to the next pass.
                        ParseBuffer = ""

                        For Each sLine As String In LineList

                            ' Don't process empty lines
                            If Trim(sLine) = "" Then
                                Continue For
                            End If

                            If sLine.Contains("{""UpdateType"":""") Then

                                ' The EOF marker shows the update is complete; a line with the
                                ' header but no marker is stored as a tail for the next chunk to
                                ' extend. Complete updates of any type other than Broadcast or
                                ' ContestantUpdate raise no event.
                                If sLine.Contains(("""Line"":""EOF""}")) Then
                                    If (sLine.Contains("{""UpdateType"":""Broadcast""")) Then
                                        Try
                                            Dim UpdatePack As StreamUpdateObject

                                            ' A deserialization error is reported with the
                                            ' offending line and does not stop the loop over the
                                            ' other lines.
                                            UpdatePack = Newtonsoft.Json.JsonConvert.DeserializeObject(Of StreamUpdateObject)(sLine)

                                            If UpdatePack IsNot Nothing Then
                                                RaiseEvent OnReceiveBroadcast(UpdatePack)
                                            End If
                                        Catch ex As Exception
                                            ' Bah, jammer dan
                                            RaiseEvent OnError("TCPDataReader.threadProcWorkLoad :: JSON Error detected (Broadcast):", ex.ToString + vbCrLf + ex.Message + vbCrLf + vbCrLf + "[" + sLine + "]")
                                        End Try
                                    ElseIf (sLine.Contains("{""UpdateType"":""ContestantUpdate""")) Then
                                        Try
                                            Dim ContestantpUpdatePack As StreamUpdateContestantObject

                                            ContestantpUpdatePack = Newtonsoft.Json.JsonConvert.DeserializeObject(Of StreamUpdateContestantObject)(sLine)

                                            If ContestantpUpdatePack IsNot Nothing Then
                                                RaiseEvent OnReveiceContestant(ContestantpUpdatePack)
                                                iMsg += 1
                                            End If
                                        Catch ex As Exception
                                            ' Bah, jammer dan
                                            RaiseEvent OnError("TCPDataReader.threadProcWorkLoad :: JSON Error detected (Contestant Update):", ex.ToString + vbCrLf + ex.Message + vbCrLf + "[" + sLine + "]")
                                        End Try
                                    End If
                                Else
                                    ParseBuffer = sLine
                                End If
                            Else
                                ' A line without an update header counts as a keep-alive only if
                                ' it carries a Timestamp field. The last piece, not yet ended by a
                                ' line feed, is kept for the next chunk to complete. Anything else
                                ' is reported as malformed.
                                If sLine.Contains("{""Timestamp"":") Then
                                    RaiseEvent OnReceiveKeepAlive()
                                ElseIf sLine Is LineList(LineList.Count - 1) Then
                                    ' Is compares references, so this branch is taken only for the
                                    ' element that the split placed last.
                                    ParseBuffer = sLine
                                Else
                                    RaiseEvent OnError("TCPDataReader.threadProcWorkLoad :: Malformed package discovered (no header).", "[" + sLine + "]")
                                End If
                            End If

                            count += 1
                        Next
                    End If
                Loop

            Else
                System.Threading.Thread.Sleep(500)
            End If

        Loop
        ' Reported through OnError even though the loop ends here only after ClosingDown is set.
        RaiseEvent OnError("TCPDataReader.threadProcWorkLoad :: Shutting down.", "")
    End Sub

    Public Sub New()
        ' Each instance starts its own worker; a new Thread is a foreground thread by default, so
        ' it can keep the process alive until Disconnect sets ClosingDown.
        MyWorkerThread = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf threadProcWorkLoad))
        MyWorkerThread.Start()
    End Sub

End Class
