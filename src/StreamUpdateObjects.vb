' Two serializable data contracts for updates sent over a stream. StreamUpdateContestantObject
' carries a list of contestant updates for one event, which is identified by EventID and
' EventGUID. StreamUpdateObject carries a broadcast message, a remote command and a list of
' current events. Their constructors set different UpdateType values ("ContestantUpdate" and
' "Broadcast"), so a serialized instance records which of the two shapes it is, and both set Line
' to "EOF".
Imports System.Runtime.Serialization

<DataContract>
Public Class StreamUpdateContestantObject
    Private _UpdateType As String
    <DataMember>
    Public Property UpdateType() As String
        Get
            Return _UpdateType
        End Get
        Set(ByVal value As String)
            _UpdateType = value
        End Set
    End Property
    Private _ContestantUpdates As List(Of ContestantObject)
    <DataMember>
    Public Property ContestantUpdates() As List(Of ContestantObject)
        Get
            Return _ContestantUpdates
        End Get
        Set(ByVal value As List(Of ContestantObject))
            _ContestantUpdates = value
        End Set
    End Property
    Private _EventID As Int32
    <DataMember>
    Public Property EventID() As Int32
        Get
            Return _EventID
        End Get
        Set(ByVal value As Int32)
            _EventID = value
        End Set
    End Property
    Private _EventGUID As String
    <DataMember>
    Public Property EventGUID() As String
        Get
            Return _EventGUID
        End Get
        Set(ByVal value As String)
            _EventGUID = value
        End Set
    End Property
    Private _Line As String
    <DataMember>
    Public Property Line() As String
        Get
            Return _Line
        End Get
        Set(ByVal value As String)
            _Line = value
        End Set
    End Property
    Public Sub New()
        UpdateType = "ContestantUpdate"
        ' The list starts empty rather than Nothing, so callers can add contestants right away
        ' without creating it first.
        ContestantUpdates = New List(Of ContestantObject)
        ' EventID starts at -1 and EventGUID starts empty until a caller assigns the event.
        EventID = -1
        EventGUID = ""
        Line = "EOF"
    End Sub
End Class

<DataContract>
Public Class StreamUpdateObject
    Private _UpdateType As String
    <DataMember>
    Public Property UpdateType() As String
        Get
            Return _UpdateType
        End Get
        Set(ByVal value As String)
            _UpdateType = value
        End Set
    End Property
    Private _BroadcastMessage As BroadcastMessageObject
    <DataMember>
    Public Property BroadcastMessage() As BroadcastMessageObject
        Get
            Return _BroadcastMessage
        End Get
        Set(ByVal value As BroadcastMessageObject)
            _BroadcastMessage = value
        End Set
    End Property
    Private _RemoteCommand As RemoteCommandObject
    <DataMember>
    Public Property RemoteCommand() As RemoteCommandObject
        Get
            Return _RemoteCommand
        End Get
        Set(ByVal value As RemoteCommandObject)
            _RemoteCommand = value
        End Set
    End Property
    Private _CurrentEvents As List(Of EventObject)
    <DataMember>
    Public Property CurrentEvents() As List(Of EventObject)
        Get
            Return _CurrentEvents
        End Get
        Set(ByVal value As List(Of EventObject))
            _CurrentEvents = value
        End Set
    End Property
    Private _Line As String
    <DataMember>
    Public Property Line() As String
        Get
            Return _Line
        End Get
        Set(ByVal value As String)
            _Line = value
        End Set
    End Property
    Public Sub New()
        UpdateType = "Broadcast"
        CurrentEvents = New List(Of EventObject)
        ' Nested objects are created up front, so a new broadcast carries empty command and
        ' message objects instead of null members.
        RemoteCommand = New RemoteCommandObject
        BroadcastMessage = New BroadcastMessageObject
        Line = "EOF"
    End Sub

    ''' <summary>
    ''' Same as the parameterless constructor, except that the event list comes from the caller.
    ''' </summary>
    Public Sub New(ByVal MyEventList As List(Of EventObject))
        UpdateType = "Broadcast"
        ' The caller's list reference is stored as given and is not copied, so later changes to
        ' that list show up here, and a Nothing argument leaves CurrentEvents as Nothing.
        CurrentEvents = MyEventList
        RemoteCommand = New RemoteCommandObject
        BroadcastMessage = New BroadcastMessageObject
        Line = "EOF"
    End Sub
End Class
