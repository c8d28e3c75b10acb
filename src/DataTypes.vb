Imports System.Runtime.Serialization

<DataContract>
Public Class KeyPairObject
    <DataMember>
    Public Property KeyName As String
    <DataMember>
    Public Property KeyValue As String

    Public Sub New()

    End Sub

    Public Sub New(sKey As String, sValue As String)
        KeyName = sKey
        KeyValue = sValue
    End Sub
End Class

''' <summary>
''' Clone and Merge copy each KeyPairObject into a new instance, so a copy's list never shares
''' entries with its source.
''' </summary>
<DataContract>
Public Class RaceProgressionObject
    <DataMember>
    Public Property Distance As String
    <DataMember>
    Public Property Clock As Long
    <DataMember>
    Public Property Raceprogression As List(Of KeyPairObject)

    ''' <summary>
    ''' The new list comes from the constructor, so only entries are added here; the source's
    ''' Raceprogression must not be Nothing, or the loop throws.
    ''' </summary>
    Public Function Clone() As RaceProgressionObject
        Dim Gp As New RaceProgressionObject
        Gp.Distance = Me.Distance
        Gp.Clock = Me.Clock
        For Each Val As KeyPairObject In Me.Raceprogression
            Gp.Raceprogression.Add(New KeyPairObject(Val.KeyName, Val.KeyValue))
        Next
        Return Gp
    End Function

    ''' <summary>
    ''' Replaces Clock and the list contents but leaves Distance unchanged; the list is cleared and
    ''' refilled under a lock on the list itself, so code locking the same list never sees it
    ''' half-filled.
    ''' </summary>
    Public Sub Merge(cs As RaceProgressionObject)
        Me.Clock = cs.Clock
        SyncLock Raceprogression
            Raceprogression.Clear()
            For Each Val As KeyPairObject In cs.Raceprogression
                Raceprogression.Add(New KeyPairObject(Val.KeyName, Val.KeyValue))
            Next
        End SyncLock

    End Sub

    ''' <summary>
    ''' Creating the empty list here is what lets Clone and Merge add to it without a null check.
    ''' </summary>
    Public Sub New()
        Raceprogression = New List(Of KeyPairObject)
    End Sub
End Class

''' <summary>
''' One checkpoint passing of a contestant in the live stream.
''' </summary>
<DataContract>
Public Class CheckpointObject
    <DataMember>
    Public Property CheckpointName As String
    <DataMember>
    Public Property CheckpointResult As String
    <DataMember>
    Public Property LapTimeString As String

    Public Function Clone() As CheckpointObject
        Return New CheckpointObject With {.CheckpointName = CheckpointName, .CheckpointResult = CheckpointResult, .LapTimeString = LapTimeString}
    End Function
End Class

<DataContract>
Public Class BroadcastMessageObject
End Class

Public Class ColorInfo
End Class
