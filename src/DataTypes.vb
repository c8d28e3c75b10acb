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

<DataContract>
Public Class RaceProgressionObject
    <DataMember>
    Public Property Distance As String
    <DataMember>
    Public Property Clock As Long
    <DataMember>
    Public Property Raceprogression As List(Of KeyPairObject)

    Public Function Clone() As RaceProgressionObject
        Dim Gp As New RaceProgressionObject
        Gp.Distance = Me.Distance
        Gp.Clock = Me.Clock
        For Each Val In Me.Raceprogression
            Gp.Raceprogression.Add(New KeyPairObject(Val.KeyName, Val.KeyValue))
        Next
        Return Gp
    End Function

    Public Sub Merge(cs As RaceProgressionObject)
        Me.Clock = cs.Clock
        SyncLock Raceprogression
            Raceprogression.Clear()
            For Each Val In cs.Raceprogression
                Raceprogression.Add(New KeyPairObject(Val.KeyName, Val.KeyValue))
            Next
        End SyncLock

    End Sub

    Public Sub New()
        Raceprogression = New List(Of KeyPairObject)
    End Sub
End Class
