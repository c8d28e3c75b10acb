Imports System.ServiceModel
Imports Newtonsoft.Json
Imports System.Windows
Imports System.ComponentModel
Imports System.Net.NetworkInformation
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Threading

''' <summary>
''' Keeps the parent's contestant lists in step with the result service at the active address,
''' driven by UDP broadcasts that name hosts, changed bibs and scroll messages.
''' </summary>
Public Class mConnectionIPPortObject
    Inherits mBase

    Dim _MyParent As vmRemoteDisplay

    Public Property MyParent As vmRemoteDisplay
        Get
            Return _MyParent
        End Get
        Set(value As vmRemoteDisplay)
            _MyParent = value
        End Set
    End Property
    ''' <summary>
    ''' True while RefreshData reloads; ParseMessage drops UPDATE and SERVERIP messages meanwhile.
    ''' </summary>
    Dim FLAG_ISLOADING As Boolean = False

    Dim MyUpdateQueueu As New System.Collections.Concurrent.BlockingCollection(Of Integer)

    Dim MyUpdateThread As Thread

    ''' <summary>
    ''' Bib of the last UPDATE handled, so a repeated broadcast for the same bib is not fetched
    ''' twice; -1 matches no bib.
    ''' </summary>
    Dim LastUpdateBib As Integer = -1


    Dim pelviRiaWizConnectionThread As mReceiver = Nothing

    Dim MyPing As System.Net.NetworkInformation.Ping

    Dim IPList() As String

    Private host As ServiceHost


#Region "IP and Port"
    Private _ActiveIPObject As mConnectionIPAdresses
    Public Property ActiveIPObject As mConnectionIPAdresses
        Get
            Return _ActiveIPObject
        End Get
        Set(value As mConnectionIPAdresses)
            ' Nothing clears the address without reloading and without raising the change notice.
            ' A new object with the same IPAddress is not stored and triggers no reload, though
            ' the notice is still raised.
            If value Is Nothing Then
                _ActiveIPObject = Nothing
                Exit Property
            End If
            If _ActiveIPObject Is Nothing Then
                _ActiveIPObject = value
                ClearData()
                SetWebservice()
            Else
                If value.IPAddress <> _ActiveIPObject.IPAddress Then
                    _ActiveIPObject = value
                    ClearData()
                    SetWebservice()
                End If
            End If
            OnPropertyChanged("ActiveIPObject")
        End Set
    End Property

    ''' <summary>
    ''' Both are cleared together because the index holds positions in LocalContestants and would
    ''' point at wrong rows otherwise.
    ''' </summary>
    Private Sub ClearData()
        MyParent.LocalContestants.Clear()
        MyParent.LocalContestantsIndex.Clear()
    End Sub


    Private Sub SetScrollMessage(sIn As String)
        MyParent.LogIt(sIn)
    End Sub

    ''' <summary>
    ''' Fetches the bib's row for the selected event from the results service and puts it in the
    ''' old row's place in LocalContestants, found through LocalContestantsIndex, or adds it.
    ''' </summary>
    Private Sub UpdateContestantFromBib(iBib As Integer)
        ' A client is made for each call and closed once the row is fetched.
        Dim WebClient As New wsResults.MyResultWebserviceClient
        Dim oCont As New mContestantObject(MyParent, Nothing, WebClient.GetResultsBib(MyParent.SelectedEventID, iBib))
        WebClient.Close()
        ' The index maps bib to position: a known bib is replaced in place, and a new one gets the
        ' current Count before Add. Example: with 3 rows, a new bib 57 is indexed 3 and lands at
        ' position 3.
        If MyParent.LocalContestantsIndex.ContainsKey(iBib) Then
            MyParent.LocalContestants(MyParent.LocalContestantsIndex(iBib)) = oCont
        Else
            MyParent.LocalContestantsIndex(iBib) = MyParent.LocalContestants.Count
            MyParent.LocalContestants.Add(oCont)
        End If
    End Sub


    ''' <summary>
    ''' Loads the local event (-99) as Go Next loads an online one: its distances, categories and
    ''' affiliations into the parent's lists, and the rows of each distance into LocalContestants.
    ''' </summary>
    Private Sub RefreshData()
        ' The flag is raised before clearing so no UPDATE writes into the lists while they are
        ' emptied and refilled.
        FLAG_ISLOADING = True
        ClearData()
        Try
            Dim WebClient As New wsResults.MyResultWebserviceClient
            Dim results As wsResults.mEventMeta = WebClient.GetEventMeta(-99)
            MyParent.ListDistances.Clear()
            MyParent.ListCategories.Clear()
            MyParent.ListAffiliations.Clear()
            For Each Dist As String In results.Distances
                MyParent.ListDistances.Add(Dist)
            Next
            For Each Cat As String In results.Categories
                MyParent.ListCategories.Add(Cat)
            Next
            For Each Aff As String In results.Affiliations
                MyParent.ListAffiliations.Add(Aff)
            Next
            For Each Dist As String In results.Distances
                ' Rows come per distance with "All" filters. If a bib appears in two distances,
                ' both rows stay in the list and the index points at the later one.
                For Each cs In WebClient.GetResults(-99, wsResults.ResultSortType.OnGunResult, Dist, "All", "All")
                    MyParent.LocalContestantsIndex(cs.BibNumber) = MyParent.LocalContestants.Count
                    MyParent.LocalContestants.Add(New mContestantObject(MyParent, Nothing, cs))
                Next
            Next
            WebClient.Close()
        Catch ex As Exception
            ' On failure the lists may be partly filled; the flag is still lowered after the
            ' catch.
            MyParent.LogIt("mConnectionIPPortObject:RefreshData: Unable to load the local event." & vbCrLf & ex.Message)
        End Try
        FLAG_ISLOADING = False

    End Sub

    Public Sub ShouldWeConnect()
        ' Runs only when no address is active and hosts are known; SetAsActive is called on each
        ' Available address in host order.
        If ActiveIPObject Is Nothing And MyParent.MySettings.ActiveHosts.Count > 0 Then
            For Each ActiveHost In MyParent.MySettings.ActiveHosts
                For Each IPAdress In ActiveHost.IPs
                    If IPAdress.ConnectionState = ConnectionStateEnum.Available Then
                        IPAdress.SetAsActive()
                    End If
                Next
            Next
        End If
    End Sub
#End Region

#Region "pelviRiaWiz Listeningport"
    Public Sub StartListening()
        ' Any earlier receiver held in the field is detached from GotMessage and dropped before a
        ' new one is made.
        If pelviRiaWizConnectionThread IsNot Nothing Then
            Try
                RemoveHandler pelviRiaWizConnectionThread.ReceiveMessage, AddressOf GotMessage
            Catch ex As Exception

            End Try
            Try
                pelviRiaWizConnectionThread = Nothing
            Catch ex As Exception

            End Try

        End If
        Try
            Dim Receiver As New mReceiver
            AddHandler Receiver.ReceiveMessage, AddressOf GotMessage
            Receiver.StartListening()
        Catch ex As Exception
            ' A failure here, such as the UDP port being in use, is written to the debug file, and
            ' no messages arrive afterwards.
            LogToFile(ex.Message)
        End Try
    End Sub

    Private Sub GotMessage(Message As String)
        Try
            ' Runs on the receive callback thread; Invoke moves parsing onto the UI thread and
            ' waits. Exceptions are swallowed so the receiver's loop reaches its next receive.
            My.Application.Dispatcher.Invoke(Sub() ParseMessage(Message), System.Windows.Threading.DispatcherPriority.Normal)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Messages are "="-separated: command, value, host name, e.g. "UPDATE=57=RACEPC".
    ''' </summary>
    Private Sub ParseMessage(Message As String)
        Dim sBib As String = ""
        Dim sHostName As String = ""
        Dim ParsedAdress As Boolean = False
        Dim sArray() As String = Message.Split("=")
        Try
            ' A missing third field throws here, leaving the host name empty so the message is
            ' dropped.
            sHostName = Trim(sArray(2))
        Catch ex As Exception
        End Try
        If Trim(sHostName) = "" Then
            Exit Sub
        End If


        ' SERVERIP anywhere in the message, in any case, is accepted from any host; other commands
        ' only from the host named by the active address.
        If InStr(Message, "SERVERIP", CompareMethod.Text) Then
            'Just add server
            ParsedAdress = True
        ElseIf sHostName <> "" And ActiveIPObject IsNot Nothing Then
            If ActiveIPObject.HostName = sHostName Then
                ParsedAdress = True
            End If

        End If
        If ParsedAdress Then
            Select Case sArray(0).ToUpper
                Case "CLEARALL"
                    RefreshData()
                    Exit Sub
                Case "UPDATE"
                    'Modify existing record
                    Try
                        ' Compared as strings: two "UPDATE=57=..." messages in a row fetch bib 57
                        ' once. A non-numeric bib throws on conversion and is logged.
                        If FLAG_ISLOADING = False And CStr(LastUpdateBib) <> sArray(1) Then
                            LastUpdateBib = sArray(1)
                            UpdateContestantFromBib(sArray(1))
                        End If
                    Catch ex As Exception
                        MyParent.LogIt("mConnectionIPPortObject:ParseMessage: Malformed message [UPDATE]" & vbCrLf & ex.Message)
                    End Try
                    Exit Select
                Case "SERVERIP"
                    Try
                        If FLAG_ISLOADING = False Then
                            ' The value is a semicolon-separated address list for the sending
                            ' host; if nothing is active yet, a connection is tried at once.
                            MergeHost(sHostName, sArray(1))
                            If ActiveIPObject Is Nothing Then
                                ShouldWeConnect()
                            End If

                        End If
                    Catch ex As Exception
                        MyParent.LogIt("mConnectionIPPortObject:ParseMessage: Malformed message [SERVERIP]" & vbCrLf & ex.Message)
                    End Try
                    Exit Select
                Case "MESSAGE"
                    ' All fields after the command are rejoined with "=" and then cut at the first
                    ' "=". Example: "MESSAGE=Hello=RACEPC" gives "Hello=RACEPC", then "Hello".
                    Dim sOut As String = ""
                    Dim iPart As Integer = 0
                    For Each Val As String In sArray
                        If iPart > 0 Then
                            If iPart > 1 Then
                                sOut &= "=" & Val
                            Else
                                sOut = Val
                            End If
                        End If
                        iPart += 1
                    Next
                    Try
                        sOut = sOut.Split("=")(0)
                    Catch ex As Exception

                    End Try
                    SetScrollMessage(sOut)
            End Select

        End If

    End Sub


    ''' <summary>
    ''' A known host matches when any of its addresses is in the list; it is renamed and settings
    ''' saved only if the name differs. Exit For leaves just the inner loop, so other hosts are
    ''' still checked. Otherwise a new host gets one address per non-blank entry, is added to
    ''' ActiveHosts and then has CheckIPs run.
    ''' </summary>
    Private Sub MergeHost(sHostName As String, sIPS As String)
        Dim FndHost As Boolean = False
        For Each HostItem In MyParent.MySettings.ActiveHosts
            For Each iPadres In HostItem.IPs
                ' Entries are trimmed before comparing, so "A; B" matches addresses A and B.
                If sIPS.Split(";"c).Select(Function(sIP) Trim(sIP)).Contains(iPadres.IPAddress) Then
                    If HostItem.HostName <> sHostName Then
                        HostItem.HostName = sHostName
                        MyParent.MySettings.SaveSettings()
                    End If
                    FndHost = True
                    Exit For
                End If
            Next
        Next
        If Not FndHost Then
            Dim sNewHost As New mConnectionHostObject(MyParent)
            sNewHost.HostName = sHostName
            Dim sArray() As String = sIPS.Split(";")
            For Each IPVAL In sArray
                If Trim(IPVAL) <> "" Then
                    Dim iPadres = New mConnectionIPAdresses(sNewHost, sNewHost.HostName)
                    iPadres.IPAddress = Trim(IPVAL)
                    sNewHost.IPs.Add(iPadres)
                End If
            Next
            MyParent.MySettings.ActiveHosts.Add(sNewHost)
            sNewHost.CheckIPs()
        End If
    End Sub

    Private Sub SetWebservice()
        ' With no active address this only logs; otherwise the data is reloaded from the new
        ' address.
        If ActiveIPObject Is Nothing Then
            MyParent.LogIt("mConnectionIPPortObject:SetWebservice: Connection to webservice has been severed.")
            Exit Sub
        End If
        RefreshData()
    End Sub
