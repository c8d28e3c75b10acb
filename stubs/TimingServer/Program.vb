' Stand-in timing server, for this machine only. It plays the three servers RemoteDisplay talks
' to and computes all it sends from race.json and the clock:
'   - the live stream (TCP, one JSON message a line) on --stream-port (Settings.txt's LivestreamPort),
'   - the results web service (SOAP over HTTP, basicHttpBinding) at --service-url (app.config's endpoint),
'   - the local timing server's UDP announcements, sent to --udp-target (the program listens on 9091),
'     and its own live stream on --local-address at the same port: the file's first event as -99.
Imports System.Runtime.Serialization
Imports System.Xml
Imports System.Xml.Linq
Imports Newtonsoft.Json

Module Program
    Private MyRace As Race
    Private ReadOnly Clients As New List(Of TcpClient)
    Private ReadOnly LocalClients As New List(Of TcpClient)
    Private StreamListener As TcpListener
    Private LocalListener As TcpListener
    Private LocalAddress As String = "127.0.0.2"
    Private Udp As New UdpClient
    Private UdpHost As String = "localhost"
    Private UdpPort As Integer = 9091
    Private ReadOnly HostName As String = Dns.GetHostName()

    Sub Main(args As String())
        Dim sData = Path.Combine(AppContext.BaseDirectory, "race.json")
        Dim iStreamPort = 11111
        Dim sServiceUrl = "http://localhost:8733/ResultWebservice"
        For i = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--data" : sData = args(i + 1)
                Case "--stream-port" : iStreamPort = CInt(args(i + 1))
                Case "--service-url" : sServiceUrl = args(i + 1)
                Case "--local-address" : LocalAddress = args(i + 1)
                Case "--udp-target"
                    UdpHost = args(i + 1).Split(":"c)(0)
                    UdpPort = CInt(args(i + 1).Split(":"c)(1))
            End Select
        Next
        MyRace = New Race(sData, Date.Now)

        StreamListener = New TcpListener(IPAddress.Loopback, iStreamPort)
        StreamListener.Start()
        LocalListener = New TcpListener(IPAddress.Parse(LocalAddress), iStreamPort)
        LocalListener.Start()
        Dim oService As New HttpListener
        Dim oUri As New Uri(sServiceUrl)
        ' The prefix is only scheme, host and port, so a request to any path on that port reaches
        ' the operations below, where a WCF service answers only at the address of its endpoint.
        oService.Prefixes.Add(oUri.Scheme & "://" & oUri.Host & ":" & oUri.Port & "/")
        oService.Start()
        Console.WriteLine("Live stream on port " & iStreamPort & " (local timing server on " & LocalAddress & "), results service at " & sServiceUrl & ", UDP to " & UdpHost & ":" & UdpPort)

        StartThread(Sub() AcceptStreamClients(StreamListener, Clients, False))
        StartThread(Sub() AcceptStreamClients(LocalListener, LocalClients, True))
        StartThread(Sub() ServeResults(oService))
        Announce("SERVERIP=" & LocalAddress & "=" & HostName)
        Tick()
    End Sub

    Private Sub StartThread(work As ThreadStart)
        Dim t As New Thread(work) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Announce(sMessage As String)
        Dim bytes = Encoding.ASCII.GetBytes(sMessage)
        Udp.Send(bytes, bytes.Length, UdpHost, UdpPort)
    End Sub

