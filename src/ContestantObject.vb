Imports System.Runtime.Serialization


<DataContract()>
Public Class ContestantObject
    <DataMember()>
    Public Property EventID As Integer
    <DataMember()>
    Public Property BibNumber As Integer
    <DataMember()>
    Public Property FirstName As String = ""
    <DataMember()>
    Public Property LastName As String = ""
    <DataMember()>
    Public Property MiddelName As String = ""
    <DataMember()>
    Public Property FullName As String
    <DataMember()>
    Public Property Affiliation As String = ""
    <DataMember()>
    Public Property Category As String = ""
    <DataMember()>
    Public Property Distance As String = ""
    <DataMember()>
    Public Property GunResult As String = ""
    <DataMember()>
    Public Property GunResultTimespan As TimeSpan
    <DataMember()>
    Public Property MatResult As String = ""
    <DataMember()>
    Public Property MatResultTimespan As TimeSpan
    ''' <summary>
    ''' This property is not marked DataMember, so it is left out of serialized copies. Recalc
    ''' derives it again from ContestantState, GunResult and MatResult.
    ''' </summary>
    Public Property hasFinished As Boolean
    <DataMember()>
    Public Property LapDistance As Integer
    <DataMember()>
    Public Property LapCorrection As Integer
    <DataMember()>
    Public Property Checkpoints As List(Of CheckpointObject)
    <DataMember()>
    Public Property LastCheckpointName As String = ""
    <DataMember()>
    Public Property LastCheckpointTime As String = ""
    ''' <summary>
    ''' Recalc overwrites this only when LastCheckpointTime parses as a TimeSpan; otherwise the old
    ''' value stays.
    ''' </summary>
    <DataMember()>
    Public Property LastCheckpointTimespan As TimeSpan = New TimeSpan(0)
    ''' <summary>
    ''' Recalc sets this to the index of the last checkpoint holding a real time. It is -1 when
    ''' checkpoints exist but none has one, and 0 when the list is empty.
    ''' </summary>
    <DataMember()>
    Public Property LastCheckpointIndex As Integer = 0
    <DataMember()>
    Public Property Place As Integer = -1
    <DataMember()>
    Public Property Email As String
    <DataMember()>
    Public Property PhoneNo As String
    <DataMember()>
    Public Property ContestantState As String
    <DataMember()>
    Public Property TotalDistance As Integer
    <DataMember()>
    Public Property TotalDistanceString As String
    'Extra data, (Distance 6,10,14km etc. etc.
    <DataMember()>
    Public Property ExtraData As New List(Of KeyPairObject)

    ''' <summary>
    ''' Copies cs into this object in place, so references held elsewhere stay valid. BibNumber is
    ''' the only property not taken from cs. cs.Checkpoints and cs.ExtraData must not be Nothing,
    ''' since both are enumerated.
    ''' </summary>
    Public Sub Merge(cs As ContestantObject)
        EventID = cs.EventID
        FirstName = cs.FirstName
        LastName = cs.LastName
        MiddelName = cs.MiddelName
        ' Joins the parts and trims twice so an empty middle name leaves no double space: "A", "",
        ' "B" gives Trim("A ") = "A", then "A B".
        FullName = Trim(Trim(cs.FirstName + " " + cs.MiddelName) + " " + cs.LastName)
        Affiliation = cs.Affiliation
        Category = cs.Category
        Distance = cs.Distance
        GunResult = cs.GunResult
        MatResult = cs.MatResult
        LastCheckpointTimespan = cs.LastCheckpointTimespan
        LastCheckpointIndex = cs.LastCheckpointIndex
        Place = cs.Place
        TotalDistance = cs.TotalDistance
        TotalDistanceString = cs.TotalDistanceString
        LapDistance = cs.LapDistance
        LapCorrection = cs.LapCorrection

        ' Reuses the existing list when there is one, emptying it first so checkpoints from before
        ' the merge don't remain.
        If Checkpoints Is Nothing Then Checkpoints = New List(Of CheckpointObject) Else Checkpoints.Clear()

        For Each c As CheckpointObject In cs.Checkpoints
            ' Each checkpoint is cloned so that later edits to cs don't show through this object.
            Checkpoints.Add(c.Clone)
        Next

        'Every thing came OK, add it
        PhoneNo = cs.PhoneNo
        Email = cs.Email
        LastCheckpointName = cs.LastCheckpointName
        LastCheckpointTime = cs.LastCheckpointTime
        ContestantState = cs.ContestantState
        GunResultTimespan = cs.GunResultTimespan
        MatResultTimespan = cs.MatResultTimespan
        hasFinished = cs.hasFinished
        ' Same pattern as Checkpoints: reuse and clear, then fill with new KeyPairObject instances
        ' so the two lists share no entries.
        If ExtraData Is Nothing Then ExtraData = New List(Of KeyPairObject) Else ExtraData.Clear()
        For Each k As KeyPairObject In cs.ExtraData
            ExtraData.Add(New KeyPairObject(k.KeyName, k.KeyValue))
        Next
    End Sub
    ''' <summary>
    ''' Builds an independent copy holding every property, with new Checkpoints and ExtraData lists
    ''' whose entries are cloned or rebuilt. This object's Checkpoints and ExtraData must not be
    ''' Nothing.
    ''' </summary>
    Public Function Clone() As ContestantObject
        Dim c = New ContestantObject
        c.BibNumber = BibNumber
        c.EventID = EventID
        c.FirstName = FirstName
        c.LastName = LastName
        c.MiddelName = MiddelName
        c.FullName = FullName
        c.Affiliation = Affiliation
        c.Category = Category
        c.Distance = Distance
        c.GunResult = GunResult
        c.MatResult = MatResult
        c.LastCheckpointTimespan = LastCheckpointTimespan
        c.LastCheckpointIndex = LastCheckpointIndex
        c.Place = Place

        c.Checkpoints = New List(Of CheckpointObject)
        For Each C2 As CheckpointObject In Checkpoints
            c.Checkpoints.Add(C2.Clone)
        Next

        c.LapCorrection = LapCorrection
        c.LapDistance = LapDistance
        c.Email = Email
        c.PhoneNo = PhoneNo
        c.LastCheckpointName = LastCheckpointName
        c.LastCheckpointTime = LastCheckpointTime
        c.ContestantState = ContestantState
        c.GunResultTimespan = GunResultTimespan
        c.MatResultTimespan = MatResultTimespan
        c.hasFinished = hasFinished
        c.TotalDistanceString = TotalDistanceString
        c.TotalDistance = TotalDistance

        c.ExtraData = New List(Of KeyPairObject)
        For Each k As KeyPairObject In ExtraData
            c.ExtraData.Add(New KeyPairObject(k.KeyName, k.KeyValue))
        Next

        Return c
    End Function

    ''' <summary>
    ''' Derives LastCheckpointIndex, LastCheckpointTimespan, hasFinished and the two result
    ''' TimeSpans from the string fields. Checkpoints must not be Nothing.
    ''' </summary>
    Public Sub Recalc()
        ' Reset
        Dim iLastCP As Integer = 0
        If Checkpoints.Count > 0 Then
            iLastCP = Checkpoints.Count - 1
            ' Walks back from the end to the last checkpoint whose result is neither blank nor a
            ' placeholder. With results "0:12:00", "-:--:--" the loop stops at 0; if every result
            ' is a placeholder it falls through to -1.
            Do While iLastCP >= 0
                If Checkpoints(iLastCP).CheckpointResult <> "-:--:--" And Checkpoints(iLastCP).CheckpointResult <> "0:00:00" And Checkpoints(iLastCP).CheckpointResult <> "" Then Exit Do
                iLastCP -= 1
            Loop
        End If
        LastCheckpointIndex = iLastCP


        'Check if LastCheckpointTime is legal
        Try
            Dim eLastCp As New TimeSpan
            ' TryParse reads a form like "1:02:03" as one hour, two minutes and three seconds.
            If TimeSpan.TryParse(LastCheckpointTime, eLastCp) Then LastCheckpointTimespan = eLastCp
        Catch ex As Exception

        End Try


        'Set finish status and GunResult TimeSpan'
        'Parse GunResult
        If ContestantState = "DQ" Then
            ' Disqualified, not-started and not-finished contestants get fixed spans of 100, 90
            ' and 80 days and skip result parsing. In ascending order these come after real times,
            ' unparseable results (60 days) and empty results (70 days), with DQ last.
            hasFinished = False
            GunResultTimespan = New TimeSpan(100, 0, 0, 0)
            MatResultTimespan = New TimeSpan(100, 0, 0, 0)
            Exit Sub
        ElseIf ContestantState = "DNS" Then
            hasFinished = False
            GunResultTimespan = New TimeSpan(90, 0, 0, 0)
            MatResultTimespan = New TimeSpan(90, 0, 0, 0)
            Exit Sub
        ElseIf ContestantState = "DNF" Then
            hasFinished = False
            GunResultTimespan = New TimeSpan(80, 0, 0, 0)
            MatResultTimespan = New TimeSpan(80, 0, 0, 0)
            Exit Sub
        End If

        ' A non-empty result counts as finished even if it won't parse; it then gets the 60-day
        ' span, while an empty one gets 70.
        If GunResult <> "" Then
            hasFinished = True
            Dim TmpL As New TimeSpan
            If TimeSpan.TryParse(GunResult, TmpL) Then
                GunResultTimespan = TmpL
            Else
                GunResultTimespan = New TimeSpan(60, 0, 0, 0)

            End If

        Else
            hasFinished = False
            GunResultTimespan = New TimeSpan(70, 0, 0, 0)
        End If

        ' The mat block runs second and sets hasFinished again, so the final value follows
        ' MatResult alone: GunResult "1:02:03" with MatResult "" ends with hasFinished False.
        If MatResult <> "" Then
            hasFinished = True
            Dim TmpL As New TimeSpan
            If TimeSpan.TryParse(MatResult, TmpL) Then
                MatResultTimespan = TmpL
            Else
                MatResultTimespan = New TimeSpan(60, 0, 0, 0)

            End If

        Else
            hasFinished = False
            MatResultTimespan = New TimeSpan(70, 0, 0, 0)
        End If

    End Sub

    ''' <summary>
    ''' Builds one UPDATE statement for the row matched by EventID and BibNumber. Text values go
    ''' through dbr, TimeSpans are written as Ticks, and hasFinished is written as 1 or 0.
    ''' </summary>
    Public Function toSQLUpdate() As String
        Dim sSql As String = "UPDATE ReapeterResults SET "

        sSql &= "FirstName='" & dbr(FirstName) & "', "
        sSql &= "LastName='" & dbr(LastName) & "', "
        sSql &= "MiddelName='" & dbr(MiddelName) & "', "
        sSql &= "FullName='" & dbr(FullName) & "', "
        sSql &= "Affiliation='" & dbr(Affiliation) & "', "
        sSql &= "Category='" & dbr(Category) & "', "
        sSql &= "Distance='" & dbr(Distance) & "', "
        sSql &= "GunResult='" & dbr(GunResult) & "', "
        sSql &= "MatResult='" & dbr(MatResult) & "', "

        sSql &= "ContestantState='" & dbr(ContestantState) & "', "

        sSql &= "Checkpoints='"
        Dim iCount As Integer = 0
        ' Packs the checkpoints into one column as name;result pairs joined by "#", with a blank
        ' result written as "-:--:--". For example, "A","0:10:00" and "B","" give
        ' "A;0:10:00#B;-:--:--".
        For Each c As CheckpointObject In Checkpoints
            If iCount > 0 Then sSql &= "#"
            sSql &= dbr(c.CheckpointName) & ";"
            If Trim(c.CheckpointResult) = "" Then sSql &= "-:--:--" Else sSql &= dbr(c.CheckpointResult)
            iCount += 1
        Next

        sSql &= "', "
        sSql &= "LastCheckpointName='" & dbr(LastCheckpointName) & "', "
        sSql &= "LastCheckpointTime='" & dbr(LastCheckpointTime) & "', "
        ' Ticks are 100-nanosecond units, so one hour is written as 36000000000.
        sSql &= "GunResultTimespan=" & GunResultTimespan.Ticks & ", "
        sSql &= "MatResultTimespan=" & MatResultTimespan.Ticks & ", "

        sSql &= "TotalDistance=" & TotalDistance & ", "
        sSql &= "TotalDistanceString='" & dbr(TotalDistanceString) & "', "

        sSql &= "LastCheckpointTimespan=" & LastCheckpointTimespan.Ticks & ", "
        sSql &= "LastCheckpointIndex=" & LastCheckpointIndex & ", "
        If hasFinished Then sSql &= "HasFinished=1, " Else sSql &= "HasFinished=0, "
        sSql &= "Place=" & Place

        ' Merge never changes BibNumber, so after a merge the row matched is still the one for
        ' this object's own bib.
        Return sSql & " WHERE EventID=" & EventID & " AND BibNumber=" & BibNumber & ";"
    End Function

    ''' <summary>
    ''' Builds the INSERT for a new row. The value list must keep the same order as the column list
    ''' above, and the checkpoint column uses the same packing as toSQLUpdate.
    ''' </summary>
    Public Function toSQLCreate() As String
        Dim iFinish As Integer = 0
        Dim sSql As String = "INSERT INTO ReapeterResults (EventID, BibNumber,  FirstName, LastName, MiddelName, FullName, Affiliation, Category, Distance, GunResult, MatResult, Checkpoints, "
        sSql &= "LastCheckpointName, LastCheckpointTime, LastCheckpointTimespan, GunResultTimespan, MatResultTimespan,  LastCheckpointIndex, Place, HasFinished, ContestantState, TotalDistance, TotalDistanceString ) VALUES ("
        sSql &= EventID & ", " & BibNumber & ", '" & dbr(FirstName) & "', "
        sSql &= "'" & dbr(LastName) & "', '" & dbr(MiddelName) & "', '" & dbr(FullName) & "', '"
        sSql &= dbr(Affiliation) & "', '" & dbr(Category) & "', '" & dbr(Distance) & "', '" & dbr(GunResult) & "', '" & dbr(MatResult) & "', '"


        Dim iCount As Integer = 0
        For Each c As CheckpointObject In Checkpoints
            If iCount > 0 Then sSql &= "#"
            sSql &= dbr(c.CheckpointName) & ";"
            If Trim(c.CheckpointResult) = "" Then sSql &= "-:--:--" Else sSql &= dbr(c.CheckpointResult)
            iCount += 1
        Next

        If hasFinished Then iFinish = 1

        ' Order here follows the second half of the column list: LastCheckpointTimespan comes
        ' before GunResultTimespan, unlike in toSQLUpdate.
        sSql &= "', '" & dbr(LastCheckpointName) & "', '" & dbr(LastCheckpointTime) & "', " & LastCheckpointTimespan.Ticks & ", " & GunResultTimespan.Ticks & ", " & MatResultTimespan.Ticks & ", " & LastCheckpointIndex & ", " & Place & ", " & iFinish & ", '" & dbr(ContestantState) & "', " & TotalDistance & ", '" & dbr(TotalDistanceString) & "');"
        Return sSql

    End Function

    ''' <summary>
    ''' Trims the value and doubles each single quote so it fits inside a quoted SQL literal: it's
    ''' becomes it''s. Start 1 and count -1 replace every occurrence.
    ''' </summary>
    Private Function dbr(sIn As String) As String
        Return Replace(Trim(sIn), "'", "''", 1, -1, CompareMethod.Text)
    End Function

    ''' <summary>
    ''' Starts with an empty checkpoint list so that Recalc, Clone and the SQL builders can
    ''' enumerate it on a new object. DataContractSerializer does not call this constructor.
    ''' </summary>
    Public Sub New()
        Checkpoints = New List(Of CheckpointObject)
    End Sub

End Class
