' Models a remote host and its addresses, where each address checks whether it can be reached by
' opening a TCP connection to the livestream port taken from settings, and records the result as a
' connection state. The host object copies its name onto every address and can test all of them
' again; RecheckIPs first resets each address to Unknown. While a check runs, each address holds
' one TCPDataReader. An info message containing "connected to host." marks the address Available,
' and an error marks it Unavailable; in both cases the reader is torn down. SetAsActive marks one
' address as the current connection and passes it to the parent display through
' SetLocalConnection.
Imports System.Collections.ObjectModel

Partial Public Class mConnectionHostObject
    Inherits mBase
    Public MyParent As vmRemoteDisplay

    Private _HostName As String = ""
    Public Property HostName As String
        Get
            Return _HostName
        End Get
        Set(value As String)
            ' Returning early when the name is unchanged skips both the change notification and
            ' the loop that copies the name onto the addresses.
            If value = _HostName Then Exit Property
            _HostName = value
            OnPropertyChanged("HostName")
            ' Each address keeps its own copy of the host name, so a rename has to be pushed to
            ' every entry here.
            For Each oIP In IPs
                oIP.HostName = value
            Next
        End Set
    End Property
    Private _IPs As New ObservableCollection(Of mConnectionIPAdresses)
    Public Property IPs As ObservableCollection(Of mConnectionIPAdresses)
        Get
            Return _IPs
        End Get
        Set(value As ObservableCollection(Of mConnectionIPAdresses))
            ' Replacing the collection raises the notification but does not copy HostName onto the
            ' new items, unlike the HostName setter.
            _IPs = value
            OnPropertyChanged("IPs")
        End Set
    End Property
    Private _isManualHost As Boolean = False
    Public Property isManualHost As Boolean
        Get
            Return _isManualHost
        End Get
        Set(value As Boolean)
            _isManualHost = value
            OnPropertyChanged("isManualHost")
        End Set
    End Property

    Public Sub RecheckIPs()
        MyParent.LogIt("Retesting connections on host [" & HostName & "].")
        For Each dIP In IPs
            ' Resetting to Unknown first means no earlier Available or Unavailable state is shown
            ' while the new check runs; CheckIPs below does not reset.
            dIP.ConnectionState = ConnectionStateEnum.Unknown
            dIP.CheckConnection()
        Next
    End Sub
    Public Sub CheckIPs()
        MyParent.LogIt("Testing connections on host [" & HostName & "].")
        For Each dIP In IPs
            dIP.CheckConnection()
        Next
    End Sub
    Public Sub RemoveMe()
        ' Removal goes through settings by name, so it acts on the active-list entry that carries
        ' this HostName.
        MyParent.MySettings.RemoveHostFromActiveList(HostName)
    End Sub

    Public Property DoReTest As DoReTestCommand
    Public Property DoRemoveManualHost As DoRemoveManualHostCommand
    Private Sub WireUpCommands()
        DoReTest = New DoReTestCommand(Me)
        DoRemoveManualHost = New DoRemoveManualHostCommand(Me)
    End Sub

    Public Sub New(DF As vmRemoteDisplay)
        MyParent = DF
        WireUpCommands()
    End Sub
