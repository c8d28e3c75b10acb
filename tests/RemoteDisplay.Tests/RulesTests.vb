''' <summary>
''' Tests of the display-side rules, run without any network: how Recalc turns state and result text
''' into a finished flag and sortable spans, how Merge combines events and contestants, how rows are
''' built from service and stream objects, and how results and checkpoint columns read. Objects are
''' built directly, one or two methods are called, and the properties those methods set are
''' asserted.
''' </summary>
Public Class RulesTests
    ''' <summary>
    ''' DQ, DNS and DNF get 100, 90 and 80 days on both gun and mat even with a valid 0:40:00
    ''' result, so the state is expected to override the result text.
    ''' </summary>
    <Theory>
    <InlineData("DQ", 100)>
    <InlineData("DNS", 90)>
    <InlineData("DNF", 80)>
    Public Sub RecalcGivesOutOfRaceStatesTheirSpan(state As String, days As Integer)
        Dim cont As New ContestantObject With {.ContestantState = state, .GunResult = "0:40:00", .MatResult = "0:39:50"}
        cont.Recalc()
        Assert.False(cont.hasFinished)
        Assert.Equal(TimeSpan.FromDays(days), cont.GunResultTimespan)
        Assert.Equal(TimeSpan.FromDays(days), cont.MatResultTimespan)
    End Sub

    <Fact>
    Public Sub RecalcWithoutGunResultIsNotFinished()
        Dim cont As New ContestantObject With {.ContestantState = "Normal", .GunResult = "", .MatResult = ""}
        cont.Checkpoints.Add(New CheckpointObject With {.CheckpointName = "Start", .CheckpointResult = "0:00:05"})
        cont.Checkpoints.Add(New CheckpointObject With {.CheckpointName = "5km", .CheckpointResult = "-:--:--"})
        cont.Recalc()
        Assert.False(cont.hasFinished)
        ' An empty gun result is expected as 70 days: after any real time but before DNF's 80,
        ' DNS's 90 and DQ's 100, if rows are ordered by this span.
        Assert.Equal(TimeSpan.FromDays(70), cont.GunResultTimespan)
        ' The "-:--:--" placeholder on 5km is expected not to count as reached, so only Start
        ' counts, at index 0.
        Assert.Equal(0, cont.LastCheckpointIndex)

        cont.GunResult = "0:41:10"
        cont.MatResult = "0:41:00"
        ' A second Recalc on the same object must recompute from the new text, turning hasFinished
        ' on.
        cont.Recalc()
        Assert.True(cont.hasFinished)
        Assert.Equal(New TimeSpan(0, 41, 10), cont.GunResultTimespan)
    End Sub

    <Fact>
    Public Sub EventMergeKeepsRaceInfoAndClockWhenTheUpdateHasNone()
        Dim evt As New EventObject With {.EventName = "Old", .CurrentClockTime = 500, .RaceInfo = New List(Of RaceProgressionObject) From {New RaceProgressionObject With {.Distance = "10km", .Clock = 400}}}
        evt.Merge(New EventObject With {.EventName = "New", .CurrentClockTime = 0, .RaceInfo = New List(Of RaceProgressionObject)})
        Assert.Equal("New", evt.EventName)
        ' A zero clock and an empty RaceInfo in the update keep the old 500 and 10km entry, while
        ' the name is replaced.
        Assert.Equal(500, evt.CurrentClockTime)
        Assert.Equal("10km", Assert.Single(evt.RaceInfo).Distance)

        evt.Merge(New EventObject With {.CurrentClockTime = 900, .RaceInfo = New List(Of RaceProgressionObject) From {New RaceProgressionObject With {.Distance = "5km", .Clock = 800}}})
        Assert.Equal(900, evt.CurrentClockTime)
        ' A non-empty RaceInfo replaces the list whole, so the 10km entry is gone.
        Assert.Equal(800, Assert.Single(evt.RaceInfo).Clock)
    End Sub

    <Fact>
    Public Sub MergedContestantGetsItsOwnCheckpoints()
        Dim source As New ContestantObject With {.ContestantState = "Normal"}
        source.Checkpoints.Add(New CheckpointObject With {.CheckpointName = "5km", .CheckpointResult = "0:20:00"})
        Dim target As New ContestantObject
        target.Merge(source)
        source.Checkpoints(0).CheckpointName = "10km"
        source.Checkpoints.Clear()
        ' Renaming and clearing the source afterwards leaves the target's 5km, so Merge is
        ' expected to copy the checkpoints, not share the list or its items.
        Assert.Equal("5km", Assert.Single(target.Checkpoints).CheckpointName)
    End Sub

    <Fact>
    Public Sub RowsBuildFromServiceStateTextAndFromUpdatesWithoutCheckpoints()
        Dim fromService As New mContestantObject(Nothing, New wsResults.ContestantObject With {.ContestantState = "DNF", .Checkpoints = {}})
        Assert.Equal(ContestantState.DNF, fromService.ContestantState)

        Dim fromStream As New mContestantObject(Nothing, New ContestantObject With {.ContestantState = "Normal", .Checkpoints = Nothing, .LastCheckpointName = "5km"})
        ' A null checkpoint list is expected as an empty one, with LastCheckpointName still
        ' copied.
        Assert.Empty(fromStream.Checkpoints)
        Assert.Equal("5km", fromStream.LastCheckpointName)
    End Sub

    <Fact>
    Public Sub EventNameIsFilledByItsPropertyName()
        Dim evt As New mEventObject
        evt.SetCurrentProperty("EventName")
        evt.FillCurrentProperty("City Run")
        Assert.Equal("City Run", evt.EventName)
    End Sub

    <Fact>
    Public Sub FormatResultRoundsMillisecondsUpAndShowsDays()
        Dim cont As New mContestantObject(Nothing)
        ' 1:02:03.001 shows as 1:02:04, so any fraction rounds up; under an hour gives mm:ss
        ' (05:07); a day or more gets a "1d " prefix and two-digit hours.
        Assert.Equal("1:02:04", cont.FormatResult(New TimeSpan(0, 1, 2, 3, 1)))
        Assert.Equal("05:07", cont.FormatResult(New TimeSpan(0, 5, 7)))
        Assert.Equal("1d 02:03:04", cont.FormatResult(New TimeSpan(1, 2, 3, 4)))
    End Sub

    <Fact>
    Public Sub CheckpointNameAndTimeReadTheStateWhileOutOfTheRace()
        Dim cont As New mContestantObject(Nothing) With {.LastCheckpointName = "5km", .LastCheckpointTime = "0:20:00"}
        For Each state In {ContestantState.DNF, ContestantState.DNS, ContestantState.DQ}
            cont.ContestantState = state
            ' Out of the race, name and time both read the state's name; back at Normal the stored
            ' 5km and 0:20:00 return, so the state masks them without overwriting them.
            Assert.Equal(state.ToString, cont.LastCheckpointName)
            Assert.Equal(state.ToString, cont.LastCheckpointTime)
        Next
        cont.ContestantState = ContestantState.Normal
        Assert.Equal("5km", cont.LastCheckpointName)
        Assert.Equal("0:20:00", cont.LastCheckpointTime)
    End Sub
End Class