#Region "Live stream"
    ''' <summary>The local stream (bLocal) carries only the file's first event, as -99.</summary>
    Private Sub AcceptStreamClients(oListener As TcpListener, lClients As List(Of TcpClient), bLocal As Boolean)
        Do
            Dim oClient = oListener.AcceptTcpClient()
            Console.WriteLine("Stream client connected to " & oListener.LocalEndpoint.ToString & ".")
            SyncLock lClients
                lClients.Add(oClient)
            End SyncLock
            Send(BroadcastLine(Date.Now, bLocal), oClient)
        Loop
    End Sub

    ''' <summary>
    ''' Once a second: contestant updates for the passings that fell due, a broadcast every five
    ''' seconds and a keep-alive line otherwise; the SERVERIP announcement every thirty seconds.
    ''' The first event's updates also go to the local stream as -99, each announced by UPDATE.
    ''' </summary>
    Private Sub Tick()
        Dim dLast = MyRace.StartedAt
        Dim iTick = 0
        Do
            Thread.Sleep(1000)
            Dim dNow = Date.Now
            For Each evt In MyRace.Data.Events
                Dim lDue = MyRace.Rows(evt, dNow).Where(Function(r) PassedBetween(evt, r.BibNumber, dLast, dNow)).ToList()
                If lDue.Count > 0 Then
                    SendAll(JsonConvert.SerializeObject(New ContestantUpdateMessage With {.ContestantUpdates = lDue, .EventID = evt.EventID, .EventGUID = evt.EventGUID}), Clients)
                    If evt Is MyRace.FindEvent(-99) Then
                        SendAll(JsonConvert.SerializeObject(New ContestantUpdateMessage With {.ContestantUpdates = lDue, .EventID = -99, .EventGUID = evt.EventGUID}), LocalClients)
                        For Each r In lDue
                            Announce("UPDATE=" & r.BibNumber & "=" & HostName)
                        Next
                    End If
                End If
            Next
            iTick += 1
            For Each bLocal In {False, True}
                If iTick Mod 5 = 0 Then
                    SendAll(BroadcastLine(dNow, bLocal), If(bLocal, LocalClients, Clients))
                Else
                    SendAll(JsonConvert.SerializeObject(New With {.Timestamp = dNow.ToString("o")}), If(bLocal, LocalClients, Clients))
                End If
            Next
            If iTick Mod 30 = 0 Then Announce("SERVERIP=" & LocalAddress & "=" & HostName)
            dLast = dNow
        Loop
    End Sub

    Private Function PassedBetween(evt As RaceEvent, iBib As Integer, dFrom As Date, dTo As Date) As Boolean
        Dim c = MyRace.Data.Contestants.First(Function(x) x.EventID = evt.EventID AndAlso x.Bib = iBib)
        Dim dFromS = MyRace.Elapsed(evt, c.Distance, dFrom)
        Dim dToS = MyRace.Elapsed(evt, c.Distance, dTo)
        Return c.Passings.Any(Function(p) p.Seconds > dFromS AndAlso p.Seconds <= dToS)
    End Function

    Private Function BroadcastLine(dNow As Date, bLocal As Boolean) As String
        Dim oMsg As New BroadcastMessage
        For Each evt In If(bLocal, {MyRace.FindEvent(-99)}, MyRace.Data.Events.ToArray())
            Dim oEvt As New StreamEvent With {.EventID = If(bLocal, -99, evt.EventID), .EventName = evt.EventName, .EventGUID = evt.EventGUID, .EventDateLong = MyRace.StartedAt.Date.Ticks}
            For Each d In evt.Distances
                ' A distance's clock is its gun time in UTC ticks, 0 until the gun has gone.
                Dim lClock = If(MyRace.Elapsed(evt, d.Name, dNow) >= 0, MyRace.GunTime(evt, d.Name).ToUniversalTime.Ticks, 0)
                oEvt.RaceInfo.Add(New StreamRaceInfo With {.Distance = d.Name, .Clock = lClock})
            Next
            oEvt.CurrentClockTime = oEvt.RaceInfo.Where(Function(r) r.Clock > 0).Select(Function(r) r.Clock).DefaultIfEmpty(0).Min()
            oMsg.CurrentEvents.Add(oEvt)
        Next
        Return JsonConvert.SerializeObject(oMsg)
    End Function

    Private Sub SendAll(sLine As String, lClients As List(Of TcpClient))
        SyncLock lClients
            For Each oClient In lClients.ToList()
                If Not Send(sLine, oClient) Then lClients.Remove(oClient)
            Next
        End SyncLock
    End Sub

    Private Function Send(sLine As String, oClient As TcpClient) As Boolean
        Try
            Dim bytes = Encoding.UTF8.GetBytes(sLine & vbLf)
            oClient.GetStream().Write(bytes, 0, bytes.Length)
            Return True
        Catch ex As Exception
            Console.WriteLine("Stream client dropped.")
            oClient.Close()
            Return False
        End Try
    End Function
#End Region

