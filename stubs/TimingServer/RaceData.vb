' Stand-in for the race data of the timing server: the race file, and the rows computed from it
' and the clock, in the shapes the program reads from the live stream and the results service.
Imports System.Runtime.Serialization
Imports Newtonsoft.Json

Public Class RaceFile
    Public Property Events As New List(Of RaceEvent)
    Public Property Contestants As New List(Of RaceContestant)
End Class

Public Class RaceEvent
    Public Property EventID As Integer
    Public Property EventName As String
    Public Property EventGUID As String
    Public Property Distances As New List(Of RaceDistance)
End Class

Public Class RaceDistance
    Public Property Name As String
    Public Property Length As Integer
    ''' <summary>The gun goes this many seconds after the stand-in starts.</summary>
    Public Property StartAfterSeconds As Integer
End Class

Public Class RaceContestant
    Public Property EventID As Integer
    Public Property Bib As Integer
    Public Property FirstName As String
    Public Property MiddleName As String
    Public Property LastName As String
    Public Property Affiliation As String
    Public Property Category As String
    Public Property Distance As String
    Public Property State As String
    Public Property Passings As New List(Of RacePassing)
End Class

Public Class RacePassing
    Public Property Checkpoint As String
    ''' <summary>Seconds after the gun of the contestant's distance.</summary>
    Public Property Seconds As Integer
End Class

Public Module DataContractNames
    Public Const Ns As String = "http://schemas.datacontract.org/2004/07/pelviRiaDDS"
End Module