#End Region

#Region "BackBone"
    Sub LogToFile(strSave As String)
        ' The file lives under the common application data folder; any existing file is deleted
        ' first, so it holds only the latest message even though the writer opens in append mode.
        Dim filePath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\pelviRiaWizRemoteDisplayV2\" + "Debug.txt"

        Try
            If (Not System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\pelviRiaWizRemoteDisplayV2")) Then
                System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\pelviRiaWizRemoteDisplayV2")
            End If
        Catch
        End Try
        Try
            If System.IO.File.Exists(filePath) Then
                Kill(filePath)
            End If
        Catch
        End Try
        Using writer As StreamWriter = New StreamWriter(filePath, True)
            writer.Write(strSave)
            writer.Flush()
            writer.Close()
        End Using

    End Sub
#End Region


#Region "Commands"
    Private Sub WireupCommands()
    End Sub
#End Region

    Public Sub New(DF As vmRemoteDisplay)
        ' The parent is set before listening starts because parsed messages use it at once.
        MyParent = DF
        WireupCommands()

        StartListening()
    End Sub

End Class


''' <summary>
''' Listens on a broadcast network ip address on the given port.
''' </summary>
Public Class mReceiver
    ''' <summary>
    ''' Raised on the receive callback thread, not the UI thread.
    ''' </summary>
    Public Event ReceiveMessage(Message As String)

    Private ReadOnly udp As UdpClient
    Public Sub New()
        ' Binds UDP port 9091 on all local interfaces; the constructor throws if the port cannot
        ' be bound.
        udp = New UdpClient(9091)
    End Sub

    Public Sub StartListening()

        udp.EnableBroadcast = True
        ' One receive is pending at a time; Receive starts the next one after each datagram.
        udp.BeginReceive(AddressOf Receive, New Object)
    End Sub

    Private Sub Receive(ar As IAsyncResult)
        Dim ip As IPEndPoint = New IPEndPoint(IPAddress.Any, 9091)
        ' The bytes are decoded as ASCII, and an empty datagram raises no event.
        Dim bytes As Byte() = udp.EndReceive(ar, ip)
        Dim message As String = ""
        Try
            message = System.Text.Encoding.ASCII.GetString(bytes)
        Catch ex As Exception

        End Try
        If message <> "" Then
            RaiseEvent ReceiveMessage(message)
        End If

        StartListening()
    End Sub


End Class