#Region "Results service"
    Private Const Tempuri As String = "http://tempuri.org/"
    Private Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Private Sub ServeResults(oService As HttpListener)
        Do
            Dim ctx = oService.GetContext()
            Try
                Dim oRequest = XDocument.Load(ctx.Request.InputStream)
                ' The operation is read from the first element of the SOAP body; the SOAPAction
                ' header, which a basicHttpBinding service uses to pick its operation, is not
                ' looked at.
                Dim oCall = oRequest.Descendants(XName.Get("Body", SoapNs)).Elements().First()
                ' A client may name a task-based call after its method (GetResultsAsync): it is
                ' answered as GetResults, in a reply named as it asked.
                Dim sOperation = oCall.Name.LocalName
                Dim oResult As Object = Answer(If(sOperation.EndsWith("Async"), sOperation.Substring(0, sOperation.Length - 5), sOperation), Function(n) CStr(oCall.Elements().FirstOrDefault(Function(e) e.Name.LocalName = n)))
                WriteReply(ctx, sOperation, oResult)
            Catch ex As Exception
                Console.WriteLine("Results service: " & ex.Message)
                ' A failing call gets status 500 with an empty body and no SOAP fault inside,
                ' unlike a WCF service, which puts a fault in its 500 replies.
                ctx.Response.StatusCode = 500
                ctx.Response.Close()
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' The operations the program calls. Distance, Category and Affiliation filter the rows unless
    ''' they are empty or "All", the program's no-filter value that the event meta lists first among
    ''' categories and affiliations; places are positions in the filtered, sorted list.
    ''' </summary>
    Private Function Answer(sOperation As String, Arg As Func(Of String, String)) As Object
        Dim evt = MyRace.FindEvent(CInt(Arg("EventID")))
        Dim lRows = If(evt Is Nothing, New List(Of ContestantRow), MyRace.Rows(evt, Date.Now))
        Select Case sOperation
            Case "Ping"
                Return "pong"
            Case "GetEventMeta"
                Return New EventMetaRow With {
                    .EventID = CInt(Arg("EventID")),
                    .Distances = lRows.Select(Function(r) r.Distance).Distinct().ToArray(),
                    .Categories = {"All"}.Concat(lRows.Select(Function(r) r.Category).Distinct()).ToArray(),
                    .Affiliations = {"All"}.Concat(lRows.Select(Function(r) r.Affiliation).Distinct()).ToArray()}
            Case "GetResultsBib"
                Return lRows.FirstOrDefault(Function(r) r.BibNumber = CInt(Arg("iBib")))
            Case "GetResults"
                Dim lFiltered = lRows.Where(Function(r) Matches(Arg("Distance"), r.Distance) AndAlso Matches(Arg("Category"), r.Category) AndAlso Matches(Arg("Affiliation"), r.Affiliation))
                Dim lSorted = Race.Sorted(lFiltered, Arg("SortOn"))
                For i = 0 To lSorted.Count - 1
                    lSorted(i).Place = i + 1
                Next
                Return lSorted.ToArray()
        End Select
        Throw New NotSupportedException(sOperation)
    End Function

    Private Function Matches(sFilter As String, sValue As String) As Boolean
        Return String.IsNullOrEmpty(sFilter) OrElse sFilter = "All" OrElse sFilter = sValue
    End Function

    Private Sub WriteReply(ctx As HttpListenerContext, sOperation As String, oResult As Object)
        Dim oType = If(sOperation.StartsWith("GetResultsBib"), GetType(ContestantRow), If(oResult Is Nothing, GetType(String), oResult.GetType()))
        Dim oBuffer As New MemoryStream
        Using w = XmlWriter.Create(oBuffer, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
            w.WriteStartElement("s", "Envelope", SoapNs)
            w.WriteStartElement("s", "Body", SoapNs)
            w.WriteStartElement(sOperation & "Response", Tempuri)
            Dim oSerializer As New DataContractSerializer(oType, sOperation & "Result", Tempuri)
            oSerializer.WriteObject(w, oResult)
            w.WriteEndElement()
            w.WriteEndElement()
            w.WriteEndElement()
        End Using
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.OutputStream.Write(oBuffer.ToArray(), 0, CInt(oBuffer.Length))
        ctx.Response.Close()
    End Sub
#End Region
End Module

''' <summary>The stream's message shapes, their members in the order the program reads them.</summary>
Public Class ContestantUpdateMessage
    Public Property UpdateType As String = "ContestantUpdate"
    Public Property ContestantUpdates As List(Of ContestantRow)
    Public Property EventID As Integer
    Public Property EventGUID As String
    Public Property Line As String = "EOF"
End Class

Public Class BroadcastMessage
    Public Property UpdateType As String = "Broadcast"
    Public Property CurrentEvents As New List(Of StreamEvent)
    Public Property Line As String = "EOF"
End Class

Public Class StreamEvent
    Public Property EventID As Integer
    Public Property EventName As String
    Public Property EventDateLong As Long
    Public Property EventGUID As String
    Public Property CurrentClockTime As Long
    Public Property RaceInfo As New List(Of StreamRaceInfo)
End Class

Public Class StreamRaceInfo
    Public Property Distance As String
    Public Property Clock As Long
End Class