''' <summary>One contestant as it stands at a moment: the stream's and the service's ContestantObject.</summary>
<DataContract(Name:="ContestantObject", [Namespace]:=Ns)>
Public Class ContestantRow
    <DataMember> Public Property EventID As Integer
    <DataMember> Public Property BibNumber As Integer
    <DataMember> Public Property FirstName As String
    <DataMember> Public Property MiddelName As String
    <DataMember> Public Property LastName As String
    <DataMember> Public Property FullName As String
    <DataMember> Public Property Affiliation As String
    <DataMember> Public Property Category As String
    <DataMember> Public Property Distance As String
    <DataMember> Public Property GunResult As String
    <DataMember> Public Property MatResult As String
    <DataMember> Public Property Checkpoints As New List(Of CheckpointRow)
    <DataMember> Public Property LastCheckpointName As String
    <DataMember> Public Property LastCheckpointTime As String
    <DataMember> Public Property LastCheckpointIndex As Integer
    <DataMember> Public Property Place As Integer
    <DataMember> Public Property ContestantState As String
    <DataMember> Public Property TotalDistance As Integer
    <DataMember> Public Property TotalDistanceString As String
    Public Property GunSeconds As Integer = Integer.MaxValue
    Public Property MatSeconds As Integer = Integer.MaxValue
    Public Property LastSeconds As Integer
End Class

<DataContract(Name:="CheckpointObject", [Namespace]:=Ns)>
Public Class CheckpointRow
    <DataMember> Public Property CheckpointName As String
    <DataMember> Public Property CheckpointResult As String
    <DataMember> Public Property LapTimeString As String
End Class

<DataContract(Name:="mEventMeta", [Namespace]:=Ns)>
Public Class EventMetaRow
    <DataMember> Public Property Affiliations As String()
    <DataMember> Public Property Categories As String()
    <DataMember> Public Property Distances As String()
    <DataMember> Public Property EventID As Integer
End Class

''' <summary>
''' Computes what the timing server knows at a moment: the passings that have fallen due since the
''' guns went, the results and the places.
''' </summary>
Public Class Race
    Public ReadOnly Property Data As RaceFile
    Public ReadOnly Property StartedAt As Date

    Public Sub New(sFile As String, dStart As Date)
        Data = JsonConvert.DeserializeObject(Of RaceFile)(File.ReadAllText(sFile))
        StartedAt = dStart
    End Sub

    ''' <summary>The event -99 is the local timing server's own event: the first in the file.</summary>
    Public Function FindEvent(iEventID As Integer) As RaceEvent
        If iEventID = -99 Then Return Data.Events.FirstOrDefault()
        Return Data.Events.FirstOrDefault(Function(e) e.EventID = iEventID)
    End Function

    Public Function GunTime(evt As RaceEvent, sDistance As String) As Date
        Dim oDist = evt.Distances.FirstOrDefault(Function(d) d.Name = sDistance)
        Return StartedAt.AddSeconds(If(oDist Is Nothing, 0, oDist.StartAfterSeconds))
    End Function

    ''' <summary>Seconds since the gun of the distance at dNow; negative before the start.</summary>
    Public Function Elapsed(evt As RaceEvent, sDistance As String, dNow As Date) As Double
        Return (dNow - GunTime(evt, sDistance)).TotalSeconds
    End Function

    Public Shared Function FormatSeconds(iSeconds As Integer) As String
        Dim ts = TimeSpan.FromSeconds(iSeconds)
        Return CInt(Math.Floor(ts.TotalHours)) & ":" & ts.Minutes.ToString("00") & ":" & ts.Seconds.ToString("00")
    End Function

    ''' <summary>The rows of an event at dNow, with places per distance in gun-time order.</summary>
    Public Function Rows(evt As RaceEvent, dNow As Date) As List(Of ContestantRow)
        Dim lRows = Data.Contestants.Where(Function(c) c.EventID = evt.EventID).Select(Function(c) RowOf(evt, c, dNow)).ToList()
        For Each grp In lRows.GroupBy(Function(r) r.Distance)
            Dim iPlace = 1
            For Each r In Sorted(grp, "OnGunResult")
                r.Place = iPlace
                iPlace += 1
            Next
        Next
        Return lRows
    End Function

    ''' <summary>
    ''' Finished rows first by result, then the others by progress; DNF, DNS and DQ last. OnBib
    ''' sorts by bib only.
    ''' </summary>
    Public Shared Function Sorted(lRows As IEnumerable(Of ContestantRow), sSortOn As String) As List(Of ContestantRow)
        If sSortOn = "OnBib" Then Return lRows.OrderBy(Function(r) r.BibNumber).ToList()
        Return lRows.OrderBy(Function(r) If(r.ContestantState = "Normal", 0, 1)).
            ThenBy(Function(r) If(sSortOn = "OnMatResult", r.MatSeconds, r.GunSeconds)).
            ThenByDescending(Function(r) r.Checkpoints.Count).
            ThenBy(Function(r) r.LastSeconds).
            ThenBy(Function(r) r.BibNumber).ToList()
    End Function

    Private Function RowOf(evt As RaceEvent, c As RaceContestant, dNow As Date) As ContestantRow
        Dim dElapsed = Elapsed(evt, c.Distance, dNow)
        Dim oDist = evt.Distances.FirstOrDefault(Function(d) d.Name = c.Distance)
        Dim r As New ContestantRow With {
            .EventID = evt.EventID, .BibNumber = c.Bib, .FirstName = c.FirstName, .MiddelName = c.MiddleName,
            .LastName = c.LastName, .Affiliation = c.Affiliation, .Category = c.Category, .Distance = c.Distance,
            .ContestantState = c.State, .GunResult = "", .MatResult = "", .LastCheckpointName = "", .LastCheckpointTime = ""}
        r.FullName = String.Join(" ", {c.FirstName, c.MiddleName, c.LastName}.Where(Function(s) Not String.IsNullOrEmpty(s)))
        Dim iPrevious = 0
        Dim iStartMat = 0
        For Each p In c.Passings.Where(Function(x) x.Seconds <= dElapsed).OrderBy(Function(x) x.Seconds)
            If p.Checkpoint = "Start" Then iStartMat = p.Seconds
            r.Checkpoints.Add(New CheckpointRow With {.CheckpointName = p.Checkpoint, .CheckpointResult = FormatSeconds(p.Seconds), .LapTimeString = FormatSeconds(p.Seconds - iPrevious)})
            r.LastCheckpointName = p.Checkpoint
            r.LastCheckpointTime = FormatSeconds(p.Seconds)
            r.LastSeconds = p.Seconds
            iPrevious = p.Seconds
            If p.Checkpoint = "Finish" Then
                r.GunSeconds = p.Seconds
                r.MatSeconds = p.Seconds - iStartMat
                r.GunResult = FormatSeconds(r.GunSeconds)
                r.MatResult = FormatSeconds(r.MatSeconds)
                If oDist IsNot Nothing Then r.TotalDistance = oDist.Length
            End If
        Next
        r.LastCheckpointIndex = Math.Max(r.Checkpoints.Count - 1, 0)
        r.TotalDistanceString = If(r.TotalDistance > 0, r.TotalDistance & " m", "")
        Return r
    End Function
End Class