End Class
Partial Public Class mConnectionIPAdresses
    Inherits mBase

    ''' <summary>
    ''' Owning host; its MyParent is the display view model that supplies settings, logging and
    ''' SetLocalConnection.
    ''' </summary>
    Private MyParent As mConnectionHostObject
    ''' <summary>
    ''' Holds the reader for the check in progress; both callbacks and KillJSONReader set it back to
    ''' Nothing.
    ''' </summary>
    Private MyJSONReader As TCPDataReader

    Private _IPAddress As String = ""
    Public Property IPAddress As String
        Get
            Return _IPAddress
        End Get
        Set(value As String)
            _IPAddress = value
            OnPropertyChanged("IPAddress")
        End Set
    End Property
    Private _HostName As String = ""
    Public Property HostName As String
        Get
            Return _HostName
        End Get
        Set(value As String)
            _HostName = value
            OnPropertyChanged("HostName")
        End Set
    End Property
    Private _isCurrentActiveIP As Boolean = False
    Public Property isCurrentActiveIP As Boolean
        Get
            Return _isCurrentActiveIP
        End Get
        Set(value As Boolean)
            _isCurrentActiveIP = value
            OnPropertyChanged("isCurrentActiveIP")
        End Set
    End Property
    Private _ConnectionState As ConnectionStateEnum = ConnectionStateEnum.Unknown
    Public Property ConnectionState As ConnectionStateEnum
        Get
            Return _ConnectionState
        End Get
        Set(value As ConnectionStateEnum)
            _ConnectionState = value
            OnPropertyChanged("ConnectionState")
        End Set
    End Property

    Public Sub SetAsActive()
        ' Any address marked Connected on any active host is demoted to Available first, so only
        ' this address ends up Connected and marked as the current one.
        For Each dHost In MyParent.MyParent.MySettings.ActiveHosts
            For Each dIP In dHost.IPs
                If dIP.ConnectionState = ConnectionStateEnum.Connected Then
                    dIP.ConnectionState = ConnectionStateEnum.Available
                End If
                dIP.isCurrentActiveIP = False
            Next
        Next
        ConnectionState = ConnectionStateEnum.Connected
        isCurrentActiveIP = True
        ' The display is told about the new connection only after every state above has been
        ' updated.
        MyParent.MyParent.SetLocalConnection(Me)
    End Sub
    Private Sub SetWebserviceUpState(ByVal csState As ConnectionStateEnum)
        ' Invoke blocks the caller until the dispatcher has run the assignment, so the
        ' ConnectionState change notification is raised on the application dispatcher thread.
        My.Application.Dispatcher.Invoke(Sub()
                                             ConnectionState = csState
                                         End Sub, System.Windows.Threading.DispatcherPriority.Normal)

    End Sub
    Private Sub LogIt(ByVal sMessage As String)
        MyParent.MyParent.LogIt(sMessage)
    End Sub
    Public Sub CheckConnection()
        ' A check that is still running is torn down first, and its handlers are removed, so it
        ' can no longer change this address's state.
        If MyJSONReader IsNot Nothing Then KillJSONReader()
        MyJSONReader = New TCPDataReader
        MyJSONReader.Server = IPAddress
        MyJSONReader.Port = MyParent.MyParent.MySettings.LivestreamPort
        ' Handlers are attached before Connect, so any message raised during Connect reaches them.
        AddHandler MyJSONReader.OnInfo, AddressOf MyTCPClient_OnInfo
        AddHandler MyJSONReader.OnError, AddressOf MyTCPClient_OnError
        MyJSONReader.Connect(IPAddress, MyParent.MyParent.MySettings.LivestreamPort)
    End Sub

    ''' <summary>
    ''' Each step has its own Try with an empty Catch, so an exception in one step is ignored and
    ''' the remaining steps still run.
    ''' </summary>
    Private Sub KillJSONReader()
        Try
            RemoveHandler MyJSONReader.OnError, AddressOf MyTCPClient_OnError
        Catch ex As Exception

        End Try
        Try
            RemoveHandler MyJSONReader.OnInfo, AddressOf MyTCPClient_OnInfo
        Catch ex As Exception

        End Try
        Try
            MyJSONReader.Disconnect()
        Catch ex As Exception

        End Try
        Try
            MyJSONReader = Nothing
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MyTCPClient_OnError(Message As String, Body As String)
        ' The reader is released before the state changes, so a later CheckConnection starts with
        ' no reader left over.
        KillJSONReader()
        SetWebserviceUpState(ConnectionStateEnum.Unavailable)
    End Sub
    Private Sub MyTCPClient_OnInfo(Message As String)
        ' Lower-casing the message makes the match case-insensitive; any other info message leaves
        ' the reader running and the state unchanged.
        If Message.ToLower.Contains("connected to host.") Then
            ' Reaching the host is enough to count as Available, so the connection is closed at
            ' once rather than kept open.
            KillJSONReader()
            SetWebserviceUpState(ConnectionStateEnum.Available)
        End If
    End Sub

    Public Property DoSelectIP As DoSelectIPCommand
    Private Sub WireUpCommands()
        DoSelectIP = New DoSelectIPCommand(Me)
    End Sub

    Public Sub New(DF As mConnectionHostObject, sHostName As String)
        MyParent = DF
        ' Set through the field, so no change notification fires during construction.
        _HostName = sHostName
        WireUpCommands()
    End Sub

End Class
