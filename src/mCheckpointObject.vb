''' <summary>
''' Holds one checkpoint row for display: name, time and lap time, kept as strings, whose setters
''' report each change through OnPropertyChanged. The constructors fill it from a service
''' checkpoint, a live-stream CheckpointObject or plain strings, writing name and time straight to
''' the backing fields so nothing is reported while it is built. Merge copies another row's values
''' in through the properties, so each field raises its notice, while Clone builds a separate
''' instance. FormatResult and its padding helpers turn a TimeSpan into a clock string.
''' </summary>
Public Class mCheckpointObject
    Inherits mBase

    Private _CheckpointName As String
    Public Property CheckpointName As String
        Get
            Return _CheckpointName
        End Get
        Set(value As String)
            _CheckpointName = value
            OnPropertyChanged("CheckpointName")
        End Set
    End Property

    Private _CheckpointTime As String
    Public Property CheckpointTime As String
        Get
            Return _CheckpointTime
        End Get
        Set(value As String)
            _CheckpointTime = value
            OnPropertyChanged("CheckpointTime")
        End Set
    End Property


    Private _CheckpointLapTime As String
    Public Property CheckpointLapTime As String
        Get
            Return _CheckpointLapTime
        End Get
        Set(value As String)
            _CheckpointLapTime = value
            OnPropertyChanged("CheckpointLapTime")
        End Set
    End Property

    Public Function Clone() As mCheckpointObject
        Return New mCheckpointObject(Me.CheckpointName, Me.CheckpointTime) With {.CheckpointLapTime = Me.CheckpointLapTime}
    End Function

    Public Sub Merge(cs As mCheckpointObject)
        Me.CheckpointName = cs.CheckpointName
        Me.CheckpointTime = cs.CheckpointTime
        Me.CheckpointLapTime = cs.CheckpointLapTime
    End Sub

    Public Sub Merge(cs As CheckpointObject)
        Me.CheckpointName = cs.CheckpointName
        Me.CheckpointTime = cs.CheckpointResult
        Me.CheckpointLapTime = cs.LapTimeString
    End Sub

    ''' <summary>
    ''' Any fraction of a second rounds up to the next whole second, and milliseconds never appear.
    ''' Hours are shown, unpadded, only when nonzero, while days add a "d" prefix and two-digit
    ''' hours. Example: 1:02:03.400 gives "1:02:04", 0:05:07.001 gives "05:08", and 2 days 5:03:00
    ''' gives "2d 05:03:00".
    ''' </summary>
    Public Function FormatResult(ResultTimespan As TimeSpan) As String
        Dim sOut As String = ""
        sOut = ""
        'Round milliseconds up.
        If ResultTimespan.Milliseconds > 0 Then
            ResultTimespan = ResultTimespan.Add(New TimeSpan(0, 0, 1))
        End If

        If ResultTimespan.Days = 0 Then
            If ResultTimespan.Hours > 0 Then
                sOut = ResultTimespan.Hours & ":"
            End If
        Else
            sOut = ResultTimespan.Days & "d " & Make2(ResultTimespan.Hours) & ":"
        End If
        sOut &= Make2(ResultTimespan.Minutes) & ":" & Make2(ResultTimespan.Seconds)
        Return sOut
    End Function

    ''' <summary>
    ''' Pads to three digits and keeps only the tenths digit when NoMilsec is 1; any other value
    ''' returns an empty string. Example: 45 becomes "045", giving ".0".
    ''' </summary>
    Private Function GetMiliSeconds(Milli As Integer, Optional NoMilsec As Integer = 0) As String
        Dim sOut As String = ""
        sOut = Make3(CStr(Milli))
        If NoMilsec = 1 Then
            sOut = "." & Mid(sOut, 1, 1)
        Else
            sOut = ""
        End If
        Return sOut
    End Function

    Private Function Make3(sIn As String) As String
        Dim sOut As String = sIn
        Do Until Len(sOut) >= 3
            sOut = "0" & sOut
        Loop
        Return sOut
    End Function

    Private Function Make2(sIn As String) As String
        Dim sOut As String = sIn
        If Len(sOut) < 2 Then
            sOut = "0" & sOut
        End If

        Return sOut
    End Function


    ''' <summary>
    ''' Lap time is not taken from this source and stays Nothing.
    ''' </summary>
    Public Sub New(cs As wsResults.CheckpointObject)
        _CheckpointName = cs.CheckpointName
        _CheckpointTime = cs.CheckpointResult

    End Sub


    Public Sub New(cs As CheckpointObject)
        _CheckpointName = cs.CheckpointName
        _CheckpointTime = cs.CheckpointResult
        ' Lap time goes through its property, so this one field raises a change notice during
        ' construction.
        Me.CheckpointLapTime = cs.LapTimeString

    End Sub

    Public Sub New(sName As String, sTime As String)
        _CheckpointName = sName
        _CheckpointTime = sTime
    End Sub

End Class
