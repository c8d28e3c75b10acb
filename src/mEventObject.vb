''' <summary>
''' Holds one event's ID, name, date and GUID, and raises a change notification through the base
''' OnPropertyChanged whenever a property setter runs. The date travels as a tick count: the full
''' constructor turns a Long into a Date, and Clone passes EventDate.Ticks back in. The copy
''' therefore has equal values and the same parent. Text values can also be applied in two steps:
''' SetCurrentProperty picks a property name, then FillCurrentProperty converts the string and
''' assigns it to that property.
''' </summary>
Public Class mEventObject
    Inherits mBase

    Private _MyParent As vmRemoteDisplay
    Public Property MyParent() As vmRemoteDisplay
        Get
            Return _MyParent
        End Get
        Set(ByVal value As vmRemoteDisplay)
            _MyParent = value
        End Set
    End Property

    ''' <summary>
    ''' Stays -1 when the object is built with the parameterless constructor.
    ''' </summary>
    Private _EventID As Integer = -1
    Public Property EventID() As Integer
        Get
            Return _EventID
        End Get
        Set(ByVal value As Integer)
            _EventID = value
            OnPropertyChanged("EventID")
        End Set
    End Property

    Private _EventName As String = ""
    Public Property EventName() As String
        Get
            Return _EventName
        End Get
        Set(ByVal value As String)
            _EventName = value
            OnPropertyChanged("EventName")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to the moment the object is created.
    ''' </summary>
    Private _EventDate As Date = Now
    Public Property EventDate() As Date
        Get
            Return _EventDate
        End Get
        Set(ByVal value As Date)
            _EventDate = value
            OnPropertyChanged("EventDate")
        End Set
    End Property

    Private _EventGUID As String = ""
    Public Property EventGUID() As String
        Get
            Return _EventGUID
        End Get
        Set(ByVal value As String)
            _EventGUID = value
            OnPropertyChanged("EventGUID")
        End Set
    End Property


    Public Function Clone() As mEventObject
        Return New mEventObject(Me.MyParent, EventID, EventName, EventDate.Ticks, EventGUID)
    End Function

    Private Selectedproperty As String

    Public Sub SetCurrentProperty(prop As String)
        Selectedproperty = prop
    End Sub
    ''' <summary>
    ''' "EventID" is converted with CInt, and "EventDate" is read as ticks with CLng, so "0" becomes
    ''' 1 January of year 1. Text that cannot be converted throws. An unknown name, or no earlier
    ''' SetCurrentProperty call, changes nothing.
    ''' </summary>
    Public Sub FillCurrentProperty(value As String)

        Select Case Selectedproperty
            Case "EventName"
                EventName = value

            Case "EventID"
                EventID = CInt(value)

            Case "EventDate"
                EventDate = New Date(CLng(value))

            Case "EventGUID"
                EventGUID = value
        End Select

    End Sub

    ''' <summary>
    ''' Writes the backing fields directly, so no change notifications fire during construction.
    ''' </summary>
    Sub New(DF As vmRemoteDisplay, iEvtID As Integer, sEventName As String, lEventDate As Long, sEventGUID As String)
        _MyParent = DF
        _EventID = iEvtID
        _EventName = sEventName
        _EventDate = New Date(lEventDate)
        _EventGUID = sEventGUID
    End Sub
    Sub New()
    End Sub
End Class
